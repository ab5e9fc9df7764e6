' Settings, language and logging service for an Outlook add-in that works with a local DRARODOR
' folder. New resolves the add-in folder, an optional instance name from config.ini, the
' per-instance data folder holding WelleRex.xml, and the German default texts. Initialize then
' reads or creates WelleRex.xml, asks once for the local folder, derives its subfolders, loads
' WelleRexLanguage.xml, creates two mail categories, reruns the rights check at most monthly and
' asks for the user's address. Rights flags persist only inside an AES-encrypted config attribute
' and gate the COAAction values in CheckFunctionAvailible. Until Initialize runs with a positive
' config state, local paths stay empty and GetResourceString returns bare ids.
Imports TorveTra.DRARODORGlobalsHelper
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml
Imports System.IO
Imports System.Security.Cryptography
Imports System.Windows.Forms

Namespace TorveTra
''' <summary>
''' Used as one instance whose state is built in two steps: New touches only the file system and the
''' event log, while Initialize also needs Globals.ThisAddIn.Application and must come second.
''' Several members call DRARODOR.GetResourceString, DRARODOR.LocalPath, DRARODOR.AppPath or
''' DRARODOR.LocalTempPath rather than their own fields, so those calls read whatever object
''' DRARODOR refers to at run time.
''' </summary>
Public Class DRARODORGlobals
    ''' <summary>
    ''' Members without a value count on from the one before, so COA_FT_CallArchiv is 12,
    ''' COA_FT_NewOrder 13, COA_FT_NewOffer 14 and COA_FT_NewLetter 15. Inserting a member after
    ''' COA_FT_CallInfo would shift those four numbers wherever the integer value is stored or
    ''' compared. CheckFunctionAvailible names every member explicitly, so only a cast integer
    ''' outside this list reaches its Case Else.
    ''' </summary>
    Public Enum COAAction
        COA_FT_CallInfo = 11
        COA_FT_CallArchiv
        COA_FT_NewOrder
        COA_FT_NewOffer
        COA_FT_NewLetter
        COA_FT_SelectSupplier = 21
        COA_FT_SendInquiry = 22
        COA_FT_AddBoilerPlateText = 31
        COA_FT_SendNewsletter = 41
        COA_FT_Archive = 51
    End Enum

    '#######################
    '#### Resourcen IDS ####
    '#######################

    'Ribbon
    Public Const COA_Rs_RibActionPl As String = "ui.ribbon.action.pl"

    ''' <summary>
    ''' Resource ids are the keys in WelleRexLanguage.xml and must stay exactly as written. A
    ''' renamed id loses its stored translations and falls back to the German default from
    ''' FillDefaultlanguageResources.
    ''' </summary>
    Public Const COA_Rs_RibInfo As String = "ui.ribbon.info"
    Public Const COA_Rs_RibInfoToolTip As String = "ui.ribbon.info.toolTip"

    Public Const COA_Rs_RibArchiv As String = "ui.ribbon.archiv"
    Public Const COA_Rs_RibArchivToolTip As String = "ui.ribbon.archiv.toolTip"

    Public Const COA_Rs_RibOrder As String = "ui.ribbon.order"
    Public Const COA_Rs_RibOrderToolTip As String = "ui.ribbon.order.toolTip"

    Public Const COA_Rs_RibOffer As String = "ui.ribbon.offer"
    Public Const COA_Rs_RibOfferToolTip As String = "ui.ribbon.offer.toolTip"

    Public Const COA_Rs_RibLetter As String = "ui.ribbon.letter"
    Public Const COA_Rs_RibLetterToolTip As String = "ui.ribbon.letter.toolTip"

    Public Const COA_Rs_RibInquiry As String = "ui.ribbon.inquiry"

    Public Const COA_Rs_RibSelectSupplier As String = "ui.ribbon.selectSupplier"
    Public Const COA_Rs_RibSelectSupplierToolTip As String = "ui.ribbon.selectSupplier.toolTip"

    Public Const COA_Rs_RibSendInquiry As String = "ui.ribbon.sendInquiry"
    Public Const COA_Rs_RibSendInquiryTooltip As String = "ui.ribbon.sendInquiry.toolTip"

    Public Const COA_Rs_RibNewsletter As String = "ui.ribbon.newsletter"

    Public Const COA_Rs_RibSendNewsletter As String = "ui.ribbon.sendNewsletter"
    Public Const COA_Rs_RibSendNewsletterTooltip As String = "ui.ribbon.sendNewsletter.toolTip"

    Public Const COA_Rs_RibInsert As String = "ui.ribbon.insert"
    Public Const COA_Rs_RibInsertSalutation As String = "ui.ribbon.insert.salutation"
    Public Const COA_Rs_RibInsertSalutationTooltip As String = "ui.ribbon.insert.salutation.toolTip"


    Public Const COA_Rs_RibBoilerPlateTexts As String = "ui.ribbon.boilerPlateTexts"
    Public Const COA_Rs_RibBoilerPlateTextInsert As String = "ui.ribbon.boilerPlateTextInsert"
    Public Const COA_Rs_RibBoilerPlateTextInsertToolTip As String = "ui.ribbon.boilerPlateTextInsert.toolTip"
    Public Const COA_Rs_RibBoilerPlateTextsImport As String = "ui.ribbon.boilerPlateTextsImport"
    Public Const COA_Rs_RibBoilerPlateTextsImportToolTip As String = "ui.ribbon.boilerPlateTextsImport.toolTip"

    Public Const COA_Rs_RibHelp As String = "ui.ribbon.help"
    Public Const COA_Rs_RibAbout As String = "ui.ribbon.about"
    Public Const COA_Rs_RibAboutToolTip As String = "ui.ribbon.about.toolTip"

    Public Const COA_Rs_RibEmail As String = "ui.ribbon.email"
    Public Const COA_Rs_RibNewEmail As String = "ui.ribbon.newEmail"
    Public Const COA_Rs_RibNewEmailToolTip As String = "ui.ribbon.newEmail.toolTip"

    Public Const COA_Rs_RibGroupInfo As String = "ui.ribbon.group.info"
    Public Const COA_Rs_RibLblVersion As String = "ui.ribbon.group.info.label.version"

    Public Const COA_Rs_RibOpenFolder As String = "ui.ribbon.openFolder"
    Public Const COA_Rs_RibOpenFolderCustomer As String = "ui.ribbon.openFolderCustomer"
    Public Const COA_Rs_RibOpenFolderCustomerToolTip As String = "ui.ribbon.openFolderCustomer.toolTip"
    Public Const COA_Rs_RibOpenFolderSupplier As String = "ui.ribbon.openFolderSupplier"
    Public Const COA_Rs_RibOpenFolderSupplierToolTip As String = "ui.ribbon.openFolderSupplier.toolTip"
    Public Const COA_Rs_RibOpenFolderOrder As String = "ui.ribbon.openFolderOrder"
    Public Const COA_Rs_RibOpenFolderOrderToolTip As String = "ui.ribbon.openFolderOrder.toolTip"

    Public Const COA_Rs_CmdSalutation As String = "ui.action.salutationAdd"
    Public Const COA_Rs_CmdOk As String = "ui.action.ok"
    Public Const COA_Rs_CmdCancel As String = "ui.action.cancel"

    Public Const COA_Rs_FunctionNotAvailible As String = "ui.message.functionNotAvailible"

    Public Const COA_Rs_Recipient As String = "ui.email.recipient"

    'Frm Recipients
    Public Const COA_Rs_FrmRecipientsHeader As String = "ui.frmRecipients.header"
    Public Const COA_Rs_FrmRecipientsHeaderNewsletter As String = "ui.frmRecipients.header.newsletter"
    Public Const COA_Rs_FrmRecipientsListHeader As String = "ui.frmRecipients.listHeader"
    Public Const COA_Rs_FrmRecipientsListHeaderNewsletter As String = "ui.frmRecipients.listHeader.newsletter"
    Public Const COA_Rs_FrmRecipientsListHeaderNotSentNewsletter As String = "ui.frmRecipients.listHeader.newsletter.notSent"
    Public Const COA_Rs_FrmRecipientsSupplier As String = "ui.frmRecipients.supplier"
    Public Const COA_Rs_FrmRecipientsCustomer As String = "ui.frmRecipients.customer"
    Public Const COA_Rs_FrmRecipientsSalutation As String = "ui.frmRecipients.salutation"
    Public Const COA_Rs_FrmRecipientsEmail As String = "ui.frmRecipients.email"
    Public Const COA_Rs_FrmRecipientsInfoSalutation As String = "ui.frmRecipients.infoSalutation"
    Public Const COA_Rs_FrmRecipientsSubject As String = "ui.frmRecipients.subject"

    Public Const COA_Rs_FrmInfoHeader As String = "ui.frmInfo.header"
    Public Const COA_Rs_FrmInfoVersion As String = "ui.frmInfo.detail.version"
    Public Const COA_Rs_FrmInfoDate As String = "ui.frmInfo.detail.date"
    Public Const COA_Rs_FrmInfoInstance As String = "ui.frmInfo.detail.instance"
    Public Const COA_Rs_FrmInfoAppPath As String = "ui.frmInfo.detail.appPath"
    Public Const COA_Rs_FrmInfoDrarodorPath As String = "ui.frmInfo.detail.drarodorPath"
    Public Const COA_Rs_FrmInfoConffigPath As String = "ui.frmInfo.detail.configurationPath"

    Public Const COA_Rs_SelectRecipientFirst As String = "ui.message.selectRecipientsFirst"
    Public Const COA_Rs_EmailsAreSent As String = "ui.frmRecipients.emailsAreSent"
    Public Const COA_Rs_EmailsWillBeSend As String = "ui.message.emailsWillBeSend"
    Public Const COA_Rs_SalutationAddAuto As String = "ui.message.salutationAddAuto"

    Public Const COA_Rs_NoEmailAddressesFoundOut As String = "ui.message.noEmailAddressesFoundOut"

    Public Const COA_Rs_NoActiveOutlookWindow As String = "ui.message.noActiveoutlookWindow"
    Public Const COA_Rs_NoEmailSelected As String = "ui.message.noEmailSelected"
    Public Const COA_Rs_NoEmailAddressesForFurtherHandling As String = "ui.message.noEmailAddressesForFurtherHandling"
    Public Const COA_Rs_NoSenderAddressFound As String = "ui.message.noSenderAddressFound"

    Public Const COA_Rs_ErrorOnGetEmailAddressFromExchange As String = "ui.message.errorOnGetEmailAddressFromExchange"

    Public Const COA_Rs_ErrorOnGetRecipientAddresses As String = "ui.message.errorOnGetRecipientAddresses"
    Public Const COA_Rs_ErrorOnGetSomeRecipientAddresses As String = "ui.message.errorOnGetSomeRecipientAddresses"
    Public Const COA_Rs_ErrorOnGetSomeEmailAddresses As String = "ui.message.errorOnGetSomeEmailAddresses"
    Public Const COA_Rs_ContinueWithAddresses As String = "ui.message.continueWithAddresses"

    Public Const COA_Rs_SendNewsletterInfo01 As String = "ui.message.newsletter.info.01"
    Public Const COA_Rs_SendNewsletterInfo02 As String = "ui.message.newsletter.info.02"
    Public Const COA_Rs_SendNewsletterInfo03 As String = "ui.message.newsletter.info.03"
    Public Const COA_Rs_SendNewsletterInfo04 As String = "ui.message.newsletter.info.04"
    Public Const COA_Rs_SendNewsletterInfo05 As String = "ui.message.newsletter.info.05"
    Public Const COA_Rs_SendNewsletterInfo06 As String = "ui.message.newsletter.info.06"
    Public Const COA_Rs_SendNewsletterInfo07 As String = "ui.message.newsletter.info.07"
    Public Const COA_Rs_SendNewsletterInfo08 As String = "ui.message.newsletter.info.08"

    Public Const COA_Rs_SendNewsletterInfoHeader As String = "ui.message.newsletter.info.header"

    Public Const COA_Rs_SendNewsletterOpenFileHeader As String = "ui.message.newsletter.fileOpen.header"

    Public Const COA_Rs_SendNewsletterInvalidFileFormat As String = "ui.message.newsletter.invalid.fileFormat"

    Public Const COA_Rs_SendNewsletterNoFile As String = "ui.message.newsletter.no.file"

    Public Const COA_Rs_SendNewsletterNoEmailAddresses As String = "ui.message.newsletter.noEmailAddresses"
    ''' <summary>
    ''' The default text carries a {0} placeholder; if the text is filled with String.Format, a
    ''' translation that drops {0} loses the inserted number and one that adds {1} makes a
    ''' single-argument call throw.
    ''' </summary>
    Public Const COA_Rs_SendNewsletterNotUsedAddresses As String = "ui.message.newsletter.notUsedAddresses"

    Public Const COA_Rs_NewsletterProgressHeader As String = "ui.message.newsletter.progress.header"

    Public Const COA_Rs_NewsletterReadRecipientsProgressSubHeader As String = "ui.message.newsletter.readRecipients.progress.subHeader"
    ''' <summary>
    ''' Count masks use two placeholders, {0} and {1} in the defaults, and speed masks use {0:f0}, a
    ''' fixed-point number without decimals, so a value of 12.7 shows as 13. Translations in the
    ''' language file must keep the same indices.
    ''' </summary>
    Public Const COA_Rs_NewsletterReadRecipientsProgressCountMask As String = "ui.message.newsletter.readRecipients.progress.countMask"
    Public Const COA_Rs_NewsletterReadRecipientsProgressSpeedMask As String = "ui.message.newsletter.readRecipients.progress.speedMask"

    Public Const COA_Rs_NewsletterSendProgressSubHeader As String = "ui.message.newsletter.send.progress.subHeader"
    Public Const COA_Rs_NewsletterSendProgressCountMask As String = "ui.message.newsletter.send.progress.countMask"
    Public Const COA_Rs_NewsletterSendProgressSpeedMask As String = "ui.message.newsletter.send.progress.speedMask"

    Public Const COA_Rs_FrmSettingsHeader As String = "ui.frmSettings.header"

    Public Const COA_Rs_FrmSettingsArchiveHeader As String = "ui.frmSettings.archive.header"
    Public Const COA_Rs_FrmSettingsArchiveInfo As String = "ui.frmSettings.archive.info"
    Public Const COA_Rs_FrmSettingsArchiveSendCheck As String = "ui.frmSettings.archive.sendcheck"
    Public Const COA_Rs_FrmSettingsArchiveSettings As String = "ui.frmSettings.archive.settings"


    Public Const COA_Rs_FrmSettingsResetHeader As String = "ui.frmSettings.reset.header"
    Public Const COA_Rs_FrmSettingsResetInfo As String = "ui.frmSettings.reset.info"
    Public Const COA_Rs_FrmSettingsResetButton As String = "ui.frmSettings.reset.button"
    Public Const COA_Rs_FrmSettingsResetAsk As String = "ui.frmSettings.reset.request"

    Public Const COA_Rs_FrmArchiveSettingsHeader As String = "ui.frmArchiveSettings.header"
    Public Const COA_Rs_FrmArchiveSettingsGroupAddresses As String = "ui.frmArchiveSettings.groupAddresses"
    Public Const COA_Rs_FrmArchiveSettingsOnwMailAddressesHeader As String = "ui.frmArchiveSettings.ownAddressesHeader"
    Public Const COA_Rs_FrmArchiveSettingsNotAutoAddressesHeader As String = "ui.frmArchiveSettings.notAutoAddressesHeader"
    Public Const COA_Rs_FrmArchiveSettingsAddressesInfo As String = "ui.frmArchiveSettings.addressesInfo"

    Public Const COA_Rs_FrmArchiveSettings_CmdSaveToServer As String = "ui.frmArchiveSettings.cmdSaveToServer"
    Public Const COA_Rs_FrmArchiveSettings_CmdLoadFromServer As String = "ui.frmArchiveSettings.cmdLoadFromServer"

    ''' <summary>
    ''' Initialize looks these two categories up by their translated text and adds any that is
    ''' missing, so a changed translation or language id leads to a second category under the new
    ''' name while the old one stays in the mail store.
    ''' </summary>
    Public Const COA_Rs_EmailCategoryArchived As String = "ui.email.category.archived"
    Public Const COA_Rs_EmailCategoryIgnored As String = "ui.email.category.ignored"

    Public Const COA_Rs_RibArchive As String = "ui.ribbon.archive"
    Public Const COA_Rs_RibArchiveCmdArchive As String = "ui.ribbon.archive.cmdArchive"
    Public Const COA_Rs_RibArchiveCmdArchiveToolTip As String = "ui.ribbon.archive.cmdArchive.toolTip"

    Public Const COA_Rs_RibSettings As String = "ui.ribbon.settings"
    Public Const COA_Rs_RibSettingsCmdSettings As String = "ui.ribbon.settings.cmdSettings"
    Public Const COA_Rs_RibSettingsCmdSettingsToolTip As String = "ui.ribbon.settings.cmdSettings.toolTip"

    Public Const COA_Rs_EmailSendAskArchive As String = "ui.message.archive.askOnSend"

    Public Const COA_Rs_MsgHeader As String = "ui.msg.header"
    ''' <summary>
    ''' The default contains a {0} placeholder that a translation must keep for the inserted value
    ''' to appear.
    ''' </summary>
    Public Const COA_Rs_FrmAskArchivAsk As String = "ui.frmAskArchiv.askReplace"
    Public Const COA_Rs_FrmAskArchivNever As String = "ui.frmAskArchiv.never"
    Public Const COA_Rs_FrmAskArchivYes As String = "ui.frmAskArchiv.yes"
    Public Const COA_Rs_FrmAskArchivNo As String = "ui.frmAskArchiv.no"

    Public Const COA_Rs_InitOutlookStartedFirst As String = "ui.init.msg.fistStart"
    Public Const COA_Rs_InitSettingNeeded As String = "ui.init.msg.settingsNeeded"

    Public Const COA_Rs_InitMsgHeader As String = "ui.init.msg.header"
    Public Const COA_Rs_InitAskEmail As String = "ui.init.msg.askEmail"

    Public Const COA_Rs_InitOutlookWillBeClosed As String = "ui.init.msg.outlookWillBeClosed"
    Public Const COA_Rs_InitAskForRestart As String = "ui.init.msg.outlookMustBeRestarted"

    ''' <summary>
    ''' The default has the file-dialog filter form description|pattern; a translation without the
    ''' bar separator is not a valid filter string for a Windows Forms file dialog, whose Filter
    ''' setter rejects it.
    ''' </summary>
    Public Const COA_Rs_FilterExcelFiles As String = "ui.newsletter.filterExcel"

    Public Const COA_Rs_NewsletterDefaultSalutation As String = "ui.newsletter.salutationDefault"

    Public Const COA_Rs_SendNewsletterInfo15 As String = "ui.message.newsletter.info.15"
    Public Const COA_Rs_SendNewsletterInfo16 As String = "ui.message.newsletter.info.16"
    Public Const COA_Rs_SendNewsletterInfo17 As String = "ui.message.newsletter.info.17"
    Public Const COA_Rs_SendNewsletterInfo18 As String = "ui.message.newsletter.info.18"
    Public Const COA_Rs_SendNewsletterInfo30 As String = "ui.message.newsletter.info.30"
    Public Const COA_Rs_SendNewsletterInfo31 As String = "ui.message.newsletter.info.31"
    Public Const COA_Rs_SendNewsletterInfo32 As String = "ui.message.newsletter.info.32"
    Public Const COA_Rs_SendNewsletterInfo33 As String = "ui.message.newsletter.info.33"

    Public Const COA_Rs_ArchivSendNotPossible As String = "ui.message.newsletter.archivSendNotPossible"

    Public Const COA_Rs_BoilerPlatesTextsImportDone As String = "ui.message.boilerplates.import.done"
    Public Const COA_Rs_BoilerPlatesTextsImportInfo As String = "ui.message.boilerplates.import.info"
    Public Const COA_Rs_BoilerPlatesTextsImportAskDo As String = "ui.message.boilerplates.import.askdo"

    Public Const COA_Rs_BoilerPlatesTextsImportProgressHeader As String = "ui.progress.boilerplates.import.header"
    Public Const COA_Rs_BoilerPlatesTextsImportProgressSubHeader As String = "ui.progress.boilerplates.import.subheader"
    Public Const COA_Rs_BoilerPlatesTextsImportProgressCountMask As String = "ui.progress.boilerplates.import.mask.count"
    Public Const COA_Rs_BoilerPlatesTextsImportProgressTimeMask As String = "ui.progress.boilerplates.import.mask.speed"

    Public Const COA_Rs_BoilerPlatesTextsImportResultStart As String = "ui.massage.boilerplates.import.done.start"
    Public Const COA_Rs_BoilerPlatesTextsImportResultOneImported As String = "ui.massage.boilerplates.import.done.imported.one"
    Public Const COA_Rs_BoilerPlatesTextsImportResultImported As String = "ui.massage.boilerplates.import.done.imported.multi"
    Public Const COA_Rs_BoilerPlatesTextsImportResultOneNotImported As String = "ui.massage.boilerplates.import.done.notimported.one"
    Public Const COA_Rs_BoilerPlatesTextsImportResultNotImported As String = "ui.massage.boilerplates.import.done.notimported.multi"

    Public Const COA_Rs_FrmAskSalutationHeader As String = "ui.massage.form.salutations.header"
    Public Const COA_Rs_FrmAskSalutationInfo As String = "ui.massage.form.salutations.info"
    Public Const COA_Rs_FrmAskSalutationGridHeaderSalutation As String = "ui.massage.form.salutations.grid.header.salutation"
    Public Const COA_Rs_FrmAskSalutationMessageSelectsalutation As String = "ui.massage.form.salutations.message.pleaseSelect"


    '##########################
    '#### Ende Ressourcen  ####
    '##########################

    Public Const COA_ConfigVersion As String = "2.2"
    ''' <summary>
    ''' Both files are kept in the local DRARODOR folder, not in AppData. Non-empty content in either
    ''' one counts as existing address settings.
    ''' </summary>
    Public Const constSettingsFileNameEmailAddrOwn As String = "DRARODORArchiv_EmailAddrOwn.ini"
    Public Const constSettingsFileNameEmailAddrNoAutoDetect As String = "DRARODORArchiv_EmailAddrNoAutoDetect.ini"

    Private m_IsInitalized As Boolean 'Kennzeichen Initialisierung abgeschlossen
    ''' <summary>
    ''' Only Initialize changes this pair after construction: it sets this flag True and
    ''' IsInitalized False on entry and reverses both near its end, so a caller can tell a running
    ''' initialization from a finished one.
    ''' </summary>
    Private m_InitalizeRunning As Boolean 'Kennzeichen Initialisierung gestartet

    ''' <summary>
    ''' Set True at the start of ReadConfig and cleared only when the stored addin_path equals the
    ''' current m_AppPath, so a config written while the add-in ran from another folder, or one
    ''' without addin_settings, is rewritten by CheckConfigFile.
    ''' </summary>
    Private m_MustWriteConfig As Boolean 'Kennzeichen ob Config ergänzt werden muss
    Private m_SystemLanguageShort As String 'Kurzbezeichnung der Systemsprache
    Private m_AppPath As String 'Pfad der Anwendung
    Private m_AppDataPath As String 'Pfad für Anwendungsdaten
    Private m_ConfigFilePath As String 'Pfad der Konfigurationsdatei
    Private m_LogPath As String 'Pfad für Logdateien
    Private m_UserLogFilePath As String 'Pfad für emgene log Datei
    ''' <summary>
    ''' Zero means no local folder chosen yet (also the value for a non-numeric state attribute), 1
    ''' means a folder was picked in AskDrarodorPath, and -1 means the folder dialog was cancelled.
    ''' Initialize sets up local paths only for values above zero, and CheckConfigFile prompts only
    ''' for values of zero or more, so -1 stops both the prompt and all local work until the config
    ''' is removed.
    ''' </summary>
    Private m_ConfigState As Long 'Status der Konfig
    Private m_DrarodorLocalPath As String 'Pfad des lokalen DRARODOR Verzeichnisses
    Private m_DRARODORLocalDataPath As String 'Pfad des lokalen DRARODOR data Verzeichnisses
    Private m_DRARODORLocalTempPath As String 'Pfad des lokalen DRARODOR Temp Verzeichnisses
    Private m_DRARODORLocalResourcePath As String 'Pfad des lokalen DRARODOR Resources Verzeichnisses
    ''' <summary>
    ''' Read from drarodor_settings with trailing backslashes removed and handed to
    ''' CheckInstallation; no path in this class is built from it.
    ''' </summary>
    Private m_DrarodorServerPath As String 'Pfad des Servers

    Private m_InstallationComplete As Boolean 'Ergebnis der Installationsprüfung
    Private m_AddInAllowed As Boolean 'Ergebnis der AddIn Rechteprüfung
    Private m_InquiryAllowed As Boolean 'Ergebnis der Anfrage AddIn Rechteprüfung
    Private m_NewsletterAllowed As Boolean 'Ergebnis der Newsletter AddIn Rechteprüfung
    Private m_ArchiveAllowed As Boolean 'Ergebnis der DRARODOR Archiv Rechteprüfung
    Private m_LanguageId As String 'Sprache aus dem Installationsmanagement
    ''' <summary>
    ''' Kept only inside the encrypted version attribute. Initialize reruns the rights check when
    ''' this date plus one month lies before today, so a check on the 10th of one month is repeated
    ''' from the 11th of the next month on.
    ''' </summary>
    Private m_LastCheckDate As DateTime 'Datum der letzten Überprüfung der Installation

    ''' <summary>
    ''' Keyed by resource id with COALanguageResource values. New creates it empty and only
    ''' LoadLanguageStrings fills it, so until then every GetResourceString call returns the id it
    ''' was given.
    ''' </summary>
    Private _LanguageResources As Hashtable 'Hastable welche die LanguageResources enthält
    ''' <summary>
    ''' Ids paired with German default texts; CheckIfAllLanguageResources copies every id the
    ''' language file lacks into _LanguageResources with this text.
    ''' </summary>
    Private _DefaultLanguageResources As List(Of COADefaultLanguageResource)
    Private m_ArchivFromOutlook As Boolean 'Outlook Archiv aktiv
    Private m_ArchivSettingsDone As Boolean 'Datei Outlook Archiv Einstellungen abgeschlossen
    ''' <summary>
    ''' Limits the size check in CeckLogFileSize to once per log file path. Initialize clears it
    ''' when logging moves from the application-data folder to the DRARODORLog folder below the
    ''' local path, so the new file is checked as well.
    ''' </summary>
    Private m_LogfileSizeChecked As Boolean = False 'Kennzeichen das die Datei auf zu hohe Größze geprüft wurde.
    Private m_NewInstallationInfoShown As Boolean 'Kennzeichen das Neu-Installations-Meldung schon angezeigt wurde
    ''' <summary>
    ''' Set in AskDrarodorPath after a folder was chosen and not cleared anywhere in this class, so
    ''' the restart message at the end of Initialize would appear again on a further Initialize of
    ''' the same instance.
    ''' </summary>
    Private m_MustRestartOutlook As Boolean 'Kennzeichen das Outlook neu gestartet werden muss.

    Private m_InstanceName As String 'Name der Instanz
    Private m_ShowName As String 'Name für das Aktions-Pane
    Private m_SyslogRunning As Boolean = True 'Syslog einschalten, wird abgeschaltet, wenn Rechte für Schreiben in Syslog nicht vorhanden sind

    ''' <summary>
    ''' Zero until Initialize parses the major number from the Outlook version string; it stays zero
    ''' when that string has no dot or a non-numeric first part.
    ''' </summary>
    Private m_OutlookVersionMain As Long 'Outlook Version Majorversion

    Public ReadOnly Property IsInitalized() As Boolean
        Get
            IsInitalized = m_IsInitalized
        End Get
    End Property

    Public ReadOnly Property InitalizeRunning() As Boolean
        Get
            InitalizeRunning = m_InitalizeRunning
        End Get
    End Property

    Public ReadOnly Property InstallationComplete() As Boolean
        Get
            InstallationComplete = m_InstallationComplete
        End Get
    End Property

    Public ReadOnly Property AddInAllowed() As Boolean
        Get
            AddInAllowed = m_AddInAllowed
        End Get
    End Property

    Public ReadOnly Property InquiryAllowed() As Boolean
        Get
            InquiryAllowed = m_InquiryAllowed
        End Get
    End Property

    Public ReadOnly Property NewsletterAllowed() As Boolean
        Get
            NewsletterAllowed = m_NewsletterAllowed
        End Get
    End Property

    Public ReadOnly Property ArchiveAllowed() As Boolean
        Get
            ArchiveAllowed = m_ArchiveAllowed
        End Get
    End Property

    Public ReadOnly Property AppPath() As String
        Get
            AppPath = m_AppPath
        End Get
    End Property

    Public ReadOnly Property AppDataPath() As String
        Get
            AppDataPath = m_AppDataPath
        End Get
    End Property

    Public ReadOnly Property LocalPath() As String
        Get
            LocalPath = m_DrarodorLocalPath
        End Get
    End Property

    Public ReadOnly Property LocalDataPath() As String
        Get
            LocalDataPath = m_DRARODORLocalDataPath
        End Get
    End Property

    Public ReadOnly Property LocalLogPath() As String
        Get
            LocalLogPath = m_LogPath
        End Get
    End Property

    Public ReadOnly Property LocalTempPath() As String
        Get
            LocalTempPath = m_DRARODORLocalTempPath
        End Get
    End Property

    Public ReadOnly Property ServerPath() As String
        Get
            ServerPath = m_DrarodorServerPath
        End Get
    End Property

    Public Property ArchivFromOutlook() As Boolean
        Get
            ' Reads True only when archiving is switched on and the archive right is granted, so
            ' setting True without the right still reads False. CreateConfigFile stores the raw
            ' switch rather than this combined value, so the user's choice survives a period
            ' without the right.
            ArchivFromOutlook = (m_ArchivFromOutlook And m_ArchiveAllowed)
        End Get
        Set(ByVal value As Boolean)
            m_ArchivFromOutlook = value
        End Set
    End Property

    'Anzeigename für Outlook Hauptmenüpunkt
    Public ReadOnly Property ShowName() As String
        Get
            ShowName = m_ShowName
        End Get
    End Property

    'Instanz Bezeichnung für verschiedene Tests
    Public ReadOnly Property InstanceName() As String
        Get
            InstanceName = m_InstanceName
        End Get
    End Property

    'Instanz Bezeichnung für als Property Namen
    Public ReadOnly Property InstanceNameProperty() As String
        Get
            Dim ReturnValue As String

            ' Removes brackets, underscores and hash signs so the instance name can serve as a
            ' property name: an instance named [Test_#2] yields Test2, while the default DRARODOR
            ' stays unchanged.
            ReturnValue = m_InstanceName
            ReturnValue = Replace(ReturnValue, "[", "")
            ReturnValue = Replace(ReturnValue, "]", "")
            ReturnValue = Replace(ReturnValue, "_", "")
            ReturnValue = Replace(ReturnValue, "#", "")

            InstanceNameProperty = ReturnValue
        End Get
    End Property

    Public ReadOnly Property OutlookVersionMain() As Long
        Get
            OutlookVersionMain = m_OutlookVersionMain
        End Get
    End Property


    ''' <summary>
    ''' Contains no Outlook calls. The culture, add-in path, data path and language steps each have
    ''' their own Try and log with ids 41 to 44, so a failure in one of them leaves the later steps
    ''' running.
    ''' </summary>
    Public Sub New()

        ' Field initializers run before this body, so m_SyslogRunning is already True here;
        ' m_UserLogFilePath is still Nothing, so this and other early entries reach only the event
        ' log.
        WriteSystemLog("DRARODORGlobal.new", 21)

        m_IsInitalized = False
        m_InitalizeRunning = False
        m_InstanceName = "DRARODOR"
        m_ShowName = "DRARODOR"
        m_OutlookVersionMain = 0

        '###########################################
        '#### Pfade und Werte zurücksetzen       ###
        '###########################################

        Try

            'Systemsprache ermitteln 
            m_SystemLanguageShort = Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName

        Catch ex As Exception
            WriteSystemLog("DRARODORGlobals.New, Fehler beim Lesen der Systemsprache: " + ex.Message, 41)
        End Try

        Try
            'Pfad der Anwendung ermitteln
            m_AppPath = AppDomain.CurrentDomain.BaseDirectory
            ' Strips trailing backslashes one at a time: InStr starting at the last position finds
            ' a backslash only when it is the final character, so C:\Addin\ becomes C:\Addin and a
            ' path without one is left alone.
            Do While InStr(Len(m_AppPath), m_AppPath, "\") > 0
                m_AppPath = Left(m_AppPath, Len(m_AppPath) - 1)
            Loop

        Catch ex2 As Exception
            WriteSystemLog("DRARODORGlobals.New, Fehler beim Lesen des Anwendungsverzeichnisses: " + ex2.Message, 42)
        End Try

        If Not String.IsNullOrWhiteSpace(m_AppPath) Then
            ' The optional config.ini beside the add-in may rename the instance and the display
            ' name; it is read before the application-data path is built because that path ends in
            ' the instance name.
            If IO.File.Exists(m_AppPath + "\config.ini") Then
                Dim conffile() As String

                Dim line As String
                Dim ax() As String

                conffile = IO.File.ReadAllLines(m_AppPath + "\config.ini", System.Text.Encoding.Default)
                For Each line In conffile
                    ' Splitting on = puts the key in ax(0) and the text up to any second = in
                    ' ax(1); the line Instance = "Test" yields the instance Test after trimming
                    ' and quote removal.
                    ax = line.Split(CChar("="))

                    ' Keys are compared after UCase on both sides, so instance and INSTANCE both
                    ' match, and when several lines match, the last one wins.
                    If UCase(Trim(ax(0))) = UCase("Instance") Then
                        m_InstanceName = (Replace(Trim(ax(1)), CChar("""").ToString, ""))
                    End If

                    If UCase(Trim(ax(0))) = UCase("ShowName") Then
                        m_ShowName = (Replace(Trim(ax(1)), CChar("""").ToString, ""))
                    End If

                Next

            End If

        End If

        Try
            'Pfad für Anwwendungsdaten
            m_AppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            ' Same trailing-backslash strip as for the add-in path, so the fixed subfolders below
            ' are joined with exactly one separator.
            Do While InStr(Len(m_AppDataPath), m_AppDataPath, "\") > 0
                m_AppDataPath = Left(m_AppDataPath, Len(m_AppDataPath) - 1)
            Loop

            m_AppDataPath = m_AppDataPath + "\DRARODOR GmbH\WelleRex"
            If Not String.IsNullOrWhiteSpace(m_InstanceName) Then
                ' Each instance name gets its own subfolder, so two instances keep separate
                ' WelleRex.xml and log files; with a blank instance name from config.ini the files
                ' sit directly in the WelleRex folder.
                m_AppDataPath = m_AppDataPath + "\" + m_InstanceName
            End If

            'Verzeichnis für Anwendungsdaten anlegen, falls nicht vorhanden
            If Not IO.Directory.Exists(m_AppDataPath) Then
                IO.Directory.CreateDirectory(m_AppDataPath)
            End If
            ' This file holds the path to the local DRARODOR folder, so it has to live outside that
            ' folder.
            m_ConfigFilePath = m_AppDataPath + "\WelleRex.xml"

            'Verzeichnis für lokale log dateien
            m_UserLogFilePath = m_AppDataPath + "\DRARODORLog"
            ' The first log file lives here because the local DRARODOR folder is unknown until
            ' Initialize has read the config; Initialize later moves logging to the DRARODORLog
            ' folder below the local path.
            If Not IO.Directory.Exists(m_UserLogFilePath) Then
                IO.Directory.CreateDirectory(m_UserLogFilePath)
            End If
            m_UserLogFilePath = m_UserLogFilePath + "\WelleRex.log"

            WriteSystemLog("DRARODORGlobal.new after get user data path", 22)

        Catch ex3 As Exception
            WriteSystemLog("DRARODORGlobals.New, Fehler beim Lesen des Datenverzeichnisses: " + ex3.Message, 43)
        End Try

        '###########################################
        '#### Konfiguration zurücksetzen         ###
        '###########################################

        m_ConfigState = 0
        ' Everything that depends on WelleRex.xml or the rights check starts empty or False;
        ' ReadConfig and CheckInstallation fill it later, and with a state of zero or less the
        ' derived path fields stay empty for the whole session.
        m_DrarodorLocalPath = ""
        m_MustWriteConfig = False
        m_DrarodorServerPath = ""
        m_InstallationComplete = False
        m_AddInAllowed = False
        m_InquiryAllowed = False
        m_NewsletterAllowed = False
        m_ArchiveAllowed = False
        ' Fallback language when the config has no language attribute or an empty one;
        ' GetResourceString hands it to GetLanguageString.
        m_LanguageId = "de"
        ' A far-past date makes the first Initialize run the rights check whenever ReadConfig
        ' finds no readable check date.
        m_LastCheckDate = DateSerial(1990, 1, 1)

        'Pfade zurücksetzen
        m_DRARODORLocalDataPath = ""
        m_LogPath = ""
        m_DRARODORLocalTempPath = ""

        '###########################################
        '#### Sprache zurücksetzen               ###
        '###########################################

        Try
            'Ressource Table zurücksetzen
            _LanguageResources = New Hashtable

            'Liste der Default Sprachtags zurücksetzen 
            _DefaultLanguageResources = New List(Of COADefaultLanguageResource)

            'Liste der Default Sprachtags füllen
            Call FillDefaultlanguageResources()

        Catch ex4 As Exception
            WriteSystemLog("DRARODORGlobals.New, Fehler beim Handling der Sprachtags: " + ex4.Message, 44)
        End Try

        '###########################################
        '#### Sonstige Konfiguration zurücksetzen ##
        '###########################################
        m_ArchivFromOutlook = True
        ' Archiving starts switched on, while the own-address prompt in Initialize stays pending
        ' until the config reports settings_done as True.
        m_ArchivSettingsDone = False
        m_NewInstallationInfoShown = False

    End Sub


    ''' <summary>
    ''' Runs in a fixed order: Outlook version, config check with a possible folder prompt, then,
    ''' only for a positive state, the local folders, the log switch, the language file, the mail
    ''' categories, the monthly rights check and the own-address prompt. The config check, folder
    ''' creation, language load, categories and rights check each have their own Try logging ids 45
    ''' to 49. The language file must load before the categories and message boxes because they use
    ''' translated text.
    ''' </summary>
    Public Sub Initialize()

        Dim DRARODORInstallationChecker As New DRARODORInstallationChecker
        Dim ownEmail As String

        m_IsInitalized = False
        m_InitalizeRunning = True

        'Outlook Main Version bestimmen
        Dim AppVersion As String = Globals.ThisAddIn.Application.Version
        ' Takes the text before the first dot of Application.Version: 16.0.5000.1000 gives 16; a
        ' version without a dot leaves m_OutlookVersionMain at its earlier value.
        If InStr(AppVersion, ".") > 0 Then
            AppVersion = Left(AppVersion, InStr(AppVersion, ".") - 1)
            If IsNumeric(AppVersion) Then
                m_OutlookVersionMain = CLng(AppVersion)
            End If
        End If

        WriteSystemLog("DRARODORGlobal.Initialize: before CheckConfigFile", 23)
        Try
            ' May show message boxes and the folder dialog; afterwards m_ConfigState and
            ' m_DrarodorLocalPath hold what ReadConfig or AskDrarodorPath set. An exception, for
            ' example from decrypting a damaged version attribute, ends the check early, and
            ' Initialize goes on with the values read so far.
            CheckConfigFile()
        Catch ex As Exception
            WriteSystemLog("DRARODORGlobals.Initialize, Fehler bei Kontrolle der Konfigurationsdatei: " + ex.Message, 45)
        End Try


        WriteSystemLog("DRARODORGlobal.Initialize: after CheckConfigFile. Status: " + m_ConfigState.ToString, 24)

        ' Only a positive state means a local DRARODOR folder has been chosen. State 0 (not yet
        ' set) and -1 (folder dialog cancelled) leave all local paths empty. In those states no
        ' language file is loaded, no categories are created and no rights check runs;
        ' CheckFunctionAvailible refuses every action.
        If m_ConfigState > 0 Then
            'Pfade der lokalen DRARODOR setzen, wenn Status nicht 0 ist. 
            'Damit wird eine Check der Connfig und Verzeichnisse auch wiederholt, falls diese für die Initialisierung nicht notwendig ist.
            m_DRARODORLocalDataPath = m_DrarodorLocalPath + "\data"
            ' The subfolders hang below the local path without a doubled separator because
            ' ReadConfig and AskDrarodorPath both strip trailing backslashes from it.
            m_LogPath = m_DrarodorLocalPath + "\DRARODORLog"
            m_DRARODORLocalTempPath = m_DrarodorLocalPath + "\Temp"
            m_DRARODORLocalResourcePath = m_DrarodorLocalPath + "\Resources"

            ' Missing folders are created; if the local path points to an unreachable drive, the
            ' exception is logged with id 46 and the later steps still use the derived paths.
            Try
                'Prüfen ob alle Pfade der lokalen DRARODOR Installation vorhanden sind, gegebenenfalls anlegen.
                CheckDirectory(m_DRARODORLocalDataPath)
                CheckDirectory(m_LogPath)
                CheckDirectory(m_DRARODORLocalTempPath)
                CheckDirectory(m_DRARODORLocalResourcePath)
            Catch ex As Exception
                WriteSystemLog("DRARODORGlobals.Initialize, Fehler bei Kontrolle von Verzeichnissen: " + ex.Message, 46)
            End Try

            ' From here on WriteLog and WriteSystemLog append to the log in the local DRARODOR
            ' folder instead of the one in the application-data folder.
            m_UserLogFilePath = m_LogPath + "\WelleRex.log"
            ' Cleared so the first write to the new log file checks its size.
            m_LogfileSizeChecked = False

            WriteLog("DRARODORGlobal.Initialize after get DRARODOR pathes", 29)
            WriteLog("DRARODORGlobal.Initialize DRARODORLocalDataPath: " + m_DRARODORLocalDataPath, 50)
            WriteLog("DRARODORGlobal.Initialize LogPath: " + m_LogPath, 51)
            WriteLog("DRARODORGlobal.Initialize DRARODORLocalTempPath: " + m_DRARODORLocalTempPath, 52)
            WriteLog("DRARODORGlobal.Initialize DRARODORLocalResourcePath: " + m_DRARODORLocalResourcePath, 53)
            WriteLog("DRARODORGlobal.Initialize Outlook Version: " + m_OutlookVersionMain.ToString, 54)
            WriteLog("DRARODORGlobal.Initialize Installations-Pfad: " + m_AppPath, 55)
            ' The version line combines the assembly version with the last write time of the
            ' add-in DLL found through DRARODOR.AppPath.
            WriteLog("DRARODORGlobal.Initialize Version: " + My.Application.Info.Version.ToString + " " + File.GetLastWriteTime(DRARODOR.AppPath + "\" + My.Application.Info.AssemblyName + ".dll").ToString, 56)

            Try
                'Loading language strings
                Call LoadLanguageStrings(m_DRARODORLocalResourcePath + "\WelleRexLanguage.xml")
            Catch ex As Exception
                WriteSystemLog("DRARODORGlobals.Initialize, Fehler beim Laden der Sprachdaten: " + ex.Message, 47)
            End Try


            ' Categories are looked up by their translated names after LoadLanguageStrings, so
            ' they take the current language; a category is added only when the lookup yields
            ' Nothing, dark orange for archived and blue for ignored mails.
            Try
                'Anlegen von global bentigten Kategorien, falls diese noch nicht vorhanden sind.
                If Globals.ThisAddIn.Application.Session.Categories.Item(DRARODOR.GetResourceString(COA_Rs_EmailCategoryArchived)) Is Nothing Then
                    Globals.ThisAddIn.Application.Session.Categories.Add(DRARODOR.GetResourceString(COA_Rs_EmailCategoryArchived), Outlook.OlCategoryColor.olCategoryColorDarkOrange)
                End If

                If Globals.ThisAddIn.Application.Session.Categories.Item(DRARODOR.GetResourceString(COA_Rs_EmailCategoryIgnored)) Is Nothing Then
                    Globals.ThisAddIn.Application.Session.Categories.Add(DRARODOR.GetResourceString(COA_Rs_EmailCategoryIgnored), Outlook.OlCategoryColor.olCategoryColorBlue)
                End If
            Catch ex As Exception
                WriteSystemLog("DRARODORGlobals.Initialize, Fehler beim Anlegen der E-Mail Kategorien: " + ex.Message, 48)
            End Try

            Try
                'Verbindungsdaten zur lokalen DRARODOR-Installation lesen und Rechteprüfung durchführen. Nur wenn letzte Prüfung mehr als einen Monat her ist. 
                If DateAdd(DateInterval.Month, 1, m_LastCheckDate) < Now.Date Then

                    WriteSystemLog("DRARODORGlobal.Initialize: before CheckInstallation", 25)
                    ' The installation checker receives the rights flags, language id and server
                    ' path fields; afterwards the date is set to today and CreateConfigFile writes
                    ' those fields, so the flags and the new date persist encrypted until the next
                    ' monthly check.
                    DRARODORInstallationChecker.CheckInstallation(m_InstallationComplete, m_AddInAllowed, m_InquiryAllowed, m_NewsletterAllowed, m_ArchiveAllowed, m_LanguageId, m_DrarodorServerPath, "/outlook_layout")
                    WriteSystemLog("DRARODORGlobal.Initialize: after CheckInstallation", 26)
                    m_LastCheckDate = Now.Date

                    WriteSystemLog("DRARODORGlobal.Initialize: before CheckConfigFile", 27)
                    CreateConfigFile()
                    WriteSystemLog("DRARODORGlobal.Initialize: after CheckConfigFile", 28)
                End If
            Catch ex As Exception
                WriteSystemLog("DRARODORGlobals.Initialize, Fehler bei Kontrolle der Installation: " + ex.Message, 49)
            End Try

            'Prüfung ob E-Mail Adresse erfasst ist und erfassen wenn nicht.
            If Not m_ArchivSettingsDone And m_ArchiveAllowed Then
                'Nachschauen ob schon entsprechende Adresseinstellung vorhanden ist.
                If Not CheckForEmailAddressSettings() Then
                    ' The first-start text appears at most once per instance; CheckConfigFile sets
                    ' the same flag when it has already shown its own first-start message.
                    If Not m_NewInstallationInfoShown Then
                        MsgBox(DRARODOR.GetResourceString(COA_Rs_InitOutlookStartedFirst) & vbCrLf & DRARODOR.GetResourceString(COA_Rs_InitSettingNeeded), vbInformation, DRARODOR.GetResourceString(COA_Rs_InitMsgHeader))
                        m_NewInstallationInfoShown = True
                    End If

                    'Abfrage der AnzeigeAdresse

                    ownEmail = InputBox(CStr(DRARODOR.GetResourceString(COA_Rs_InitAskEmail)), CStr(DRARODOR.GetResourceString(COA_Rs_InitMsgHeader)))
                    ' A cancelled or blank input writes no address file, yet settings_done is set
                    ' below, so the prompt does not return on the next start.
                    If Not String.IsNullOrWhiteSpace(ownEmail) Then
                        WriteEmailAddressSettings(ownEmail)
                    End If
                    m_ArchivSettingsDone = True
                Else
                    m_ArchivSettingsDone = True
                End If
                ' Persists settings_done in WelleRex.xml; this call sits outside any Try, so a
                ' write error propagates to the caller before the flags below are set.
                CreateConfigFile()
            End If
        End If

        ' IsInitalized only says that the run finished, not that a local folder is configured;
        ' with a state of zero or less it becomes True while LocalPath is still empty.
        m_IsInitalized = True
        m_InitalizeRunning = False

        WriteSystemLog("DRARODORGlobal.Initialize Konfiguration:", 60)
        WriteSystemLog("DRARODORGlobal.Initialize InstallationComplete: " + m_InstallationComplete.ToString, 61)
        WriteSystemLog("DRARODORGlobal.Initialize AddInAllowed: " + m_AddInAllowed.ToString, 62)
        WriteSystemLog("DRARODORGlobal.Initialize InquiryAllowed: " + m_InquiryAllowed.ToString, 63)
        WriteSystemLog("DRARODORGlobal.Initialize NewsletterAllowed: " + m_NewsletterAllowed.ToString, 64)
        WriteSystemLog("DRARODORGlobal.Initialize ArchiveAllowed: " + m_ArchiveAllowed.ToString, 65)
        WriteSystemLog("DRARODORGlobal.Initialize LanguageId: " + m_LanguageId.ToString, 66)
        WriteSystemLog("DRARODORGlobal.Initialize LastCheckDate: " + m_LastCheckDate.ToString, 67)
        WriteSystemLog("DRARODORGlobal.Initialize ArchivFromOutlook: " + m_ArchivFromOutlook.ToString, 68)
        WriteSystemLog("DRARODORGlobal.Initialize ArchivSettingsDone: " + m_ArchivSettingsDone.ToString, 69)

        ' Set only by AskDrarodorPath after a folder was chosen. At this point only the message is
        ' shown.
        If m_MustRestartOutlook Then
            MsgBox(DRARODOR.GetResourceString(COA_Rs_InitOutlookWillBeClosed) & vbCrLf & DRARODOR.GetResourceString(COA_Rs_InitAskForRestart), vbInformation, DRARODOR.GetResourceString(COA_Rs_InitMsgHeader))
        End If


    End Sub


    ''' <summary>
    ''' Directory.CreateDirectory builds any missing parent folders as well, and an existing folder
    ''' is left untouched.
    ''' </summary>
    Private Sub CheckDirectory(ByVal PathToCheck As String)
        'Prüfen, ob ein Verzeichnis vorhanden ist, gegebenenfalls anlegen.
        If Not IO.Directory.Exists(PathToCheck) Then
            IO.Directory.CreateDirectory(PathToCheck)
        End If
    End Sub


    ''' <summary>
    ''' Ensures WelleRex.xml exists, reads it, rewrites it when ReadConfig asks for that, and then
    ''' prompts for the local folder when needed. The texts here are fixed German or English strings
    ''' chosen by the system language, because the language file is loaded only later in Initialize
    ''' and GetResourceString would still return bare ids.
    ''' </summary>
    Private Sub CheckConfigFile()
        WriteSystemLog("DRARODORGlobal.CheckConfigFile Start", 1100)
        '########################################################
        '#### Prüfung der Konfigurationsdatei                ####
        '########################################################

        'Zunächst prüfen, ob die Konfigurationsdatei vorhanden ist, wenn nicht, dann neu anlegen. 
        'Sonst kann der User keine neuen Einstellungen vornehmen
        If Not IO.File.Exists(m_ConfigFilePath) Then
            ' A file written by a fresh instance carries state 0 and empty paths, which the read
            ' below turns into the first-start prompt.
            WriteSystemLog("DRARODORGlobal.CheckConfigFile Konfigurationsdatei nicht vorhanden -> schreiben", 1101)
            'Konfigurationsdatei anlegen und schreiben
            CreateConfigFile()
        End If

        'Konfigurationsdatei ermitteln (wird neu angelegt, wenn nicht vorhanden) 
        'aus den Einstellungen der Konfigurationsdatei, Lesen des Pfades zum lokalen DRARODOR-Verzeichnis  und ob überhaupt weitergearbeitet werden soll.
        If IO.File.Exists(m_ConfigFilePath) Then
            WriteSystemLog("DRARODORGlobal.CheckConfigFile Konfigurationsdatei vorhanden", 1102)
            Call ReadConfig()
            WriteSystemLog("DRARODORGlobal.CheckConfigFile Konfigurationsdatei gelesen", 1103)

            ' ReadConfig requests a rewrite when the stored add-in path differs from the current
            ' one, so the file then records where this add-in runs from.
            If m_MustWriteConfig Then
                WriteSystemLog("DRARODORGlobal.CheckConfigFile Konfigurationsdatei schreiben", 1104)
                CreateConfigFile()
            End If

        End If

        WriteSystemLog("DRARODORGlobal.CheckConfigFile Konfigurationsstatus: " + m_ConfigState.ToString, 1104)

        '########################################################
        '#### Prüfung Status und DRARODOR-Verzeichnis             ####
        '########################################################

        'Abfrage DRARODOR-Verzeichnis nur bei erstem Start und nicht vorhandenem Verzeichnis und originalem Status
        If m_ConfigState >= 0 Then
            ' State -1 never prompts. State 0 always prompts, and a positive state prompts again
            ' when the chosen folder has vanished; in both cases at least one Outlook Explorer
            ' must exist, otherwise the prompt is skipped and the state stays unchanged.
            If (m_ConfigState = 0 Or Not Directory.Exists(m_DrarodorLocalPath)) AndAlso Globals.ThisAddIn.Application.Explorers.Count > 0 Then
                'Info vorab zum ersten Start
                If m_SystemLanguageShort.ToUpper() = "DE" Then
                    MsgBox("Outlook wird das erste Mal in Verbindung mit PcPräsent gestartet." + vbCrLf +
                           "Hier sind mehrere Einstellungen erforderlich." + vbCrLf + vbCrLf +
                           "Outlook wird anschließend beendet und muss neu gestartet werden.",
                           vbInformation, "PcPräsent in Outlook")
                Else
                    MsgBox("Outlook has been started the first time in connection with PcPräsent." + vbCrLf +
                            "Here are some settings needed." + vbCrLf + vbCrLf +
                            "After settings are done, Outlook will be closed and must be restarted again.",
                            vbInformation, "PcPräsent in Outlook")
                End If
                ' Marked so Initialize does not show its own first-start message as well.
                m_NewInstallationInfoShown = True
                ' Sets the state to 1 or -1 and writes WelleRex.xml at once, so the answer
                ' persists even if Initialize stops later.
                Call AskDrarodorPath()
            End If
        End If


    End Sub


    '########################################################
    '#### Handhabung mit der Konfigurationsdatei         ####
    '########################################################

    Public Sub DeleteConfigFile()
        'Konfigurationsdatei löschen wenn dise Vorhanden ist
        If IO.File.Exists(m_ConfigFilePath) Then
            ' After deletion a new instance finds no WelleRex.xml, writes one with state 0 and
            ' asks for the local folder again during its Initialize.
            IO.File.Delete(m_ConfigFilePath)
        End If
    End Sub

    ''' <summary>
    ''' Overwrites WelleRex.xml from the current fields. ReadConfig reads the same element and
    ''' attribute names, so a rename here must be mirrored there. Called after each change that has
    ''' to persist: folder choice, rights check, settings prompt and a changed add-in path.
    ''' </summary>
    Public Sub CreateConfigFile()
        'Konfigurationsdatei schreiben

        Dim outputUniEncoding As New UnicodeEncoding()
        ' UnicodeEncoding writes UTF-16 with a byte-order mark, which the XmlTextReader in
        ' ReadConfig detects when reading the file back.
        Dim xmlWriter As New XmlTextWriter(m_ConfigFilePath, outputUniEncoding)
        xmlWriter.Formatting = Formatting.Indented
        xmlWriter.Indentation = 4

        WriteSystemLog("DRARODORGlobal.CreateConfigFile Start", 1110)

        xmlWriter.WriteStartDocument()

        xmlWriter.WriteStartElement("WelleRex")
        ' ReadConfig compares this value with COA_ConfigVersion; any other value, including a
        ' missing attribute, resets the last-check date and forces a new rights check.
        xmlWriter.WriteAttributeString("version", COA_ConfigVersion)


        xmlWriter.WriteStartElement("drarodor_settings")
        xmlWriter.WriteAttributeString("state", m_ConfigState.ToString)
        xmlWriter.WriteAttributeString("drarodor_local_path", m_DrarodorLocalPath)
        xmlWriter.WriteAttributeString("drarodor_server_path", m_DrarodorServerPath)
        xmlWriter.WriteEndElement()

        ' Installation state and language are stored as plain text, while the four rights flags
        ' and the last-check date go only into the encrypted version attribute.
        xmlWriter.WriteStartElement("drarodor_version")
        xmlWriter.WriteAttributeString("inst_complete", m_InstallationComplete.ToString)
        xmlWriter.WriteAttributeString("language", m_LanguageId)
        xmlWriter.WriteAttributeString("version", EncryptVersionInfo)
        xmlWriter.WriteEndElement()

        xmlWriter.WriteStartElement("addin_settings")
        ' Recording the add-in folder lets ReadConfig notice a start from another folder and ask
        ' for a rewrite.
        xmlWriter.WriteAttributeString("addin_path", m_AppPath)
        xmlWriter.WriteEndElement()

        ' archiv_on stores the raw switch, not the ArchivFromOutlook property that also depends on
        ' the archive right.
        xmlWriter.WriteStartElement("email_archiv")
        xmlWriter.WriteAttributeString("archiv_on", m_ArchivFromOutlook.ToString)
        xmlWriter.WriteAttributeString("settings_done", m_ArchivSettingsDone.ToString)
        xmlWriter.WriteEndElement()

        xmlWriter.WriteEndElement()

        xmlWriter.Close()

        WriteSystemLog("DRARODORGlobal.CreateConfigFile Ende", 1111)

    End Sub


    ''' <summary>
    ''' Joins the four rights flags and the last-check date with semicolons, e.g.
    ''' True;False;True;True;&lt;date&gt;, encrypts the UTF-8 text with AES in its default mode and
    ''' padding, and returns Base64 for the XML attribute. DecryptVerStr must use the same key and
    ''' IV bytes, and ReadConfig relies on this field order.
    ''' </summary>
    Private Function EncryptVersionInfo() As String
        Dim encrypted As String = ""

        ' Boolean.ToString gives True or False in any culture, but the date part follows the
        ' current culture and ReadConfig parses it in the current culture too; under another
        ' culture the parse can fail, the date becomes DateTime.MinValue and a new rights check
        ' follows.
        Dim plainText As String = m_AddInAllowed.ToString + ";" + m_InquiryAllowed.ToString + ";" + m_NewsletterAllowed.ToString + ";" + m_ArchiveAllowed.ToString + ";" + m_LastCheckDate.ToString
        Using aesAlg = System.Security.Cryptography.Aes.Create()
            Dim strKey As String = "YOUR_AES_KEY_16B"
            Dim byKey() As Byte = System.Text.Encoding.Default.GetBytes(strKey)
            ' Key and IV come from fixed strings through Encoding.Default; their byte lengths must
            ' be sizes AES accepts or the setters throw.
            aesAlg.Key = byKey

            Dim strIv As String = "YOUR_AES_IV_16BY"
            Dim byIv() As Byte = System.Text.Encoding.Default.GetBytes(strIv)
            aesAlg.IV = byIv

            Dim encryptor = aesAlg.CreateEncryptor(aesAlg.Key, aesAlg.IV)

            Using msEncrypt As New MemoryStream()
                Using csEncrypt As New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)
                    Using swEncrypt As New StreamWriter(csEncrypt)
                        swEncrypt.Write(plainText)
                    End Using
                    ' Read only after the StreamWriter's Using block has ended: disposing it
                    ' closes the CryptoStream, which writes the final padded block.
                    ' MemoryStream.ToArray still works on the closed stream.
                    Dim encrypted2() As Byte = msEncrypt.ToArray()
                    encrypted = Convert.ToBase64String(encrypted2)
                End Using
            End Using
        End Using

        EncryptVersionInfo = encrypted
    End Function


    ''' <summary>
    ''' Reverses EncryptVersionInfo: Base64 to bytes, then AES decryption with the same key and IV.
    ''' Malformed Base64 raises FormatException and a wrong key or damaged text typically a
    ''' CryptographicException; neither is caught here, so it ends ReadConfig and Initialize logs it
    ''' as a config-check error.
    ''' </summary>
    Private Function DecryptVerStr(ByVal StrToDecrypt As Object) As String
        Dim plaintext As String = ""

        Dim cipherText As Byte() = Convert.FromBase64String(CStr(StrToDecrypt))

        Using aesAlg = System.Security.Cryptography.Aes.Create()
            Dim strKey As String = "YOUR_AES_KEY_16B"
            Dim byKey() As Byte = System.Text.Encoding.Default.GetBytes(strKey)
            aesAlg.Key = byKey

            Dim strIv As String = "YOUR_AES_IV_16BY"
            Dim byIv() As Byte = System.Text.Encoding.Default.GetBytes(strIv)
            aesAlg.IV = byIv

            Dim decryptor = aesAlg.CreateDecryptor(aesAlg.Key, aesAlg.IV)

            Using msDecrypt As New MemoryStream(cipherText)
                Using csDecrypt As New CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read)
                    Using srDecrypt As New StreamReader(csDecrypt)
                        plaintext = srDecrypt.ReadToEnd()
                    End Using
                End Using
            End Using
        End Using

        DecryptVerStr = plaintext
    End Function


    ''' <summary>
    ''' Reads WelleRex.xml element by element into the fields. Missing attributes keep the values
    ''' from New or an earlier read; values that fail Boolean.TryParse or Date.TryParse set the
    ''' field to False or DateTime.MinValue, because TryParse always assigns its output argument.
    ''' </summary>
    Private Sub ReadConfig()
        'die Konfiguration aus der Config abfragen
        Dim reader As XmlReader = New XmlTextReader(m_ConfigFilePath) With {.DtdProcessing = DtdProcessing.Prohibit}
        Dim verStr As String
        Dim ax() As String

        ' Assumes a rewrite is needed until the addin_settings element proves the stored add-in
        ' path is current.
        m_MustWriteConfig = True
        ' Default for a root without a version attribute; it differs from COA_ConfigVersion, so
        ' such a file counts as an old config.
        Dim ConfigName As String = "0.0"

        WriteSystemLog("DRARODORGlobal.ReadConfig Start", 1120)

        'Pfad des DRARODOR Verzeichnisses lesen
        Do While (reader.Read())

            ' Only start tags are handled; MoveToAttribute moves the reader onto an attribute of
            ' the current element, and the next Read continues after that element.
            Select Case reader.NodeType
                Case XmlNodeType.Element
                    Select Case reader.Name
                        Case "WelleRex"
                            If reader.AttributeCount > 0 Then
                                If reader.MoveToAttribute("version") Then
                                    ConfigName = reader.Value
                                End If
                            End If
                        ' Attributes are looked up by name, so their order in the file does not
                        ' matter and each MoveToAttribute works even after the reader stands on
                        ' another attribute of the same element.
                        Case "drarodor_settings"
                            If reader.AttributeCount > 0 Then
                                If reader.MoveToAttribute("drarodor_local_path") Then
                                    m_DrarodorLocalPath = reader.Value
                                End If
                                If reader.MoveToAttribute("drarodor_server_path") Then
                                    m_DrarodorServerPath = reader.Value
                                End If
                                If reader.MoveToAttribute("state") Then
                                    ' A non-numeric state falls back to 0, which triggers the
                                    ' folder prompt in CheckConfigFile; a missing state attribute
                                    ' leaves the earlier value.
                                    If IsNumeric(reader.Value) Then
                                        m_ConfigState = CLng(reader.Value)
                                    Else
                                        m_ConfigState = 0
                                    End If
                                End If
                            End If


                        Case "addin_settings"
                            If reader.AttributeCount > 0 Then
                                If reader.MoveToAttribute("addin_path") Then
                                    ' Compared with m_AppPath, which has no trailing backslash, so
                                    ' a stored path ending in a backslash counts as different and
                                    ' causes a rewrite.
                                    If reader.Value = m_AppPath Then
                                        m_MustWriteConfig = False
                                    End If
                                End If
                            End If
                        Case "drarodor_version"
                            If reader.AttributeCount > 0 Then
                                If reader.MoveToAttribute("inst_complete") Then
                                    Boolean.TryParse(reader.Value, m_InstallationComplete)
                                End If
                                If reader.MoveToAttribute("language") Then
                                    ' An empty language attribute keeps the previous id, de by
                                    ' default.
                                    If Not String.IsNullOrEmpty(reader.Value) Then
                                        m_LanguageId = reader.Value
                                    End If
                                End If
                                If reader.MoveToAttribute("version") Then
                                    If Not String.IsNullOrEmpty(reader.Value) Then
                                        verStr = reader.Value
                                        ' Within this class, only this attribute and the
                                        ' CheckInstallation call in Initialize write the four
                                        ' rights fields.
                                        verStr = DecryptVerStr(verStr)
                                        ax = verStr.Split(CChar(";"))
                                        ' UBound minus LBound is one less than the element count,
                                        ' so >= 4 demands at least five fields; with fewer, all
                                        ' four flags and the date keep their earlier values, and
                                        ' fields after the fifth are ignored.
                                        If UBound(ax) - LBound(ax) >= 4 Then
                                            Boolean.TryParse(ax(LBound(ax)), m_AddInAllowed)
                                            Boolean.TryParse(ax(LBound(ax) + 1), m_InquiryAllowed)
                                            Boolean.TryParse(ax(LBound(ax) + 2), m_NewsletterAllowed)
                                            Boolean.TryParse(ax(LBound(ax) + 3), m_ArchiveAllowed)
                                            Date.TryParse(ax(LBound(ax) + 4), m_LastCheckDate)
                                        End If
                                    End If
                                End If
                            End If
                        Case ("email_archiv")
                            If reader.AttributeCount > 0 Then
                                If reader.MoveToAttribute("archiv_on") Then
                                    Boolean.TryParse(reader.Value, m_ArchivFromOutlook)
                                End If
                                If reader.MoveToAttribute("settings_done") Then
                                    Boolean.TryParse(reader.Value, m_ArchivSettingsDone)
                                End If
                            End If
                    End Select
            End Select

        Loop
        reader.Close()

        'Prüfung ob alte Config geladen ist.
        If ConfigName <> COA_ConfigVersion Then
            ' Any other config version discards the stored check date, so the next Initialize
            ' repeats the rights check.
            m_LastCheckDate = DateSerial(1990, 1, 1)
        End If

        'Sicherstellen, dass kein angehängter "\" im Pfad ist. 
        If Len(m_DrarodorLocalPath) > 0 Then
            ' Guarded by the length check because InStr needs a start position of at least 1;
            ' D:\DRARODOR\ becomes D:\DRARODOR.
            Do While InStr(Len(m_DrarodorLocalPath), m_DrarodorLocalPath, "\") > 0
                m_DrarodorLocalPath = Left(m_DrarodorLocalPath, Len(m_DrarodorLocalPath) - 1)
            Loop
        End If

        If Len(m_DrarodorServerPath) > 0 Then
            Do While InStr(Len(m_DrarodorServerPath), m_DrarodorServerPath, "\") > 0
                m_DrarodorServerPath = Left(m_DrarodorServerPath, Len(m_DrarodorServerPath) - 1)
            Loop
        End If

        WriteSystemLog("DRARODORGlobal.ReadConfig Ende", 1120)
    End Sub


    '########################################################
    '#### AddIn Funktionen                               ####
    '########################################################

    Public Sub AskDrarodorPath()
        'Frage nach Pfad zum lokalen DRARODOR-Verzeichnis

        Dim fldDialog As FolderBrowserDialog = New FolderBrowserDialog()
        ' The dialog text is German only when the system language is de and English otherwise,
        ' since language resources are not yet loaded when CheckConfigFile calls this.
        If m_SystemLanguageShort.ToUpper() = "DE" Then
            fldDialog.Description = "WelleRex" + vbCrLf + vbCrLf + "Bitte lokales DRARODOR-Verzeichnis auswählen"
        Else
            fldDialog.Description = "WelleRex" + vbCrLf + vbCrLf + "Please select local DRARODOR folder"
        End If

        ' Hiding the New Folder button means the user has to pick a folder that already exists.
        fldDialog.ShowNewFolderButton = False

        ' Preselects C:\DRARODOR only when it exists; otherwise the dialog opens at its default
        ' location.
        If Directory.Exists("C:\DRARODOR") Then
            fldDialog.SelectedPath = "C:\DRARODOR"
        End If

        ' OK stores the chosen path without trailing backslash, sets state 1 and requests the
        ' restart message; any other result sets state -1, which stops later prompts.
        If fldDialog.ShowDialog() = DialogResult.OK Then
            m_DrarodorLocalPath = fldDialog.SelectedPath
            Do While InStr(Len(m_DrarodorLocalPath), m_DrarodorLocalPath, "\") > 0
                m_DrarodorLocalPath = Left(m_DrarodorLocalPath, Len(m_DrarodorLocalPath) - 1)
            Loop
            m_ConfigState = 1
            m_MustRestartOutlook = True
        Else
            m_ConfigState = -1
        End If

        ' Written in both cases so the choice or the refusal persists even if Initialize stops
        ' later.
        CreateConfigFile()
    End Sub

    ''' <summary>
    ''' Builds one command line from the local path, the program name and both arguments separated
    ''' by spaces, and starts it through Shell with a focused normal window. With Wait True, Shell
    ''' blocks until the program exits. Arguments are passed exactly as given, so callers must quote
    ''' values that contain spaces.
    ''' </summary>
    Public Sub StartDRARODORMessenger(ByVal CallCommand As String, ByVal CallOption As String, Optional ByVal Wait As Boolean = False)


        WriteSystemLog("DRARODORGlobal.StartDRARODORMessenger: " + m_DrarodorLocalPath + "\DRARODORMessageVonEmail.exe " + CallCommand + " " + CallOption, 1130)
        Shell(m_DrarodorLocalPath + "\DRARODORMessageVonEmail.exe " + CallCommand + " " + CallOption, AppWinStyle.NormalFocus, Wait)
    End Sub

    ''' <summary>
    ''' Same pattern as StartDRARODORMessenger with a single argument, and it never waits for the
    ''' program.
    ''' </summary>
    Public Sub StartDRARODORAnfrageEmail(ByVal CallCommand As String)
        WriteSystemLog("DRARODORGlobal.StartDRARODORAnfrageEmail: " + m_DrarodorLocalPath + "\DRARODORAnfrageEmail.exe " + CallCommand, 1140)
        Shell(m_DrarodorLocalPath + "\DRARODORAnfrageEmail.exe " + CallCommand, AppWinStyle.NormalFocus)
    End Sub

    ''' <summary>
    ''' Starts the archive program with the data file as its only argument, blocks until the program
    ''' exits and returns its exit code, or -1 when the process is not reported as exited.
    ''' </summary>
    Public Function StartDRARODOROutlookArchiv(ByVal FilePathData As String, Optional ByVal Wait As Boolean = False) As Integer
        Dim ReturnValue As Integer = -1

        WriteSystemLog("DRARODORGlobal.StartDRARODOROutlookArchiv: " + m_DrarodorLocalPath + "\DRARODOROutlookArchivierung.exe  /email_data:" + Chr(34) + FilePathData + Chr(34), 1150)

        ' Process.Start takes program and arguments separately, so spaces in the local path need
        ' no quoting here, while the data path is wrapped in quotes: C:\Temp\a b.xml becomes
        ' /email_data:"C:\Temp\a b.xml".
        Dim archivProcess As Process = Process.Start(m_DrarodorLocalPath + "\DRARODOROutlookArchivierung.exe", "/email_data:" + Chr(34) + FilePathData + Chr(34))

        archivProcess.WaitForExit()
        WriteSystemLog("DRARODORGlobal.StartDRARODOROutlookArchiv Nach Warten", 1151)
        ' Once WaitForExit has returned, HasExited is normally True and ExitCode is read; -1
        ' remains only when it is not.
        If archivProcess.HasExited Then
            WriteSystemLog("DRARODORGlobal.StartDRARODOROutlookArchiv HasExited", 1152)
            ReturnValue = archivProcess.ExitCode
        End If

        WriteSystemLog("DRARODORGlobal.StartDRARODOROutlookArchiv Ende: " + ReturnValue.ToString, 1152)

        StartDRARODOROutlookArchiv = ReturnValue
    End Function

    ''' <summary>
    ''' Decides from the flags of the last config read or rights check: the info, archive-view,
    ''' order, offer, letter and boiler-plate actions need a complete installation; supplier
    ''' selection and inquiry sending also need the inquiry right, newsletter sending the newsletter
    ''' right, and archiving the archive right. A refusal shows a message box unless SuppressInfo is
    ''' True.
    ''' </summary>
    Public Function CheckFunctionAvailible(ByVal ActionType As COAAction, Optional ByVal SuppressInfo As Boolean = False) As Boolean
        Dim ReturnValue As Boolean = False
        WriteSystemLog("DRARODORGlobal.CheckFunctionAvailible Start: " + ActionType.ToString, 1160)

        'Prüfung der Installations und Rechteberechtigung
        Select Case ActionType
            Case DRARODORGlobals.COAAction.COA_FT_CallInfo, COAAction.COA_FT_CallArchiv, COAAction.COA_FT_NewOrder, COAAction.COA_FT_NewOffer, COAAction.COA_FT_NewLetter, COAAction.COA_FT_AddBoilerPlateText
                'InstallationsPrüfung
                If m_InstallationComplete Then
                    ReturnValue = True
                End If

            Case DRARODORGlobals.COAAction.COA_FT_SelectSupplier, COAAction.COA_FT_SendInquiry
                'InstallationsPrüfung + Rechte
                If m_InstallationComplete And m_InquiryAllowed Then
                    ReturnValue = True
                End If

            Case DRARODORGlobals.COAAction.COA_FT_SendNewsletter
                'InstallationsPrüfung + Rechte
                If m_InstallationComplete And m_NewsletterAllowed Then
                    ReturnValue = True
                End If

            Case DRARODORGlobals.COAAction.COA_FT_Archive
                If m_InstallationComplete And m_ArchiveAllowed Then
                    ReturnValue = True
                End If

            Case Else
                ReturnValue = False
        End Select

        ' The text comes from GetResourceString, so while the language table is still empty the
        ' box shows the key ui.message.functionNotAvailible itself.
        If Not ReturnValue And Not SuppressInfo Then
            MsgBox(DRARODOR.GetResourceString(COA_Rs_FunctionNotAvailible))
        End If

        WriteSystemLog("DRARODORGlobal.CheckFunctionAvailible Ende: " & ReturnValue, 1161)

        CheckFunctionAvailible = ReturnValue
    End Function


    '########################################################
    '#### Sprachfunktionen                               ####
    '########################################################

    Public Function GetResourceString(ByVal ResourceId As String) As Object
        ' Returns an Object: the translated text when the id is known, otherwise the id string
        ' itself, so an unknown or misspelt id appears verbatim in the UI rather than failing;
        ' callers convert it, e.g. with CStr.
        Dim ReturnValue As Object

        ReturnValue = ResourceId
        If _LanguageResources.Contains(ResourceId) Then
            Dim languageString = CType(_LanguageResources(ResourceId), COALanguageResource)
            ' The language id comes from the config and is de by default.
            ReturnValue = languageString.GetLanguageString(m_LanguageId)
        End If

        GetResourceString = ReturnValue

    End Function

    ''' <summary>
    ''' Rebuilds _LanguageResources from WelleRexLanguage.xml, lets CheckIfAllLanguageResources add
    ''' each default id the file lacks, and rewrites the file when defaults were added or
    ''' ReadLanguageStrings reported a nonzero count. A missing file therefore yields a table of
    ''' German defaults and a freshly written file.
    ''' </summary>
    Private Sub LoadLanguageStrings(ByVal LanguageFilePath As String)

        Dim NewUpdate As Long = 0

        'Steuerung des Lesens der Sprachinformationen aus der XML in den Hashtable
        Dim languagedoc As New Xml.XmlDocument
        Dim tagelement As Xml.XmlElement
        Dim languageNode As Xml.XmlNode
        Dim languageResource As XmlNode

        ' Without a resolver, XmlDocument fetches no external DTDs or entities while loading the
        ' file.
        languagedoc.XmlResolver = Nothing

        'Zunächst prüfen ob Sprachdatei vorhanden und lesen
        _LanguageResources = New Hashtable
        If IO.File.Exists(LanguageFilePath) Then


            languagedoc.Load(LanguageFilePath)
            ' FirstChild can be the XML declaration or a comment, so the loop walks the siblings
            ' until it meets the language_resources element.
            languageNode = languagedoc.FirstChild

            Do While Not (languageNode Is Nothing)
                If languageNode.Name = "language_resources" And languageNode.NodeType = XmlNodeType.Element Then
                    languageResource = languageNode.FirstChild
                    Do While Not (languageResource Is Nothing)
                        If languageResource.Name = "language_resource" And languageResource.NodeType = XmlNodeType.Element Then
                            tagelement = CType(languageResource, Xml.XmlElement)
                            If tagelement.HasAttribute("id") Then
                                ' Ids are trimmed and empty ids skipped; for a duplicate id only
                                ' the first element is kept, and the later ones disappear whenever
                                ' the file is rewritten.
                                Dim elementId As String = Trim(tagelement.GetAttribute("id"))
                                If Len(elementId) > 0 Then
                                    If Not _LanguageResources.Contains(elementId) Then
                                        Dim newLanguageResource As New COALanguageResource(elementId, "")
                                        ' Each resource reads its own strings from the element;
                                        ' the returned numbers are summed, and any nonzero total
                                        ' makes LoadLanguageStrings rewrite the file.
                                        NewUpdate = NewUpdate + newLanguageResource.ReadLanguageStrings(tagelement)
                                        _LanguageResources.Add(elementId, newLanguageResource)
                                    End If
                                End If
                            End If
                        End If

                        languageResource = languageResource.NextSibling
                    Loop


                End If
                languageNode = languageNode.NextSibling
            Loop
        End If


        'Abgleich ob alle Sprachinfos vorhanden, oder Update durchgeführt wurde
        If Not CheckIfAllLanguageResources() Or NewUpdate > 0 Then
            'Schreiben der languageResources Datei, wenn neue languageDefaults enthalten sind.
            Call WriteLanguageResources(LanguageFilePath)
        End If
    End Sub

    ''' <summary>
    ''' Adds each default id missing from _LanguageResources and returns False if it added any.
    ''' LoadLanguageStrings calls it first in a non-short-circuit Or, so it runs even when a rewrite
    ''' is already due; rewriting that test as OrElse with the count checked first would skip adding
    ''' the defaults.
    ''' </summary>
    Private Function CheckIfAllLanguageResources()
        Dim ReturnValue As Object = True

        For Each defaultResource As COADefaultLanguageResource In _DefaultLanguageResources
            If Not _LanguageResources.Contains(defaultResource.ResourceId) Then
                'Wenn ein Eintrag nicht vorhanden ist, dann dieses melden, 
                'anschließen fehlende LanguageRessources eintragen und die languageDatei neu schreiben lassen 
                ReturnValue = False
                ' New entries take the German default text from _DefaultLanguageResources.
                Dim newLanguageResource As New COALanguageResource(defaultResource.ResourceId, defaultResource.DefaultLanguageString)
                _LanguageResources.Add(defaultResource.ResourceId, newLanguageResource)
            End If
        Next
        CheckIfAllLanguageResources = ReturnValue
    End Function

    ''' <summary>
    ''' Recreates the language file from the table: deletes the old file, makes sure the folder
    ''' exists, writes a UTF-8 declaration and a language_resources root, and lets each
    ''' COALanguageResource append itself. Entries follow Hashtable key order, not file or default
    ''' order, so the order inside the file can change with each rewrite.
    ''' </summary>
    Private Sub WriteLanguageResources(ByVal LanguageFilePath As String)
        Dim languagedoc As New Xml.XmlDocument
        Dim declarationNode As XmlProcessingInstruction
        Dim rootnode As Xml.XmlElement
        Dim resourcesId As ICollection
        Dim languageResource As COALanguageResource
        Dim resourceId As String

        'Zunächst bestehende languageFile löschen und Verzeichnis vorsichern
        If IO.File.Exists(LanguageFilePath) Then
            IO.File.Delete(LanguageFilePath)
        End If
        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(LanguageFilePath)) Then
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(LanguageFilePath))
        End If

        'Create the XmlDeclaration and specify UTF-8 Encoding.
        declarationNode = languagedoc.CreateProcessingInstruction("xml", "version=""1.0"" encoding=""UTF-8""")
        languagedoc.InsertBefore(declarationNode, languagedoc.ChildNodes.Item(0))

        'Dokument Root Node anlegen
        rootnode = languagedoc.CreateElement("language_resources")
        languagedoc.AppendChild(rootnode)

        'Idws einlesen und Elemente anhand Identifier aus Dictionary lesen und wegschreiben.
        'Schleife über ResourcenId's
        resourcesId = _LanguageResources.Keys
        For Each resourceId In resourcesId
            languageResource = CType(_LanguageResources(resourceId), COALanguageResource)
            languageResource.AddToXml(languagedoc, rootnode, 2)

        Next

        ' A final line break inside the root puts the closing tag on its own line.
        rootnode.AppendChild(languagedoc.CreateTextNode(vbCrLf))

        'Dokument speichern
        languagedoc.Save(LanguageFilePath)
    End Sub

    ''' <summary>
    ''' Lists each id that must exist in the language file with its German default;
    ''' GetResourceString never reads this list, so a new resource constant needs an entry here to
    ''' get a text on first run.
    ''' </summary>
    Private Sub FillDefaultlanguageResources()
        'ALle benötigten Resource Id's eintragen
        _DefaultLanguageResources = New List(Of COADefaultLanguageResource)

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibActionPl, "Aktionen"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibInfo, "Info"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibInfoToolTip, "Öffnet das DRARODOR Info-System"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibArchiv, "Archiv"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibArchivToolTip, "Öffnet as DRARODOR Archiv-System"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibOrder, "Auftrag"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibOrderToolTip, "Öffnet einen neuen Auftrag"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibOffer, "Angebot"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibOfferToolTip, "Öffnet ein neues Angebot"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibLetter, "Brief"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibLetterToolTip, "Öffnet DRARODORTextverarbeitung"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibInquiry, "Anfrage"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibSelectSupplier, "Lieferanten auswählen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibSelectSupplierToolTip, "Auswählen der Empfänger aus den DRARODOR Lieferanten"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibSendInquiry, "Senden"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibSendInquiryTooltip, "E-Mail an die ausgewählten Empfänger versenden"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibNewsletter, "Kunden Newsletter"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibSendNewsletter, "Kunden-Newsletter Senden"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibSendNewsletterTooltip, "Excel-Tabelle (10/3) mit Empfängern auswählen und Newsletter versenden. "))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibInsert, "Einfügen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibInsertSalutation, "Anrede einfügen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibInsertSalutationTooltip, "Anrede aus PcPräsent ermitteln, auswählen und einfügen"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibBoilerPlateTexts, "Textbausteine"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibBoilerPlateTextInsert, "Textbaustein einfügen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibBoilerPlateTextInsertToolTip, "Textbaustein auswählen und in E-Mail einfügen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibBoilerPlateTextsImport, "Textbausteine importieren"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibBoilerPlateTextsImportToolTip, "Textbausteine aus PcPräsent nach Outlook importieren"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibHelp, "Hilfe"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibAbout, "Über WelleRex"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibAboutToolTip, "Informationen zu WelleRex"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibEmail, "E-Mail"))
        ' vbCrLf inside a default becomes part of the stored string, giving a two-line text.
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibNewEmail, "Neue" + vbCrLf + "E-Mail-Nachricht"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibNewEmailToolTip, "Erstellt eine neue E-Mail-Nachricht"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibGroupInfo, "Info"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibLblVersion, "Version"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibOpenFolder, "Öffnen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibOpenFolderCustomer, "Kundenordner"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibOpenFolderCustomerToolTip, "Öffnet den Kundenordner anhand der E-Mail-Adresse"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibOpenFolderSupplier, "Lieferantenordner"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibOpenFolderSupplierToolTip, "Öffnet den Lieferantenordner anhand der E-Mail-Adresse"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibOpenFolderOrder, "Auftragsordner"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibOpenFolderOrderToolTip, "Öffnet den Auftragsordner entsprechend der Auftragsnummer im Betreff"))


        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_CmdSalutation, "Anrede einfügen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_CmdOk, "Ok"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_CmdCancel, "Abbrechen"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FunctionNotAvailible, "Diese Funktion steht leider zur Zeit nicht zur Verfügung"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_Recipient, "Empfänger"))

        'Frm Recipients
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmRecipientsHeader, "Anfragen versenden"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmRecipientsHeaderNewsletter, "Newsletter versenden"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmRecipientsListHeader, "Anfrage wird an folgende Empfänger versendet"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmRecipientsListHeaderNewsletter, "Der Newsletter wird an folgende Empfänger versendet"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmRecipientsListHeaderNotSentNewsletter, "An die unten aufgeführten Empfänger konnten keine E-Mails versendet werden. Die anderen E-Mails wurden versendet."))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmRecipientsSupplier, "Lieferant"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmRecipientsCustomer, "Kunde"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmRecipientsSalutation, "Anrede"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmRecipientsEmail, "E-Mail"))
        ' The $Anrede$ token is plain text inside this default; no placeholder replacement happens
        ' in this class.
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmRecipientsInfoSalutation, "Die Anrede wird am Textanfang automatisch eingfügt." + vbCrLf +
                                                                          "Falls sie an einer anderen Stelle stehen soll, dann bitte folgenden Platzhalter für die Anrede einfügen:" + vbCrLf + "$Anrede$"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmRecipientsSubject, "Betreff"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmInfoHeader, "Über WelleRex"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmInfoVersion, "Version"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmInfoDate, "Datum"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmInfoInstance, "Instanz"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmInfoAppPath, "Anwendungs-Pfad"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmInfoDrarodorPath, "DRARODOR-Pfad"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmInfoConffigPath, "Konfigurations-Pfad"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SelectRecipientFirst, "Bitte zunächst Empfänger auswählen!"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_EmailsAreSent, "E-Mails wurden versendet!"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_EmailsWillBeSend, "Die E-Mails werden jetzt versendet."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SalutationAddAuto, "Möchten Sie, dass zu Beginn der E-Mail eine personalisierte Anrede eingefügt wird?"))


        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NoEmailAddressesFoundOut, "Es konnten keine E-Mail Addressen ermittelt werden"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NoActiveOutlookWindow, "Keine aktive Outlook Oberfläche"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NoEmailSelected, "Keine E-Mail ausgewählt"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NoEmailAddressesForFurtherHandling, "Es konnten keine E-Mail-Adressen für die Weiterverarbeitung ermittelt werden."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NoSenderAddressFound, "Die Absender-Adresse konnte nicht ermittelt werden."))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_ErrorOnGetEmailAddressFromExchange, "Fehler bei der Ermittlung der E-Mail-Adresse vom Exchange-Server."))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_ErrorOnGetRecipientAddresses, "Die Empänger-Adressen konnten nicht ermittelt werden."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_ErrorOnGetSomeRecipientAddresses, "Einzelne Empänger-Adressen konnten nicht ermittelt werden."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_ErrorOnGetSomeEmailAddresses, "Es konnten nicht alle E-Mail-Adressen ermittelt werden."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_ContinueWithAddresses, "Soll mit den folgenden E-Mail-Adressen fortgesetzt werden?"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo01, "Die erstellte E-Mail wird an die Empfänger versendet, die in der nachfolgend auszuwählenden Excel-Datei enthalten sind."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo02, "Die Excel-Datei muss eine der beiden folgenden Anforderungen erfüllen:"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo03, "1. erstellt über ""10/3 Newsletter-Verwaltung über Excel"""))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo04, "2. Excel-Tabelle, die mindestens die 2 Spalten ""AnredeBrief"" (persönliche Anrede) und ""eMail"" enthält. " +
                                           "Zusätzlich wird noch die Spalte ""Name1"" (Kundenname) ausgewertet. " +
                                           "Die Überschriften müssen in der ersten Zeile stehen."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo05, "Persönliche Anrede:"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo06, "1. Die persönliche Anrede wird am Anfang des E-Mail-Textes eingefügt."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo07, "2. Ist allerdings im E-Mail-Text der Platzhalter $Anrede$ vorhanden, so wird die persönliche Anrede an dieser Stelle eingefügt."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo08, "3. Soll keine persönliche Anrede eingefügt werden, so kann dies in einer späteren Abfrage unterdrückt werden."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfoHeader, "Kunden-Newsletter Versand"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterOpenFileHeader, "Excel-Tabelle mit den Newsletter-Empfängern auswählen."))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInvalidFileFormat, "Ungültiges Dateiformat"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterNoFile, "Die ausgewählte Datei ist nicht vorhanden."))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterNoEmailAddresses, "Die ausgewählte Datei enthält keine E-Mail Empfänger."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterNotUsedAddresses, "Es wurden {0} Einträge mit fehlerhaften E-Mail-Adressen ausgelassen."))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NewsletterProgressHeader, "Newsletterversand"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NewsletterReadRecipientsProgressSubHeader, "Newsletterempfänger einlesen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NewsletterReadRecipientsProgressCountMask, "Empfänger {0} von {1}"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NewsletterReadRecipientsProgressSpeedMask, "{0:f0} Empfänger pro Sekunde"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NewsletterSendProgressSubHeader, "Newsletter versenden"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NewsletterSendProgressCountMask, "E.Mail {0} von {1}"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NewsletterSendProgressSpeedMask, "{0:f0} E-Mails pro Sekunde"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmSettingsHeader, "Einstellungen"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmSettingsArchiveHeader, "Archivierung"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmSettingsArchiveInfo, "Mit der einfachen E-Mail Archivierung aus Outlook können Sie E-Mails direkt aus Outlook archivieren " +
                                                                    "und über DRARODORArchivInfo einsehen. Für Empfangene E-Mails steht der Button ""In DRARODOR Archivieren"" zur Verfügung. " +
                                                                    "Beim Versenden von E-Mails erscheint beim Versenden eine Abfrage, ob die E-Mail archiviert werden soll."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmSettingsArchiveSendCheck, "E-Mail-Archivierung beim Senden aktivieren"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmSettingsArchiveSettings, "Einstellungen Absender E-Mail Adresse"))


        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmSettingsResetHeader, "Einstellungen zurücksetzen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmSettingsResetInfo, "Mit dem Zurücksetzen werden alle Einstellungen gelöscht und die Verbindung zum DRARODOR-Verzeichnis wird getrennt. Outlook wird nach dem Zurücksetzen beendet."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmSettingsResetButton, "Einstellungen zurücksetzen und DRARODOR-Verzeichnis trennen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmSettingsResetAsk, "Sollen die Einstellungen wirklich zurückgesetzt werden?"))


        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmArchiveSettingsHeader, "Archiv-Einstellungen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmArchiveSettingsGroupAddresses, "E-Mail-Adressen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmArchiveSettingsOnwMailAddressesHeader, "Eigene E-Mail-Adressen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmArchiveSettingsNotAutoAddressesHeader, "Keine automatische Erkennung für folgende E-Mail-Adressen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmArchiveSettingsAddressesInfo, "Möglich sind in allen Feldern z. B.: info@firma.example, *@firma.example, *@*.firma.*"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmArchiveSettings_CmdSaveToServer, "Auf Server speichern"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmArchiveSettings_CmdLoadFromServer, "Vom Server laden"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_EmailCategoryArchived, "in DRARODOR archiviert"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_EmailCategoryIgnored, "für DRARODOR ignoriert"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibArchive, "Archivierung"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibArchiveCmdArchive, "In DRARODOR archivieren"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibArchiveCmdArchiveToolTip, "E-Mail mit Auftrag und Kunde oder Lieferant verknüpfen und in DRARODOR archivieren."))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibSettings, "Einstellungen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibSettingsCmdSettings, "Einstellungen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_RibSettingsCmdSettingsToolTip, "Einstellungen zum AddIn"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_EmailSendAskArchive, "E-Mail in DRARODOR archivieren?"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_MsgHeader, "DRARODOR Outlook AddIn"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmAskArchivAsk, "E-Mail in {0} archivieren?"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmAskArchivNever, "E-Mails nie archivieren"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmAskArchivYes, "Ja"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmAskArchivNo, "Nein"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_InitOutlookStartedFirst, "Outlook wird das erste Mal in Verbindung mit PcPräsent gestartet."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_InitSettingNeeded, "Hier sind mehrere Einstellungen erforderlich."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_InitMsgHeader, "PcPräsent in Outlook"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_InitAskEmail, "Bitte geben Sie Ihre E-Mail-Adresse ein."))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_InitOutlookWillBeClosed, "Outlook wird jetzt beendet."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_InitAskForRestart, "Starten Sie es bitte erneut."))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FilterExcelFiles, "Excel-Dateien (*.xls)|*.xls"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_NewsletterDefaultSalutation, "Sehr geehrte Damen und Herren"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo15, "3. Es dürfen keine Überschriften doppelt vorhanden sein."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo16, "4. Die Spalte ""Name1"" (Kundenname) wird für Infos ausgewertet."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo17, "5. Alle vorhandenen Spalten können als Platzhalter verwendet werden."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo18, "6. Falls die Spalte ""Betreff"" Einträge enthält, so werden diese als E-Mail-Betreff übernommen."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo30, "Platzhalter"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo31, "Alle Spaltenüberschriften der Excel-Datei können innerhalb des E-Mail-Textes und des Betreffs als Platzhalter verwendet werden. Dabei ist folgendes zu beachten:"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo32, "1. Format der Platzhalter: $Spaltenname$"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_SendNewsletterInfo33, "2. Ein Platzhalter muss in in eins ohne Korrekturen eingetippt werden. Sind Korrekturen erforderlich, so ist der gesamte Platzhalter zu ersetzen."))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_ArchivSendNotPossible, "Archivierung ist nicht möglich. Legen Sie bitte im Ordner 'Gesendete Elemente' einen Unterordner 'DRARODOR_Send_Archiv' an."))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportDone, "Import der Textbausteine abgeschlossen."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportInfo, "Alle Textbausteine aus PCPräsent werden als Schnellbausteine importiert. Dabei werden gleichnamige bestehende Schnellbausteine überschreiben."))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportAskDo, "Soll der Import jetzt durchgeführt werden?"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportProgressHeader, "Textbausteine importieren"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportProgressSubHeader, "Textbausteine aus PcPräsent importieren"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportProgressCountMask, "Textbaustein {0} von {1}"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportProgressTimeMask, "{0:f0} Textbausteine pro Minute"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportResultStart, "Import der Textbausteine nach Outlook abgeschlossen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportResultOneImported, "1 Textbaustein importiert"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportResultImported, "{0} Textbausteine importiert"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportResultOneNotImported, "1 Textbaustein nicht importiert"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_BoilerPlatesTextsImportResultNotImported, "{0} Textbausteine nicht importiert"))

        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmAskSalutationHeader, "Anrede einfügen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmAskSalutationInfo, "Bitte Anrede auswählen"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmAskSalutationGridHeaderSalutation, "Anrede"))
        _DefaultLanguageResources.Add(New COADefaultLanguageResource(COA_Rs_FrmAskSalutationMessageSelectsalutation, "Bitte wählen Sie eine Anrede aus!"))

    End Sub

    '########################################################
    '#### Logging                ####
    '########################################################

    Public Sub WriteSystemLog(ByVal LogEntry As String, ByVal EventId As Integer)
        ' Writes first to the Windows Application event log under the source WelleRex, then to the
        ' user log file. Creating the source needs administrative rights; the first failure
        ' switches the event log off for this instance through m_SyslogRunning and the error goes
        ' to the file log instead.
        Try
            If m_SyslogRunning Then
                If Not EventLog.SourceExists("WelleRex") Then
                    EventLog.CreateEventSource("WelleRex", "Application")
                End If
                EventLog.WriteEntry("WelleRex", LogEntry, EventLogEntryType.Information, EventId)
            End If

        Catch ex As Exception
            ' WriteLog is used here instead of WriteSystemLog, so a failing event log cannot
            ' recurse.
            WriteLog("DRARODORGlobals.WriteSystemLog, Fehler beim System log schreiben: " + ex.Message, 40)
            m_SyslogRunning = False
        End Try

        Try
            ' Until the constructor has set m_UserLogFilePath, the file part is skipped.
            If Not String.IsNullOrWhiteSpace(m_UserLogFilePath) Then
                If Not m_LogfileSizeChecked Then
                    Call CeckLogFileSize()
                End If
                ' Each line holds the round-trip timestamp (format o), the entry and the event id
                ' in brackets, e.g. <timestamp> DRARODORGlobal.new(21).
                System.IO.File.AppendAllText(m_UserLogFilePath, Now.ToString("o") + " " + LogEntry + "(" + EventId.ToString + ")" + vbCrLf)
            End If
        Catch ex As Exception
            WriteLog("DRARODORGlobals.WriteSystemLog, Fehler beim System log schreiben: " + ex.Message, 41)
        End Try


    End Sub

    ''' <summary>
    ''' File-only logging that swallows every error so logging cannot break the caller; while
    ''' m_UserLogFilePath is empty nothing is written.
    ''' </summary>
    Public Sub WriteLog(ByVal LogEntry As String, ByVal EventId As Integer)
        Try
            If Not String.IsNullOrWhiteSpace(m_UserLogFilePath) Then
                If Not m_LogfileSizeChecked Then
                    Call CeckLogFileSize()
                End If
                System.IO.File.AppendAllText(m_UserLogFilePath, Now.ToString("o") + " " + LogEntry + "(" + EventId.ToString + ")" + vbCrLf)
            End If
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Deletes the log file once it exceeds 2,000,000 bytes, so the next append starts a new file;
    ''' the check runs once per log path.
    ''' </summary>
    Private Sub CeckLogFileSize()
        Try

            If Not String.IsNullOrWhiteSpace(m_UserLogFilePath) Then
                If System.IO.File.Exists(m_UserLogFilePath) Then
                    Dim fileinfo = New System.IO.FileInfo(m_UserLogFilePath)
                    If fileinfo.Length > 2000000 Then
                        System.IO.File.Delete(m_UserLogFilePath)
                    End If
                End If
                ' Set only when a path is known, so a call before the path exists checks again on
                ' a later write.
                m_LogfileSizeChecked = True
            End If

        Catch ex As Exception
            ' Set before WriteLog is called so WriteLog does not call back into this method.
            m_LogfileSizeChecked = True
            WriteLog("DRARODORGlobals.CeckLogFileSize, Fehler bei Konrolle der log Datei: " + ex.Message, 42)
        End Try


    End Sub

    '########################################################
    '#### EMail Addressen festlegen                      ####
    '########################################################
    Private Function CheckForEmailAddressSettings() As Boolean

        ' Looks in DRARODOR.LocalPath, so it depends on that path already being set by Initialize;
        ' a missing file is treated like an empty one.
        Dim FilePathNoAutoDetect As String
        Dim FilePathOwnEmail As String
        Dim ReturnValue As Boolean = False

        FilePathOwnEmail = DRARODOR.LocalPath + "\" + constSettingsFileNameEmailAddrOwn
        If File.Exists(FilePathOwnEmail) Then
            Dim Settings As String = System.IO.File.ReadAllText(FilePathOwnEmail)
            If Not String.IsNullOrWhiteSpace(Settings) Then
                ReturnValue = True
            End If
        End If

        FilePathNoAutoDetect = DRARODOR.LocalPath + "\" + constSettingsFileNameEmailAddrNoAutoDetect
        If File.Exists(FilePathNoAutoDetect) Then
            Dim Settings As String = System.IO.File.ReadAllText(FilePathNoAutoDetect)
            If Not String.IsNullOrWhiteSpace(Settings) Then
                ReturnValue = True
            End If
        End If

        CheckForEmailAddressSettings = ReturnValue

    End Function

    Private Sub WriteEmailAddressSettings(ByVal EmailAddress As String)

        Dim FilePathNoAutoDetect As String
        Dim FilePathOwnEmail As String
        Dim WrittenEmailAddress As String

        WrittenEmailAddress = EmailAddress
        If Not IsPublicEmail(EmailAddress) Then
            Dim pos As Long
            'E-Mail-Domäne durch * ersetzen
            pos = InStr(WrittenEmailAddress, "@")
            ' Position 1 means the text starts with @, so only an address with something before
            ' the @ gets that part replaced by *.
            If pos > 1 Then
                WrittenEmailAddress = "*" + Mid(WrittenEmailAddress, pos)
            End If
            ' Searches the already shortened text: in *@firma.example the first dot is at position
            ' 8, so Left(…, 8) plus * gives *@firma.*. An address without @ is cut after its first
            ' dot instead.
            pos = InStr(WrittenEmailAddress, ".")
            If pos > 1 Then
                WrittenEmailAddress = Left(WrittenEmailAddress, pos) + "*"
            End If

        End If


        FilePathOwnEmail = DRARODOR.LocalPath + "\" + constSettingsFileNameEmailAddrOwn
        System.IO.File.WriteAllText(FilePathOwnEmail, WrittenEmailAddress)

        FilePathNoAutoDetect = DRARODOR.LocalPath + "\" + constSettingsFileNameEmailAddrNoAutoDetect
        System.IO.File.WriteAllText(FilePathNoAutoDetect, WrittenEmailAddress)

    End Sub


    Private Function IsPublicEmail(ByVal EmailAddress As String) As Boolean

        Dim ReturnValue As Boolean = False

        If InStr(EmailAddress, "@t-online.") > 0 Then
            ReturnValue = True
        End If

        If InStr(EmailAddress, "@gmx.") > 0 Then
            ReturnValue = True
        End If

        If InStr(EmailAddress, "@web.") > 0 Then
            ReturnValue = True
        End If

        If InStr(EmailAddress, "@freenet.") > 0 Then
            ReturnValue = True
        End If

        If InStr(EmailAddress, "@onlinehome.") > 0 Then
            ReturnValue = True
        End If

        If InStr(EmailAddress, "@hotmail.") > 0 Then
            ReturnValue = True
        End If

        If InStr(EmailAddress, "@arcor.") > 0 Then
            ReturnValue = True
        End If

        If InStr(EmailAddress, "@googlemail.") > 0 Then
            ReturnValue = True
        End If

        If InStr(EmailAddress, "@gmail.") > 0 Then
            ReturnValue = True
        End If

        If InStr(EmailAddress, "@mail.") > 0 Then
            ReturnValue = True
        End If

        If InStr(EmailAddress, "@online.") > 0 Then
            ReturnValue = True
        End If

        IsPublicEmail = ReturnValue

    End Function

    '########################################################
    '#### Sonstiges                                      ####
    '########################################################
    Public Function WriteEmailDataForOpenOrderFolder(ByVal mi As Outlook.MailItem) As String
        ' The file name carries a millisecond timestamp (EMail_yyyyMMdd_HHmmssfff.xml) in the
        ' folder from DRARODOR.LocalTempPath, so two calls within the same millisecond write the
        ' same file.
        Dim ReturnValue As String = DRARODOR.LocalTempPath + "\EMail_" + Now.ToString("yyyyMMdd_HHmmssfff") + ".xml"

        ' UTF8Encoding created without arguments writes no byte-order mark.
        Dim outputUniEncoding As New System.Text.UTF8Encoding()
        Dim xmlWriter As New XmlTextWriter(ReturnValue, outputUniEncoding)
        xmlWriter.Formatting = Formatting.Indented
        xmlWriter.Indentation = 4

        xmlWriter.WriteStartDocument()
        xmlWriter.WriteStartElement("DRARODOROpenOrderFolder")

        ' Only the mail subject is passed on, as the subject child of the DRARODOROpenOrderFolder
        ' root.
        xmlWriter.WriteElementString("subject", mi.Subject)

        xmlWriter.WriteEndElement()
        xmlWriter.Close()

        'Prüfen ob Datei erstellt wurde, anderfalls "" zurückgeben
        If Not System.IO.File.Exists(ReturnValue) Then
            ReturnValue = ""
        End If


        WriteEmailDataForOpenOrderFolder = ReturnValue
    End Function

End Class
End Namespace
