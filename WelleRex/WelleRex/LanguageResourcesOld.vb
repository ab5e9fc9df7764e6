' Holds string constants whose values are dotted text keys of the form ui.area.item, grouped by
' the screen, menu or feature whose wording they name. The class has no methods, fields with state
' or logic: callers read a constant through the class name and hand the key to whatever lookup
' turns it into display text, so the exact key text is the whole contract. VB Const members are
' compile-time values that are copied into each place that reads them when that code is built, so
' a changed key takes effect only in code compiled against the new value. A label key and its
' tooltip key usually differ only by a trailing .toolTip segment.
Imports WelleRex

Namespace WelleRex
''' <summary>
''' Const members are implicitly Shared, so no instance is ever needed;
''' LanguageResourcesOld.COA_Rs_RibInfo yields the literal directly. Adding a text means adding a
''' constant here and an entry under the same key wherever the texts are kept. The two must match
''' character for character, including upper and lower case inside segments, because nothing here
''' normalises or checks a key. The constant's name and its value are independent: renaming a
''' constant leaves the key alone, while editing the value points every reader at a different entry.
''' </summary>
Public Class LanguageResourcesOld


    'Eintragen der Sprach-Resource-Namen
    'COA_Rs: COA (DRARODOR-Outlook-AddIn), Rs = Resource

    Public Const COA_Rs_RibActionPl = "ui.ribbon.action.pl"
    ''' <summary>
    ''' This ribbon key has no .toolTip companion among the constants, unlike most ribbon entries
    ''' that follow, so any tooltip for this control cannot be fetched through this class.
    ''' </summary>
    Public Const COA_Rs_RibGrabberAutomatic As String = "ui.ribbon.grabberAutomatic"
    ''' <summary>
    ''' Label and tooltip keys form pairs in which the tooltip key is the label key with .toolTip
    ''' appended: ui.ribbon.info becomes ui.ribbon.info.toolTip. The archive, order, process,
    ''' positions, letter and phonecall entries that follow keep the same two-key shape, so a new
    ''' ribbon button is normally added as such a pair.
    ''' </summary>
    Public Const COA_Rs_RibInfo As String = "ui.ribbon.info"
    Public Const COA_Rs_RibInfoToolTip As String = "ui.ribbon.info.toolTip"
    ''' <summary>
    ''' ui.ribbon.archiv is a separate key from ui.ribbon.archive declared further down; the two
    ''' constants are not interchangeable, since each resolves its own entry, and they must not be
    ''' merged by editing one value to match the other.
    ''' </summary>
    Public Const COA_Rs_RibArchiv As String = "ui.ribbon.archiv"
    Public Const COA_Rs_RibArchivToolTip As String = "ui.ribbon.archiv.toolTip"
    Public Const COA_Rs_RibOrder As String = "ui.ribbon.order"
    Public Const COA_Rs_RibOrderToolTip As String = "ui.ribbon.order.toolTip"
    Public Const COA_Rs_RibProcess As String = "ui.ribbon.process"
    Public Const COA_Rs_RibProcessToolTip As String = "ui.ribbon.process.toolTip"
    ''' <summary>
    ''' The positions keys are single camel-case segments (orderPositions, processPositions), not
    ''' children of ui.ribbon.order or ui.ribbon.process, so they sit beside those keys rather than
    ''' beneath them.
    ''' </summary>
    Public Const COA_Rs_RibOrderPositions As String = "ui.ribbon.orderPositions"
    Public Const COA_Rs_RibOrderPositionsToolTip As String = "ui.ribbon.orderPositions.toolTip"
    Public Const COA_Rs_RibProcessPositions As String = "ui.ribbon.processPositions"
    Public Const COA_Rs_RibProcessPositionsToolTip As String = "ui.ribbon.processPositions.toolTip"
    Public Const COA_Rs_RibLetter As String = "ui.ribbon.letter"
    Public Const COA_Rs_RibLetterToolTip As String = "ui.ribbon.letter.toolTip"
    Public Const COA_Rs_RibPhonecall As String = "ui.ribbon.phonecall"
    Public Const COA_Rs_RibPhonecallToolTip As String = "ui.ribbon.phonecall.toolTip"
    ''' <summary>
    ''' The inquiry key has no tooltip partner; the supplier-selection and send-inquiry entries
    ''' below carry their own label and tooltip keys instead.
    ''' </summary>
    Public Const COA_Rs_RibInquiry As String = "ui.ribbon.inquiry"
    Public Const COA_Rs_RibSelectSupplier As String = "ui.ribbon.selectSupplier"
    Public Const COA_Rs_RibSelectSupplierToolTip As String = "ui.ribbon.selectSupplier.toolTip"
    Public Const COA_Rs_RibSendInquiry As String = "ui.ribbon.sendInquiry"
    ''' <summary>
    ''' The constant name spells Tooltip with a lower-case t while the key spells toolTip; only the
    ''' string value reaches the lookup, so the key keeps the same shape as every other tooltip key
    ''' here.
    ''' </summary>
    Public Const COA_Rs_RibSendInquiryTooltip As String = "ui.ribbon.sendInquiry.toolTip"
    ''' <summary>
    ''' Like the inquiry key, the newsletter key has no tooltip, while the send-newsletter entry
    ''' below it has the usual label and .toolTip pair.
    ''' </summary>
    Public Const COA_Rs_RibNewsletter As String = "ui.ribbon.newsletter"
    Public Const COA_Rs_RibSendNewsletter As String = "ui.ribbon.sendNewsletter"
    Public Const COA_Rs_RibSendNewsletterTooltip As String = "ui.ribbon.sendNewsletter.toolTip"

    ''' <summary>
    ''' The insert keys nest a level deeper than the rest of the ribbon: salutation hangs under
    ''' ui.ribbon.insert, and its tooltip key ui.ribbon.insert.salutation.toolTip carries four
    ''' segments after ui.
    ''' </summary>
    Public Const COA_Rs_RibInsert As String = "ui.ribbon.insert"
    Public Const COA_Rs_RibInsertSalutation As String = "ui.ribbon.insert.salutation"
    Public Const COA_Rs_RibInsertSalutationTooltip As String = "ui.ribbon.insert.salutation.toolTip"
    ''' <summary>
    ''' These keys are flat camel-case segments rather than children of the group key. With the
    ''' dotted prefix ui.ribbon.boilerPlateTexts. none of them matches; with the bare prefix
    ''' ui.ribbon.boilerPlateTexts only the import pair matches, because boilerPlateTextInsert
    ''' diverges at the letter after Text. A prefix search is therefore no reliable way to collect
    ''' this group.
    ''' </summary>
    Public Const COA_Rs_RibBoilerPlateTexts As String = "ui.ribbon.boilerPlateTexts"
    Public Const COA_Rs_RibBoilerPlateTextInsert As String = "ui.ribbon.boilerPlateTextInsert"
    Public Const COA_Rs_RibBoilerPlateTextInsertToolTip As String = "ui.ribbon.boilerPlateTextInsert.toolTip"
    Public Const COA_Rs_RibBoilerPlateTextsImport As String = "ui.ribbon.boilerPlateTextsImport"
    Public Const COA_Rs_RibBoilerPlateTextsImportToolTip As String = "ui.ribbon.boilerPlateTextsImport.toolTip"

    ''' <summary>
    ''' Help is a single key; about has the usual label and tooltip pair.
    ''' </summary>
    Public Const COA_Rs_RibHelp As String = "ui.ribbon.help"
    Public Const COA_Rs_RibAbout As String = "ui.ribbon.about"
    Public Const COA_Rs_RibAboutToolTip As String = "ui.ribbon.about.toolTip"

    ''' <summary>
    ''' The e-mail group key plus a new-mail label and tooltip follow the same pairing rule as the
    ''' other ribbon buttons.
    ''' </summary>
    Public Const COA_Rs_RibEmail As String = "ui.ribbon.email"
    Public Const COA_Rs_RibNewEmail As String = "ui.ribbon.newEmail"
    Public Const COA_Rs_RibNewEmailToolTip As String = "ui.ribbon.newEmail.toolTip"

    Public Const COA_Rs_RibGroupInfo As String = "ui.ribbon.group.info"
    ''' <summary>
    ''' Declared without an As clause. The version label key is nested under its group key
    ''' ui.ribbon.group.info, whereas the groupOrder and groupFolder entries below sit beside their
    ''' group key, not under it.
    ''' </summary>
    Public Const COA_Rs_RibLblVersion = "ui.ribbon.group.info.label.version"


    ''' <summary>
    ''' Here the group key is the single segment groupOrder and its buttons are siblings such as
    ''' orderEditOrder, orderSchedule and orderPrint, each with a .toolTip partner; none of them
    ''' starts with ui.ribbon.groupOrder.
    ''' </summary>
    Public Const COA_Rs_RibGroupOrder As String = "ui.ribbon.groupOrder"
    Public Const COA_Rs_RibOrderEditOrder As String = "ui.ribbon.orderEditOrder"
    Public Const COA_Rs_RibOrderEditOrderToolTip As String = "ui.ribbon.orderEditOrder.toolTip"
    Public Const COA_Rs_RibOrderSchedule As String = "ui.ribbon.orderSchedule"
    Public Const COA_Rs_RibOrderScheduleToolTip As String = "ui.ribbon.orderSchedule.toolTip"
    Public Const COA_Rs_RibOrderPrint As String = "ui.ribbon.orderPrint"
    Public Const COA_Rs_RibOrderPrintToolTip As String = "ui.ribbon.orderPrint.toolTip"

    ''' <summary>
    ''' Folder buttons follow the same sibling layout as the order group: customer, supplier and
    ''' order folder keys, each with a tooltip key formed by appending .toolTip.
    ''' </summary>
    Public Const COA_Rs_RibGroupFolder As String = "ui.ribbon.groupFolder"
    Public Const COA_Rs_RibFolderCustomer As String = "ui.ribbon.folderCustomer"
    Public Const COA_Rs_RibFolderCustomerToolTip As String = "ui.ribbon.folderCustomer.toolTip"
    Public Const COA_Rs_RibFolderSupplier As String = "ui.ribbon.folderSupplier"
    Public Const COA_Rs_RibFolderSupplierToolTip As String = "ui.ribbon.folderSupplier.toolTip"
    Public Const COA_Rs_RibFolderOrder As String = "ui.ribbon.folderOrder"
    Public Const COA_Rs_RibFolderOrderToolTip As String = "ui.ribbon.folderOrder.toolTip"

    Public Const COA_Rs_RibGroupMailJob As String = "ui.ribbon.groupMailJob"
    ''' <summary>
    ''' The mail-job button constants have no As clause but hold keys shaped like the rest, and
    ''' their tooltip keys again append .toolTip to the label key.
    ''' </summary>
    Public Const COA_Rs_RibButtonMailJobDemo = "ui.ribbon.mailJobDemo"
    Public Const COA_Rs_RibButtonMailJobDemoToolTip = "ui.ribbon.mailJobDemo.toolTip"
    Public Const COA_Rs_RibButtonMailJobTemplate = "ui.ribbon.mailJobTemplate"
    Public Const COA_Rs_RibButtonMailJobTemplateToolTip = "ui.ribbon.mailJobTemplate.toolTip"
    ''' <summary>
    ''' Caption, two question texts and an info text sit under ui.ribbon.mailJob. That segment is
    ''' distinct from mailJobDemo and mailJobTemplate, which are siblings of it rather than
    ''' children, so these message keys do not share a prefix with the button keys.
    ''' </summary>
    Public Const COA_Rs_RibMsgMailJobCaption As String = "ui.ribbon.mailJob.caption"
    Public Const COA_Rs_RibMsgMailJobQuestion1 As String = "ui.ribbon.mailJob.questiontext1"
    Public Const COA_Rs_RibMsgMailJobQuestion2 As String = "ui.ribbon.mailJob.questiontext2"
    Public Const COA_Rs_RibMsgMailJobInfo As String = "ui.ribbon.mailJob.infotext"

    ''' <summary>
    ''' The ui.action keys name generic command captions. The salutation command resolves to the key
    ''' salutationAdd although its constant is named CmdSalutation; only the value counts for the
    ''' lookup.
    ''' </summary>
    Public Const COA_Rs_CmdSalutation As String = "ui.action.salutationAdd"
    Public Const COA_Rs_CmdOk As String = "ui.action.ok"
    Public Const COA_Rs_CmdCancel As String = "ui.action.cancel"
    Public Const COA_Rs_CmdCreate As String = "ui.action.create"
    Public Const COA_Rs_CmdInfo As String = "ui.action.info"

    ''' <summary>
    ''' The key text functionNotAvailible is used exactly as written here and must appear in the
    ''' same spelling wherever the texts are kept for the lookup to succeed.
    ''' </summary>
    Public Const COA_Rs_FunctionNotAvailible As String = "ui.message.functionNotAvailible"

    Public Const COA_Rs_Recipient As String = "ui.email.recipient"

    ''' <summary>
    ''' Recipient-form keys come in plain and newsletter variants: the newsletter variant adds a
    ''' .newsletter segment, and the not-sent list header adds one more, giving
    ''' ui.frmRecipients.listHeader.newsletter.notSent. The field keys for supplier, customer,
    ''' salutation, e-mail, info and subject sit directly under ui.frmRecipients.
    ''' </summary>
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

    ''' <summary>
    ''' Info-form detail keys all sit under ui.frmInfo.detail. The constant spelled
    ''' FrmInfoConffigPath maps to configurationPath; the lookup sees only that value.
    ''' </summary>
    Public Const COA_Rs_FrmInfoHeader As String = "ui.frmInfo.header"
    Public Const COA_Rs_FrmInfoVersion As String = "ui.frmInfo.detail.version"
    Public Const COA_Rs_FrmInfoDate As String = "ui.frmInfo.detail.date"
    Public Const COA_Rs_FrmInfoInstance As String = "ui.frmInfo.detail.instance"
    Public Const COA_Rs_FrmInfoAppPath As String = "ui.frmInfo.detail.appPath"
    Public Const COA_Rs_FrmInfoDrarodorPath As String = "ui.frmInfo.detail.drarodorPath"
    Public Const COA_Rs_FrmInfoConffigPath As String = "ui.frmInfo.detail.configurationPath"

    ''' <summary>
    ''' Most keys in this block use ui.message, but the emails-are-sent key resolves under
    ''' ui.frmRecipients; the key string, not the position of the line, decides where the text is
    ''' looked up.
    ''' </summary>
    Public Const COA_Rs_SelectRecipientFirst As String = "ui.message.selectRecipientsFirst"
    Public Const COA_Rs_EmailsAreSent As String = "ui.frmRecipients.emailsAreSent"
    Public Const COA_Rs_EmailsWillBeSend As String = "ui.message.emailsWillBeSend"
    Public Const COA_Rs_SalutationAddAuto As String = "ui.message.salutationAddAuto"

    ''' <summary>
    ''' These message keys cover missing addresses, missing selection and partial or complete
    ''' failures while reading addresses; each is a separate entry, so a new failure case needs its
    ''' own constant and text rather than reuse of a neighbour.
    ''' </summary>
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

    ''' <summary>
    ''' The suffixes 01 to 08 are literal text inside each key, zero-padded to two digits. Further
    ''' info keys 15 to 18 and 30 to 33 appear later, and no constant exists for 09 to 14 or 19 to
    ''' 29, so code that built these keys by counting would request keys that no constant here
    ''' names.
    ''' </summary>
    Public Const COA_Rs_SendNewsletterInfo01 As String = "ui.message.newsletter.info.01"
    Public Const COA_Rs_SendNewsletterInfo02 As String = "ui.message.newsletter.info.02"
    Public Const COA_Rs_SendNewsletterInfo03 As String = "ui.message.newsletter.info.03"
    Public Const COA_Rs_SendNewsletterInfo04 As String = "ui.message.newsletter.info.04"
    Public Const COA_Rs_SendNewsletterInfo05 As String = "ui.message.newsletter.info.05"
    Public Const COA_Rs_SendNewsletterInfo06 As String = "ui.message.newsletter.info.06"
    Public Const COA_Rs_SendNewsletterInfo07 As String = "ui.message.newsletter.info.07"
    Public Const COA_Rs_SendNewsletterInfo08 As String = "ui.message.newsletter.info.08"
    Public Const COA_Rs_SendNewsletterInfoHeader As String = "ui.message.newsletter.info.header"
    ''' <summary>
    ''' The file-open header nests as fileOpen.header, while the invalid-format and no-file keys
    ''' split into separate segments such as no.file, so these keys do not share one shape under
    ''' ui.message.newsletter.
    ''' </summary>
    Public Const COA_Rs_SendNewsletterOpenFileHeader As String = "ui.message.newsletter.fileOpen.header"
    Public Const COA_Rs_SendNewsletterInvalidFileFormat As String = "ui.message.newsletter.invalid.fileFormat"
    Public Const COA_Rs_SendNewsletterNoFile As String = "ui.message.newsletter.no.file"
    Public Const COA_Rs_SendNewsletterNoEmailAddresses As String = "ui.message.newsletter.noEmailAddresses"
    Public Const COA_Rs_SendNewsletterNotUsedAddresses As String = "ui.message.newsletter.notUsedAddresses"

    ''' <summary>
    ''' One progress header is shared, then the read-recipients and send phases each get three
    ''' parallel keys: subHeader, countMask and speedMask. A new phase would follow the same triple
    ''' under its own segment.
    ''' </summary>
    Public Const COA_Rs_NewsletterProgressHeader As String = "ui.message.newsletter.progress.header"
    Public Const COA_Rs_NewsletterReadRecipientsProgressSubHeader As String = "ui.message.newsletter.readRecipients.progress.subHeader"
    Public Const COA_Rs_NewsletterReadRecipientsProgressCountMask As String = "ui.message.newsletter.readRecipients.progress.countMask"
    Public Const COA_Rs_NewsletterReadRecipientsProgressSpeedMask As String = "ui.message.newsletter.readRecipients.progress.speedMask"
    Public Const COA_Rs_NewsletterSendProgressSubHeader As String = "ui.message.newsletter.send.progress.subHeader"
    Public Const COA_Rs_NewsletterSendProgressCountMask As String = "ui.message.newsletter.send.progress.countMask"
    Public Const COA_Rs_NewsletterSendProgressSpeedMask As String = "ui.message.newsletter.send.progress.speedMask"

    ''' <summary>
    ''' Settings-form keys split into view, archive, reset and crm sections under ui.frmSettings,
    ''' plus a version key; the reset request key is named ResetAsk in code but ends in
    ''' reset.request.
    ''' </summary>
    Public Const COA_Rs_FrmSettingsHeader As String = "ui.frmSettings.header"
    Public Const COA_Rs_FrmSettingsViewHeader As String = "ui.frmSettings.view.header"
    ''' <summary>
    ''' The three view checkbox keys differ only in the MainView, NewEmailView and SingleEmailView
    ''' part near the end; the rest of each key is identical, including its upper-case letters.
    ''' </summary>
    Public Const COA_Rs_FrmSettingsViewActivateDRARODORTabInMainViewCheck As String = "ui.frmSettings.view.activateDRARODORTabInMainViewCheck"
    Public Const COA_Rs_FrmSettingsViewActivateDRARODORTabInNewEmailViewCheck As String = "ui.frmSettings.view.activateDRARODORTabInNewEmailViewCheck"
    Public Const COA_Rs_FrmSettingsViewActivateDRARODORTabInSingleEmailViewCheck As String = "ui.frmSettings.view.activateDRARODORTabInSingleEmailViewCheck"
    Public Const COA_Rs_FrmSettingsArchiveHeader As String = "ui.frmSettings.archive.header"
    Public Const COA_Rs_FrmSettingsArchiveInfo As String = "ui.frmSettings.archive.info"
    ''' <summary>
    ''' The key ends in sendcheck, all lower case, unlike the camel-case endings around it; the
    ''' lookup takes it as written.
    ''' </summary>
    Public Const COA_Rs_FrmSettingsArchiveSendCheck As String = "ui.frmSettings.archive.sendcheck"
    Public Const COA_Rs_FrmSettingsArchiveSettings As String = "ui.frmSettings.archive.settings"
    Public Const COA_Rs_FrmSettingsResetHeader As String = "ui.frmSettings.reset.header"
    Public Const COA_Rs_FrmSettingsResetInfo As String = "ui.frmSettings.reset.info"
    Public Const COA_Rs_FrmSettingsResetButton As String = "ui.frmSettings.reset.button"
    Public Const COA_Rs_FrmSettingsResetAsk As String = "ui.frmSettings.reset.request"
    Public Const COA_Rs_FrmSettings_Version As String = "ui.frmSettings.version"

    ''' <summary>
    ''' This key uses ui.frm.status with a dot after frm, unlike the ui.frmName pattern of every
    ''' other form key here, so it does not fall under any ui.frmSettings or other form prefix.
    ''' </summary>
    Public Const COA_Rs_FrmStatusDrarodorOfficePathHeader As String = "ui.frm.status.drarodorOfficePathHeader"

    Public Const COA_Rs_FrmSettingsCrmHeader As String = "ui.frmSettings.crm.header"
    ''' <summary>
    ''' The CRM settings constants are named OnEmailSelectionChange and OnEmailOpen, but their keys
    ''' begin with openOn; only those key values reach the lookup.
    ''' </summary>
    Public Const COA_Rs_FrmSettingsCrmOnEmailSelectionChange As String = "ui.frmSettings.crm.openOnEmailSelectionChange"
    Public Const COA_Rs_FrmSettingsCrmOnEmailOpen As String = "ui.frmSettings.crm.openOnEmailOpen"

    ''' <summary>
    ''' Archive-settings keys: a header, an addresses group, two list headers, an info text and the
    ''' two server buttons. The own-addresses constant name differs in spelling from its key
    ''' ownAddressesHeader, which is what is actually used.
    ''' </summary>
    Public Const COA_Rs_FrmArchiveSettingsHeader As String = "ui.frmArchiveSettings.header"
    Public Const COA_Rs_FrmArchiveSettingsGroupAddresses As String = "ui.frmArchiveSettings.groupAddresses"
    Public Const COA_Rs_FrmArchiveSettingsOnwMailAddressesHeader As String = "ui.frmArchiveSettings.ownAddressesHeader"
    Public Const COA_Rs_FrmArchiveSettingsNotAutoAddressesHeader As String = "ui.frmArchiveSettings.notAutoAddressesHeader"
    Public Const COA_Rs_FrmArchiveSettingsAddressesInfo As String = "ui.frmArchiveSettings.addressesInfo"
    Public Const COA_Rs_FrmArchiveSettings_CmdSaveToServer As String = "ui.frmArchiveSettings.cmdSaveToServer"
    Public Const COA_Rs_FrmArchiveSettings_CmdLoadFromServer As String = "ui.frmArchiveSettings.cmdLoadFromServer"

    ''' <summary>
    ''' Process-type form keys: header, info text, a group-box header under gbSelect, and three
    ''' radio-button keys prefixed rb for offer, calendar offer and inquiry.
    ''' </summary>
    Public Const COA_Rs_FrmAskProcessTypeHeader As String = "ui.frmAskProcessType.header"
    Public Const COA_Rs_FrmAskProcessTypeInfo As String = "ui.frmAskProcessType.info"
    Public Const COA_Rs_FrmAskProcessTypeHeader_GbSelect As String = "ui.frmAskProcessType.gbSelect.header"
    Public Const COA_Rs_FrmAskProcessType_RbOffer As String = "ui.frmAskProcessType.rbOffer"
    Public Const COA_Rs_FrmAskProcessType_RbCalendarOffer As String = "ui.frmAskProcessType.rbCalendarOffer"
    Public Const COA_Rs_FrmAskProcessType_RbInquiry As String = "ui.frmAskProcessType.rbInquiry"


    ''' <summary>
    ''' Category names for archived and ignored mails live under ui.email.category, beside the
    ''' recipient key in ui.email.
    ''' </summary>
    Public Const COA_Rs_EmailCategoryArchived As String = "ui.email.category.archived"
    Public Const COA_Rs_EmailCategoryIgnored As String = "ui.email.category.ignored"

    ''' <summary>
    ''' E-mail-reminder ribbon keys nest under their group key, e.g.
    ''' ui.ribbon.emailReminder.emailReminder, and the tooltip keys append .toolTip as usual; this
    ''' differs from groupOrder, whose buttons are siblings of the group key.
    ''' </summary>
    Public Const COA_Rs_RibEmailReminder As String = "ui.ribbon.emailReminder"
    Public Const COA_Rs_RibEmailReminderCmdEmailReminder As String = "ui.ribbon.emailReminder.emailReminder"
    Public Const COA_Rs_RibEmailReminderCmdEmailReminderToolTip As String = "ui.ribbon.emailReminder.emailReminder.toolTip"
    Public Const COA_Rs_RibEmailReminderCmdEmailReminderOverview As String = "ui.ribbon.emailReminder.emailReminderOverview"
    Public Const COA_Rs_RibEmailReminderCmdEmailReminderOverviewToolTip As String = "ui.ribbon.emailReminder.emailReminderOverview.toolTip"


    ''' <summary>
    ''' ui.ribbon.archive and its cmdArchive entries are distinct from the earlier ui.ribbon.archiv
    ''' key; both sets of keys are needed as they stand.
    ''' </summary>
    Public Const COA_Rs_RibArchive As String = "ui.ribbon.archive"
    Public Const COA_Rs_RibArchiveCmdArchive As String = "ui.ribbon.archive.cmdArchive"
    Public Const COA_Rs_RibArchiveCmdArchiveToolTip As String = "ui.ribbon.archive.cmdArchive.toolTip"

    ''' <summary>
    ''' Settings ribbon keys nest like the reminder and archive groups: group key, then cmdSettings
    ''' beneath it, then .toolTip.
    ''' </summary>
    Public Const COA_Rs_RibSettings As String = "ui.ribbon.settings"
    Public Const COA_Rs_RibSettingsCmdSettings As String = "ui.ribbon.settings.cmdSettings"
    Public Const COA_Rs_RibSettingsCmdSettingsToolTip As String = "ui.ribbon.settings.cmdSettings.toolTip"

    Public Const COA_Rs_EmailSendAskArchive As String = "ui.message.archive.askOnSend"

    ''' <summary>
    ''' This header key uses the short segment msg under ui, separate from the ui.message branch.
    ''' </summary>
    Public Const COA_Rs_MsgHeader As String = "ui.msg.header"

    ''' <summary>
    ''' Ask-archive dialog keys for the question and the never, yes and no answers; the multi-mail
    ''' question askMultiReplace further down lives under the same ui.frmAskArchiv branch.
    ''' </summary>
    Public Const COA_Rs_FrmAskArchivAsk As String = "ui.frmAskArchiv.askReplace"
    Public Const COA_Rs_FrmAskArchivNever As String = "ui.frmAskArchiv.never"
    Public Const COA_Rs_FrmAskArchivYes As String = "ui.frmAskArchiv.yes"
    Public Const COA_Rs_FrmAskArchivNo As String = "ui.frmAskArchiv.no"

    ''' <summary>
    ''' The init keys share ui.init.msg. The first-start key ends in fistStart exactly as written;
    ''' the restart constant is named InitAskForRestart but its key ends in outlookMustBeRestarted.
    ''' </summary>
    Public Const COA_Rs_InitOutlookStartedFirst As String = "ui.init.msg.fistStart"
    Public Const COA_Rs_InitSettingNeeded As String = "ui.init.msg.settingsNeeded"
    ''' <summary>
    ''' These two init constants have no As clause; their values are ordinary keys under ui.init.msg
    ''' like their neighbours.
    ''' </summary>
    Public Const COA_Rs_InitMsgHeader = "ui.init.msg.header"
    Public Const COA_Rs_InitAskEmail = "ui.init.msg.askEmail"
    Public Const COA_Rs_InitOutlookWillBeClosed As String = "ui.init.msg.outlookWillBeClosed"
    Public Const COA_Rs_InitAskForRestart As String = "ui.init.msg.outlookMustBeRestarted"

    ''' <summary>
    ''' The file-dialog filter key and the default-salutation key sit under ui.newsletter, not
    ''' ui.message.newsletter, so they form a separate branch from the newsletter messages above.
    ''' </summary>
    Public Const COA_Rs_FilterExcelFiles As String = "ui.newsletter.filterExcel"

    Public Const COA_Rs_NewsletterDefaultSalutation As String = "ui.newsletter.salutationDefault"

    ''' <summary>
    ''' These info keys continue the two-digit suffix scheme of the earlier newsletter info block,
    ''' with the gaps noted there.
    ''' </summary>
    Public Const COA_Rs_SendNewsletterInfo15 As String = "ui.message.newsletter.info.15"
    Public Const COA_Rs_SendNewsletterInfo16 As String = "ui.message.newsletter.info.16"
    Public Const COA_Rs_SendNewsletterInfo17 As String = "ui.message.newsletter.info.17"
    Public Const COA_Rs_SendNewsletterInfo18 As String = "ui.message.newsletter.info.18"
    Public Const COA_Rs_SendNewsletterInfo30 As String = "ui.message.newsletter.info.30"
    Public Const COA_Rs_SendNewsletterInfo31 As String = "ui.message.newsletter.info.31"
    Public Const COA_Rs_SendNewsletterInfo32 As String = "ui.message.newsletter.info.32"
    Public Const COA_Rs_SendNewsletterInfo33 As String = "ui.message.newsletter.info.33"

    ''' <summary>
    ''' No As clause here. This key lives under ui.message.newsletter, while the similar-looking
    ''' archivNotPossible key declared later lives under ui.message.emailSend; the two are separate
    ''' entries.
    ''' </summary>
    Public Const COA_Rs_ArchivSendNotPossible = "ui.message.newsletter.archivSendNotPossible"

    ''' <summary>
    ''' These import texts use boilerplates in lower case, unlike the camel-case boilerPlate ribbon
    ''' keys. Messages sit under ui.message.boilerplates.import, progress texts under
    ''' ui.progress.boilerplates.import, so the branch used depends on the kind of text.
    ''' </summary>
    Public Const COA_Rs_BoilerPlatesTextsImportDone As String = "ui.message.boilerplates.import.done"
    Public Const COA_Rs_BoilerPlatesTextsImportInfo As String = "ui.message.boilerplates.import.info"
    Public Const COA_Rs_BoilerPlatesTextsImportAskDo As String = "ui.message.boilerplates.import.askdo"
    Public Const COA_Rs_BoilerPlatesTextsImportProgressHeader As String = "ui.progress.boilerplates.import.header"
    Public Const COA_Rs_BoilerPlatesTextsImportProgressSubHeader As String = "ui.progress.boilerplates.import.subheader"
    Public Const COA_Rs_BoilerPlatesTextsImportProgressCountMask As String = "ui.progress.boilerplates.import.mask.count"
    ''' <summary>
    ''' The constant is named TimeMask but its key ends in mask.speed; the lookup reads only the
    ''' key.
    ''' </summary>
    Public Const COA_Rs_BoilerPlatesTextsImportProgressTimeMask As String = "ui.progress.boilerplates.import.mask.speed"

    ''' <summary>
    ''' The result keys use the segment massage, not message, so they form their own ui.massage
    ''' branch: a search or export filtered on ui.message. does not include them, and the strings
    ''' must stay exactly as written to keep resolving. They have no As clause.
    ''' </summary>
    Public Const COA_Rs_BoilerPlatesTextsImportResultStart = "ui.massage.boilerplates.import.done.start"
    ''' <summary>
    ''' Separate one and multi keys exist for both the imported and not-imported results, so
    ''' singular and plural wording can be stored apart; the start key opens the result text.
    ''' </summary>
    Public Const COA_Rs_BoilerPlatesTextsImportResultOneImported = "ui.massage.boilerplates.import.done.imported.one"
    Public Const COA_Rs_BoilerPlatesTextsImportResultImported = "ui.massage.boilerplates.import.done.imported.multi"
    Public Const COA_Rs_BoilerPlatesTextsImportResultOneNotImported = "ui.massage.boilerplates.import.done.notimported.one"
    Public Const COA_Rs_BoilerPlatesTextsImportResultNotImported = "ui.massage.boilerplates.import.done.notimported.multi"

    ''' <summary>
    ''' The salutation form keys also sit under ui.massage, here in the form.salutations branch,
    ''' with a grid column header and a please-select message.
    ''' </summary>
    Public Const COA_Rs_FrmAskSalutationHeader As String = "ui.massage.form.salutations.header"
    Public Const COA_Rs_FrmAskSalutationInfo As String = "ui.massage.form.salutations.info"
    Public Const COA_Rs_FrmAskSalutationGridHeaderSalutation As String = "ui.massage.form.salutations.grid.header.salutation"
    Public Const COA_Rs_FrmAskSalutationMessageSelectsalutation As String = "ui.massage.form.salutations.message.pleaseSelect"
    ''' <summary>
    ''' The insert-salutation and open-folder messages mirror each other: noMailAddressRecognized,
    ''' noSalutationPossible and setAddressOrWait appear under both, and only the insert branch has
    ''' noDataFound. The open-folder branch uses an underscore in open_folder, which is part of the
    ''' key.
    ''' </summary>
    Public Const COA_Rs_WriteInserSalutationMsgNoMailAddressRecognized As String = "ui.massage.insert.salutations.message.noMailAddressRecognized"
    Public Const COA_Rs_WriteInserSalutationMsgNoSalutationPossible As String = "ui.massage.insert.salutations.message.noSalutationPossible"
    Public Const COA_Rs_WriteInserSalutationMsgSetAddressOrWait As String = "ui.massage.insert.salutations.message.setAddressOrWait"
    Public Const COA_Rs_WriteInserSalutationMsgNoDataFound As String = "ui.massage.insert.salutations.message.noDataFound"
    Public Const COA_Rs_OpenFolderMsgNoMailAddressRecognized As String = "ui.massage.open_folder.message.noMailAddressRecognized"
    Public Const COA_Rs_OpenFolderMsgNoSalutationPossible As String = "ui.massage.open_folder.message.noSalutationPossible"
    Public Const COA_Rs_OpenFolderMsgSetAddressOrWait As String = "ui.massage.open_folder.message.setAddressOrWait"

    ''' <summary>
    ''' Auto-salutation form keys: a header, an info text and four salutation choices, all under
    ''' ui.massage.form.autoSalutations.
    ''' </summary>
    Public Const COA_Rs_FrmAskAutoSalutationHeader As String = "ui.massage.form.autoSalutations.header"
    Public Const COA_Rs_FrmAskAutoSalutationInfo As String = "ui.massage.form.autoSalutations.info"
    Public Const COA_Rs_FrmAskAutoSalutationDefault As String = "ui.massage.form.autoSalutations.salutationDefault"
    Public Const COA_Rs_FrmAskAutoSalutationHelloFirstName As String = "ui.massage.form.autoSalutations.salutationHelloFirstName"
    Public Const COA_Rs_FrmAskAutoSalutationHelloLastName As String = "ui.massage.form.autoSalutations.salutationHelloLastName"
    Public Const COA_Rs_FrmAskAutoSalutationGoodDay As String = "ui.massage.form.autoSalutations.salutationGoodDay"

    ''' <summary>
    ''' Three action captions under ui.action; the always key ends in insertAllways as written, and
    ''' the lookup needs that exact text.
    ''' </summary>
    Public Const COA_Rs_CmdInsertNever As String = "ui.action.insertNever"
    Public Const COA_Rs_CmdInsertAllways As String = "ui.action.insertAllways"
    Public Const COA_Rs_CmdInsert As String = "ui.action.insert"

    ''' <summary>
    ''' Multi-mail archive keys spread over three branches: the ask-archive form, ui.multiEmail for
    ''' the auto-archive and user-task questions, and ui.message.emailSend for the not-possible
    ''' message.
    ''' </summary>
    Public Const COA_Rs_FrmAskArchivMultiAsk As String = "ui.frmAskArchiv.askMultiReplace"
    Public Const COA_Rs_ArchivMultiAskAutoArchiv As String = "ui.multiEmail.askAutoArchiv"
    Public Const COA_Rs_ArchivSendNotPossibleWithPlaceHolder As String = "ui.message.emailSend.archivNotPossible"
    Public Const COA_Rs_ArchivMultiAskAutoUserTask As String = "ui.multiEmail.askCreateUserTask"

    ''' <summary>
    ''' Order-items-source form keys: a text, a header, a source column header, an e-mail text entry
    ''' and a selection message.
    ''' </summary>
    Public Const COA_Rs_FrmAskOrderItemsSourceText As String = "ui.frmAskOrderItemsSource.text"
    Public Const COA_Rs_FrmAskOrderItemsSourceHeader As String = "ui.frmAskOrderItemsSource.header"
    Public Const COA_Rs_FrmAskOrderItemsSourceColSource As String = "ui.frmAskOrderItemsSource.colSource"
    Public Const COA_Rs_FrmAskOrderItemsSourceEmailText As String = "ui.frmAskOrderItemsSource.emailText"
    Public Const COA_Rs_FrmAskOrderItemsSourceMsgSelection As String = "ui.frmAskOrderItemsSource.msgSelection"

    ''' <summary>
    ''' Popup-menu keys follow the ribbon convention: each item key has a partner ending in .toolTip
    ''' under ui.popupMenu.
    ''' </summary>
    Public Const COA_Rs_PuMenu_EmailReminder As String = "ui.popupMenu.emailReminder"
    Public Const COA_Rs_PuMenu_EmailReminderToolTip As String = "ui.popupMenu.emailReminder.toolTip"
    Public Const COA_Rs_PuMenu_EmailReminderOverview As String = "ui.popupMenu.emailReminderOverview"
    Public Const COA_Rs_PuMenu_EmailReminderOverviewToolTip As String = "ui.popupMenu.emailReminderOverview.toolTip"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack As String = "ui.popupMenu.emailReminderSetBack"
    Public Const COA_Rs_PuMenu_EmailReminderSetBackToolTip As String = "ui.popupMenu.emailReminderSetBack.toolTip"
    ''' <summary>
    ''' The minute and day amounts exist only as literal text inside these keys, e.g.
    ''' emailReminderSetBack15Minutes; the constants carry no duration value that code could compute
    ''' with.
    ''' </summary>
    Public Const COA_Rs_PuMenu_EmailReminderSetBack15Min As String = "ui.popupMenu.emailReminderSetBack15Minutes"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack15MinToolTip As String = "ui.popupMenu.emailReminderSetBack15Minutes.toolTip"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack30Min As String = "ui.popupMenu.emailReminderSetBack30Minutes"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack30MinToolTip As String = "ui.popupMenu.emailReminderSetBack30Minutes.toolTip"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack45Min As String = "ui.popupMenu.emailReminderSetBack45Minutes"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack45MinToolTip As String = "ui.popupMenu.emailReminderSetBack45Minutes.toolTip"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack1Day As String = "ui.popupMenu.emailReminderSetBack1Day"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack1DayToolTip As String = "ui.popupMenu.emailReminderSetBack1Day.toolTip"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack7Days As String = "ui.popupMenu.emailReminderSetBack7Days"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack7DaysToolTip As String = "ui.popupMenu.emailReminderSetBack7Days.toolTip"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack14Days As String = "ui.popupMenu.emailReminderSetBack14Days"
    Public Const COA_Rs_PuMenu_EmailReminderSetBack14DaysToolTip As String = "ui.popupMenu.emailReminderSetBack14Days.toolTip"
    Public Const COA_Rs_PuMenu_EmailToProjectManagement As String = "ui.popupMenu.emailToProjectManagement"
    Public Const COA_Rs_PuMenu_EmailToProjectManagementToolTip As String = "ui.popupMenu.emailToProjectManagement.toolTip"
    ''' <summary>
    ''' The by-mask and by-clipboard entries have no tooltip keys, unlike the other popup items
    ''' around them.
    ''' </summary>
    Public Const COA_Rs_PuMenu_EmailToProjectManagementByMask As String = "ui.popupMenu.emailToProjectManagementByMask"
    Public Const COA_Rs_PuMenu_EmailToProjectManagementByClipboard As String = "ui.popupMenu.emailToProjectManagementByClipboard"
    Public Const COA_Rs_PuMenu_CrmByEmailAddress As String = "ui.popupMenu.crmByEmailAddress"
    Public Const COA_Rs_PuMenu_CrmByEmailAddressToolTip As String = "ui.popupMenu.crmByEmailAddress.toolTip"

    ''' <summary>
    ''' Keys under ui.userElements; the constants named Rib... and PuMenu... just below also resolve
    ''' here, not under ui.ribbon or ui.popupMenu, since only the value decides the branch.
    ''' </summary>
    Public Const COA_Rs_COAUserElements_EmailReminder_NoReminderFromReminderEmail As String = "ui.userElements.emailReminder.noReminderFromReminderEmail"
    Public Const COA_Rs_RibEmailReminderCmdEmailReminderCreate As String = "ui.userElements.ribEmailReminderCmdEmailReminderCreate"
    Public Const COA_Rs_RibEmailReminderCmdEmailReminderCreateAdd As String = "ui.userElements.ribEmailReminderCmdEmailReminderCreateAdd"
    Public Const COA_Rs_PuMenu_EmailReminderCmdEmailReminderCreate As String = "ui.userElements.puMenu.emailReminderCmdEmailReminderCreate"
    Public Const COA_Rs_PuMenu_EmailReminderCmdEmailReminderAdd As String = "ui.userElements.puMenu.emailReminderCmdEmailReminderAdd"
    Public Const COA_Rs_COAUserElements_EmailReminder_ErrorDoEmailReminderFromRibbon As String = "ui.userElements.emailReminder.errorDoEmailReminderFromRibbon"
    Public Const COA_Rs_COAUserElements_EmailReminder_ErrorAddToEmailReminderFromRibbon As String = "ui.userElements.emailReminder.errorAddToEmailReminderFromRibbon"
    Public Const COA_Rs_COAUserElements_EmailReminder_ErrorStartEmailReminder As String = "ui.userElements.emailReminder.errorStartEmailReminder"
    Public Const COA_Rs_COAUserElements_EmailReminder_NoEmailReminders As String = "ui.userElements.emailReminder.noEmailReminders"
    Public Const COA_Rs_COAUserElements_EmailReminder_ErrorAddToEmailReminder As String = "ui.userElements.emailReminder.errorAddToEmailReminder"

    ''' <summary>
    ''' Reminder-mail texts for header, question and destination path; askRecommentdation is the key
    ''' exactly as it stands.
    ''' </summary>
    Public Const COA_Rs_EmailReminder_EmailHeader As String = "ui.emailReminder.email.header"
    Public Const COA_Rs_EmailReminder_EmailAskRecommentdation As String = "ui.emailReminder.email.askRecommentdation"
    Public Const COA_Rs_EmailReminder_EmailDestPath As String = "ui.emailReminder.email.destPath"

    ''' <summary>
    ''' Date-info keys: today, yesterday, terminatedFor and a WithPlaceholder variant; the last key
    ''' uses the separate segment reminderDateInfoDate, and the hour key ends in capital Hour, all
    ''' taken literally by the lookup.
    ''' </summary>
    Public Const COA_Rs_EmailReminder_EmailReminderDateInfoToday As String = "ui.emailReminder.email.reminderDateInfo.today"
    Public Const COA_Rs_EmailReminder_EmailReminderDateInfoYesterday As String = "ui.emailReminder.email.reminderDateInfo.yesterday"
    Public Const COA_Rs_EmailReminder_EmailReminderDateInfoTerminatedFor As String = "ui.emailReminder.email.reminderDateInfo.terminatedFor"
    Public Const COA_Rs_EmailReminder_EmailReminderDateInfoTerminatedForWithPlaceholder As String = "ui.emailReminder.email.reminderDateInfo.terminatedForWithPlaceholder"
    Public Const COA_Rs_EmailReminder_EmailReminderDateInfoDateTerminatedForWithPlaceholder As String = "ui.emailReminder.email.reminderDateInfoDate.terminatedForWithPlaceholder"
    Public Const COA_Rs_EmailReminder_EmailReminderDateInfoHour As String = "ui.emailReminder.email.reminderDateInfo.Hour"

    ''' <summary>
    ''' Repeat-info keys start with generic parts (repeat, no, hourTo, dayOn, dayLast, MonthIn with
    ''' capital M); the period-specific keys below nest one more segment.
    ''' </summary>
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoRepeat As String = "ui.emailReminder.email.reminderRepeatInfo.repeat"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoNo As String = "ui.emailReminder.email.reminderRepeatInfo.no"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoHourTo As String = "ui.emailReminder.email.reminderRepeatInfo.hourTo"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoDayOn As String = "ui.emailReminder.email.reminderRepeatInfo.dayOn"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoDayLast As String = "ui.emailReminder.email.reminderRepeatInfo.dayLast"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoMonthIn As String = "ui.emailReminder.email.reminderRepeatInfo.MonthIn"
    ''' <summary>
    ''' Each period gets three parts: the period word, every, and the unit, e.g. daily, every, day;
    ''' the daily branch adds everyWorkday.
    ''' </summary>
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoDailyDaily As String = "ui.emailReminder.email.reminderRepeatInfo.daily.daily"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoDailyEvery As String = "ui.emailReminder.email.reminderRepeatInfo.daily.every"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoDailyDay As String = "ui.emailReminder.email.reminderRepeatInfo.daily.day"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoDailyEveryWorkday As String = "ui.emailReminder.email.reminderRepeatInfo.daily.everyWorkday"
    ''' <summary>
    ''' These weekday constants are named Weekly, yet their keys sit under reminderRepeatInfo.daily
    ''' beside daily.every; the lookup follows the key value, so these texts live in the daily
    ''' branch.
    ''' </summary>
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoWeeklyOnMonday As String = "ui.emailReminder.email.reminderRepeatInfo.daily.onMonday"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoWeeklyOnTuesday As String = "ui.emailReminder.email.reminderRepeatInfo.daily.onTuesday"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoWeeklyOnWednesday As String = "ui.emailReminder.email.reminderRepeatInfo.daily.onWednesday"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoWeeklyOnThursday As String = "ui.emailReminder.email.reminderRepeatInfo.daily.onThursday"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoWeeklyOnFriday As String = "ui.emailReminder.email.reminderRepeatInfo.daily.onFriday"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoWeeklyOnSaturday As String = "ui.emailReminder.email.reminderRepeatInfo.daily.onSaturday"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoWeeklyOnSunday As String = "ui.emailReminder.email.reminderRepeatInfo.daily.onSunday"
    ''' <summary>
    ''' Weekly, monthly and yearly each repeat the three-part pattern of period word, every and unit
    ''' under their own segment.
    ''' </summary>
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoWeeklyWeekly As String = "ui.emailReminder.email.reminderRepeatInfo.weekly.weekly"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoWeeklyEvery As String = "ui.emailReminder.email.reminderRepeatInfo.weekly.every"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoWeeklyWeek As String = "ui.emailReminder.email.reminderRepeatInfo.weekly.week"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoMonthlyMonthly As String = "ui.emailReminder.email.reminderRepeatInfo.monthly.monthly"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoMonthlyEvery As String = "ui.emailReminder.email.reminderRepeatInfo.monthly.every"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoMonthlyMonth As String = "ui.emailReminder.email.reminderRepeatInfo.monthly.month"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoYearlyYearly As String = "ui.emailReminder.email.reminderRepeatInfo.yearly.yearly"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoYearlyEvery As String = "ui.emailReminder.email.reminderRepeatInfo.yearly.every"
    Public Const COA_Rs_EmailReminder_EmailReminderRepeatInfoYearlyYear As String = "ui.emailReminder.email.reminderRepeatInfo.yearly.year"

    ''' <summary>
    ''' The sender-info key ends in capital SentFrom.
    ''' </summary>
    Public Const COA_Rs_EmailReminder_EmailReminderSenderInfo As String = "ui.emailReminder.email.reminderSenderInfo.SentFrom"

    ''' <summary>
    ''' Keys for the project-management connect form: a header, e-mail info fields under infoEmail,
    ''' the project section, progress texts, buttons, message keys and a version key.
    ''' </summary>
    Public Const COA_Rs_FrmConnectToProjectManagement_Header As String = "ui.frmConnectToProjectManagement.header"
    Public Const COA_Rs_FrmConnectToProjectManagement_InfoEmail_Header As String = "ui.frmConnectToProjectManagement.infoEmail.header"
    Public Const COA_Rs_FrmConnectToProjectManagement_InfoEmail_DateHeader As String = "ui.frmConnectToProjectManagement.infoEmail.dateHeader"
    Public Const COA_Rs_FrmConnectToProjectManagement_InfoEmail_SenderHeader As String = "ui.frmConnectToProjectManagement.infoEmail.senderHeader"
    Public Const COA_Rs_FrmConnectToProjectManagement_InfoEmail_RecipientsHeader As String = "ui.frmConnectToProjectManagement.infoEmail.recipientsHeader"
    Public Const COA_Rs_FrmConnectToProjectManagement_InfoEmail_SubjectHeader As String = "ui.frmConnectToProjectManagement.infoEmail.subjectHeader"
    Public Const COA_Rs_FrmConnectToProjectManagement_ProjectManagement_Header As String = "ui.frmConnectToProjectManagement.projectManagement.header"
    Public Const COA_Rs_FrmConnectToProjectManagement_ProjectManagement_RowGroupHeader As String = "ui.frmConnectToProjectManagement.projectManagement.rowGroupHeader"
    Public Const COA_Rs_FrmConnectToProjectManagement_ProjectManagement_RowHeader As String = "ui.frmConnectToProjectManagement.projectManagement.rowHeader"
    ''' <summary>
    ''' Load progress has one header and three info keys for users, row groups and rows; write
    ''' progress has one header and one connect-to-row key.
    ''' </summary>
    Public Const COA_Rs_FrmConnectToProjectManagement_Progress_LoadDataHeader As String = "ui.frmConnectToProjectManagement.progress.loadDataHeader"
    Public Const COA_Rs_FrmConnectToProjectManagement_Progress_LoadDataInfoUsers As String = "ui.frmConnectToProjectManagement.progress.loadDataInfoUsers"
    Public Const COA_Rs_FrmConnectToProjectManagement_Progress_LoadDataInfoRowGroups As String = "ui.frmConnectToProjectManagement.progress.loadDataInfoRowGroups"
    Public Const COA_Rs_FrmConnectToProjectManagement_Progress_LoadDataInfoRows As String = "ui.frmConnectToProjectManagement.progress.loadDataInfoRows"
    Public Const COA_Rs_FrmConnectToProjectManagement_Progress_WriteDataHeader As String = "ui.frmConnectToProjectManagement.progress.writeDataHeader"
    Public Const COA_Rs_FrmConnectToProjectManagement_Progress_WriteDataConnectEmailToRow As String = "ui.frmConnectToProjectManagement.progress.writeDataConnectEmailToRow"


    ''' <summary>
    ''' Button captions for opening project management, connecting to a new or the selected row, and
    ''' copying to the clipboard.
    ''' </summary>
    Public Const COA_Rs_FrmConnectToProjectManagement_ButtonOpenProjectManagement As String = "ui.frmConnectToProjectManagement.buttonOpenProjectManagement"
    Public Const COA_Rs_FrmConnectToProjectManagement_ButtonConnectToNewProjectManagementRow As String = "ui.frmConnectToProjectManagement.buttonConnectToNewProjectManagementRow"
    Public Const COA_Rs_FrmConnectToProjectManagement_ButtonConnectToSelectedProjectManagementRow As String = "ui.frmConnectToProjectManagement.buttonConnectToSelectedProjectManagementRow"
    Public Const COA_Rs_FrmConnectToProjectManagement_ButtonCopyToClipboard As String = "ui.frmConnectToProjectManagement.buttonCopyToClipboard"

    ''' <summary>
    ''' One shared message-box header, then questions for row group and row and a ready message,
    ''' each as its own key.
    ''' </summary>
    Public Const COA_Rs_FrmConnectToProjectManagement_MsgBoxHeader As String = "ui.frmConnectToProjectManagement.msgBoxHeader"

    Public Const COA_Rs_FrmConnectToProjectManagement_ProjectAdd_AskRowGroup As String = "ui.frmConnectToProjectManagement.projectAdd.askRowGroup"
    Public Const COA_Rs_FrmConnectToProjectManagement_ConnectEmail_AskRow As String = "ui.frmConnectToProjectManagement.connectEmail.askRow"
    Public Const COA_Rs_FrmConnectToProjectManagement_ConnectEmail_Ready As String = "ui.frmConnectToProjectManagement.connectEmail.ready"

    Public Const COA_Rs_FrmConnectToProjectManagement_Version As String = "ui.frmConnectToProjectManagement.version"


    ''' <summary>
    ''' Keys for the new-row form follow the connect form's layout: header, newRow fields, buttons,
    ''' progress, result, message box and version.
    ''' </summary>
    Public Const COA_Rs_FrmProjectManagementNewRow_Header As String = "ui.frmProjectManagementNewRow.header"

    Public Const COA_Rs_FrmProjectManagementNewRow_NewRow_Header As String = "ui.frmProjectManagementNewRow.newRow.header"
    Public Const COA_Rs_FrmProjectManagementNewRow_NewRow_Info As String = "ui.frmProjectManagementNewRow.newRow.info"
    Public Const COA_Rs_FrmProjectManagementNewRow_NewRow_RowGroupHeader As String = "ui.frmProjectManagementNewRow.newRow.rowGroupHeader"
    Public Const COA_Rs_FrmProjectManagementNewRow_NewRow_RowHeader As String = "ui.frmProjectManagementNewRow.newRow.rowHeader"
    Public Const COA_Rs_FrmProjectManagementNewRow_NewRow_UserHeader As String = "ui.frmProjectManagementNewRow.newRow.userHeader"
    Public Const COA_Rs_FrmProjectManagementNewRow_NewRow_SharedWithHeader As String = "ui.frmProjectManagementNewRow.newRow.sharedWithHeader"
    Public Const COA_Rs_FrmProjectManagementNewRow_ButtonAdd As String = "ui.frmProjectManagementNewRow.button.add"
    ''' <summary>
    ''' The constant is named ButtonEnd but its key ends in button.cancel; only that value is looked
    ''' up.
    ''' </summary>
    Public Const COA_Rs_FrmProjectManagementNewRow_ButtonEnd As String = "ui.frmProjectManagementNewRow.button.cancel"

    Public Const COA_Rs_FrmProjectManagementNewRow_Progress_LoadDataHeader As String = "ui.frmProjectManagementNewRow.progress.loadDataHeader"
    Public Const COA_Rs_FrmProjectManagementNewRow_Progress_LoadDataInfoUsers As String = "ui.frmProjectManagementNewRow.progress.loadDataInfoUsers"
    Public Const COA_Rs_FrmProjectManagementNewRow_Progress_WriteDataHeader As String = "ui.frmProjectManagementNewRow.progress.writeDataHeader"
    Public Const COA_Rs_FrmProjectManagementNewRow_Progress_WriteDataCreateRow As String = "ui.frmProjectManagementNewRow.progress.writeDataCreateRow"

    Public Const COA_Rs_FrmProjectManagementNewRow_Result_RowCreated As String = "ui.frmProjectManagementNewRow.result.rowCreated"
    ''' <summary>
    ''' The ask-for-row key ends in AskForRow with capital A, and the lookup takes it as written.
    ''' </summary>
    Public Const COA_Rs_FrmProjectManagementNewRow_MsgBox_AskForRow As String = "ui.frmProjectManagementNewRow.msgBox.AskForRow"

    Public Const COA_Rs_FrmProjectManagementNewRow_MsgBox_Header As String = "ui.frmProjectManagementNewRow.msgBox.header"

    Public Const COA_Rs_FrmProjectManagementNewRow_Version As String = "ui.frmProjectManagementNewRow.version"

    ''' <summary>
    ''' Error texts for the project-management data handler: login, reading row groups and rows,
    ''' missing data, creating a row, connecting an e-mail, clearing a user and a short password.
    ''' </summary>
    Public Const COA_Rs_ProjectManagementDataHandler_ErrorLogin As String = "ui.projectManagementDataHandler.errorLogin"
    Public Const COA_Rs_ProjectManagementDataHandler_ErrorReadRowGroups As String = "ui.projectManagementDataHandler.errorReadRowGroups"
    Public Const COA_Rs_ProjectManagementDataHandler_ErrorReadRows As String = "ui.projectManagementDataHandler.errorReadRows"
    Public Const COA_Rs_ProjectManagementDataHandler_ErrorMissingData As String = "ui.projectManagementDataHandler.errorMissingData"
    Public Const COA_Rs_ProjectManagementDataHandler_ErrorCreateRow As String = "ui.projectManagementDataHandler.errorCreateRow"
    Public Const COA_Rs_ProjectManagementDataHandler_ErrorConnectEmailToRow As String = "ui.projectManagementDataHandler.errorConnectEmailToRow"
    Public Const COA_Rs_ProjectManagementDataHandler_ErrorClearUser As String = "ui.projectManagementDataHandler.errorClearUser"
    Public Const COA_Rs_ProjectManagementDataHandler_ErrorShortPassword As String = "ui.projectManagementDataHandler.errorShortPassword"

    ''' <summary>
    ''' The constant spells Projekt, but its key ui.connectToProjectManagement is its own branch,
    ''' separate from ui.frmConnectToProjectManagement.
    ''' </summary>
    Public Const COA_Rs_ConnectToProjektManagement_IsInClipboard As String = "ui.connectToProjectManagement.isInClipboard"

    ''' <summary>
    ''' The missing-tool error for archiving sits under ui.archive, beside no other key here.
    ''' </summary>
    Public Const COA_Rs_Archive_MissingTool As String = "ui.archive.errorMissingTool"

    ''' <summary>
    ''' Two CRM-call errors: one when the CRM cannot be opened, one when e-mail addresses cannot be
    ''' found.
    ''' </summary>
    Public Const COA_Rs_CallCrmByEmailAddress_CrmCannotBeOpened As String = "ui.callCrmByEmailAddress.crmCannotBeOpened"
    Public Const COA_Rs_CallCrmByEmailAddress_EmailAddressesCannotBeFound As String = "ui.callCrmByEmailAddress.emailAddressesCannotBeFound"

    Public Const COA_Rs_FrmFunctionMissing_ButtonEnd As String = "ui.frmFunctionMissing.buttonEnd"
    Public Const COA_Rs_FrmFunctionMissing_PmHeader As String = "ui.frmFunctionMissing.pmHeader"
    Public Const COA_Rs_FrmFunctionMissing_PmWelcome As String = "ui.frmFunctionMissing.pmWelcome"
    Public Const COA_Rs_FrmFunctionMissing_PmInfoHeader As String = "ui.frmFunctionMissing.pmInfoHeader"
    Public Const COA_Rs_FrmFunctionMissing_PmNotInstalled As String = "ui.frmFunctionMissing.pmNotInstalled"
    Public Const COA_Rs_FrmFunctionMissing_PmContactDrarodor As String = "ui.frmFunctionMissing.pmContactDrarodor"
    Public Const COA_Rs_FrmFunctionMissing_CrmHeader As String = "ui.frmFunctionMissing.crmHeader"
    Public Const COA_Rs_FrmFunctionMissing_CrmWelcome As String = "ui.frmFunctionMissing.crmWelcome"
    Public Const COA_Rs_FrmFunctionMissing_CrmInfoHeader As String = "ui.frmFunctionMissing.crmInfoHeader"
    Public Const COA_Rs_FrmFunctionMissing_CrmInfoLine1 As String = "ui.frmFunctionMissing.crmInfoLine1"
    Public Const COA_Rs_FrmFunctionMissing_CrmInfoLine2 As String = "ui.frmFunctionMissing.crmInfoLine2"
    Public Const COA_Rs_FrmFunctionMissing_CrmInfoLine3 As String = "ui.frmFunctionMissing.crmInfoLine3"
    Public Const COA_Rs_FrmFunctionMissing_CrmInfoLine4 As String = "ui.frmFunctionMissing.crmInfoLine4"
    Public Const COA_Rs_FrmFunctionMissing_CrmNotInstalled As String = "ui.frmFunctionMissing.crmNotInstalled"
    Public Const COA_Rs_FrmFunctionMissing_CrmContactDrarodor As String = "ui.frmFunctionMissing.crmContactDrarodor"

End Class
End Namespace
