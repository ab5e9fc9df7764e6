' Holds the add-in's settings and paths for one running instance. The constructor fills them in a
' fixed order: it reads the culture's two-letter language and the application folder. It then
' takes Instance and ShowName overrides from a config.ini in that folder. Next it builds and
' creates the per-instance application-data and log folders, and gives the log path to the
' DRARODORGlobals object it was passed before logging through it. Option defaults are set after
' that, and Initialize must run once the host application is reachable to fill in the main version
' number.
Imports System.IO
Imports System.Reflection
Imports System.Text

Namespace WelleRex
Public Class AddInData

    ''' <summary>
    ''' Public constant; none of the code here reads it.
    ''' </summary>
    Public Const COA_ConfigVersion As String = "2.3"

    ''' <summary>
    ''' Added-In Applikations-Info
    ''' </summary>
    Private _SystemLanguageShort As String  'Systemsprache, die in Windows eingestellt ist

    Private _AppPath As String
    ''' <summary>
    ''' Per-instance data folder; the settings file and the log folder are derived from it in the
    ''' constructor.
    ''' </summary>
    Private _AppDataPath As String
    Private _ConfigFilePath As String
    ''' <summary>
    ''' Set to 0 in the constructor; this class never changes it otherwise, so other values come
    ''' only through the property setter.
    ''' </summary>
    Private _ConfigState As Long

    Private _ActivateDRARODORTabInMainView As Boolean 'Add In Tab in main bar ribbon show
    Private _ActivateDRARODORTabInNewEmailView As Boolean 'add in tab in new email ribbon show
    Private _ActivateDRARODORTabInSingleEmailView As Boolean

    Private _ArchivFromOutlook As Boolean
    Private _ArchiveByApi As Boolean
    Private _ArchivSettingsDone As Boolean
    Private _NewInstallationInfoShown As Boolean
    Private _InstanceName As String
    Private _ShowName As String
    ''' <summary>
    ''' Stays 0 until Initialize parses the host version.
    ''' </summary>
    Private _OutlookVersionMain As Long
    Private _AutoSalutationNeverInsert As Boolean
    Private _AutoSalutationInsertType As Long
    Private _CrmShowOnOpenEmail As Boolean = False 'show email contact also open folders not moved options


    ''' <summary>
    ''' Taken from the last write time of the add-in's assembly file in the application folder.
    ''' </summary>
    Private _AddInDate As System.DateTime
    ''' <summary>
    ''' The field initializer runs before the constructor body, which may append the instance suffix
    ''' to this default.
    ''' </summary>
    Private _FolderNameSendArchiv As String = "DRARODOR_Send_Archiv"

    Public Property SystemLanguageShort() As String
        Get
            Return _SystemLanguageShort
        End Get
        Set(ByVal Value As String)
            _SystemLanguageShort = Value
        End Set
    End Property

    Public Property AppPath() As String
        Get
            Return _AppPath
        End Get
        Set(ByVal Value As String)
            _AppPath = Value
        End Set
    End Property

    Public Property AppDataPath() As String
        Get
            Return _AppDataPath
        End Get
        Set(ByVal Value As String)
            _AppDataPath = Value
        End Set
    End Property

    Public Property ConfigFilePath() As String
        Get
            Return _ConfigFilePath
        End Get
        Set(ByVal Value As String)
            _ConfigFilePath = Value
        End Set
    End Property

    Public Property ConfigState() As Long
        Get
            Return _ConfigState
        End Get
        Set(ByVal Value As Long)
            _ConfigState = Value
        End Set
    End Property

    Public Property ActivateDRARODORTabInMainView() As Boolean
        Get
            Return _ActivateDRARODORTabInMainView
        End Get
        Set(ByVal Value As Boolean)
            _ActivateDRARODORTabInMainView = Value
        End Set
    End Property

    Public Property ActivateDRARODORTabInNewEmailView() As Boolean
        Get
            Return _ActivateDRARODORTabInNewEmailView
        End Get
        Set(ByVal Value As Boolean)
            _ActivateDRARODORTabInNewEmailView = Value
        End Set
    End Property

    Public Property ActivateDRARODORTabInSingleEmailView() As Boolean
        Get
            Return _ActivateDRARODORTabInSingleEmailView
        End Get
        Set(ByVal Value As Boolean)
            _ActivateDRARODORTabInSingleEmailView = Value
        End Set
    End Property

    Public Property ArchivFromOutlook() As Boolean
        Get
            Return _ArchivFromOutlook
        End Get
        Set(ByVal Value As Boolean)
            _ArchivFromOutlook = Value
        End Set
    End Property

    Public Property ArchiveByApi() As Boolean
        Get
            Return _ArchiveByApi
        End Get
        Set(ByVal Value As Boolean)
            _ArchiveByApi = Value
        End Set
    End Property

    Public Property ArchivSettingsDone() As Boolean
        Get
            Return _ArchivSettingsDone
        End Get
        Set(ByVal Value As Boolean)
            _ArchivSettingsDone = Value
        End Set
    End Property

    Public Property NewInstallationInfoShown() As Boolean
        Get
            Return _NewInstallationInfoShown
        End Get
        Set(ByVal Value As Boolean)
            _NewInstallationInfoShown = Value
        End Set
    End Property

    Public Property InstanceName() As String
        Get
            Return _InstanceName
        End Get
        Set(ByVal Value As String)
            _InstanceName = Value
        End Set
    End Property

    Public Property ShowName() As String
        Get
            Return _ShowName
        End Get
        Set(ByVal Value As String)
            _ShowName = Value
        End Set
    End Property

    Public Property OutlookVersionMain() As Long
        Get
            Return _OutlookVersionMain
        End Get
        Set(ByVal Value As Long)
            _OutlookVersionMain = Value
        End Set
    End Property

    Public Property AutoSalutationNeverInsert() As Boolean
        Get
            Return _AutoSalutationNeverInsert
        End Get
        Set(ByVal Value As Boolean)
            _AutoSalutationNeverInsert = Value
        End Set
    End Property

    Public Property AutoSalutationInsertType() As Long
        Get
            Return _AutoSalutationInsertType
        End Get
        Set(ByVal Value As Long)
            _AutoSalutationInsertType = Value
        End Set
    End Property

    Public Property CrmShowOnOpenEmail() As Boolean
        Get
            Return _CrmShowOnOpenEmail
        End Get
        Set(ByVal Value As Boolean)
            _CrmShowOnOpenEmail = Value
        End Set
    End Property


    Public Property AddInDate() As System.DateTime
        Get
            Return _AddInDate
        End Get
        Set(ByVal Value As System.DateTime)
            _AddInDate = Value
        End Set
    End Property

    Public Property FolderNameSendArchiv() As String
        Get
            Return _FolderNameSendArchiv
        End Get
        Set(ByVal value As String)
            _FolderNameSendArchiv = value
        End Set
    End Property

    Public ReadOnly Property InstanceNameProperty As String
        Get
            ' Removes every '[', ']', '_' and '#', for example "[Test_1]" becomes "Test1"; the
            ' stored InstanceName itself is left untouched.
            Return Replace(Replace(Replace(Replace(_InstanceName, "[", ""), "]", ""), "_", ""), "#", "")
        End Get
    End Property

    ''' <summary>
    ''' Errors while reading the language, the application folder or the data folder are logged
    ''' through drarodorGlobalsSet with codes 41, 42 and 43. Construction then carries on with
    ''' whatever fields were already set.
    ''' </summary>
    Public Sub New(ByVal drarodorGlobalsSet As DRARODORGlobals)

        Dim logText As String
        ' The start time is captured here but written to the log only after the log path has been
        ' set further down.
        logText = String.Format("DRARODORGlobals.New start time: {0}", _
                                Now.ToString("o"))                          'Zeit im Format '2008-09-08T22:47:31-07:00'

        'Default InstanceName:
        _InstanceName = "DRARODOR"
        ' Defaults that the config.ini read below may override.
        _ShowName = "DRARODOR"
        _OutlookVersionMain = 0
        _AutoSalutationNeverInsert = False
        _AutoSalutationInsertType = 0

        'Systemsprache lesen:
        Try
            _SystemLanguageShort = System.Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName
        Catch ex As Exception
            drarodorGlobalsSet.WriteSystemLog("DRARODORGlobals.New, Fehler beim Lesen der Systemsprache: " & ex.Message, 41) 'Fehler beim Einlesen
        End Try

        Try
            'Anwendungsverzeichnis lesen:
            _AppPath = AppDomain.CurrentDomain.BaseDirectory
            ' Strips every trailing backslash: InStr starting at the last character finds one only
            ' if the path ends with it. For example "C:\App\" becomes "C:\App", so later code can
            ' append "\name" without doubling the separator.
            While InStr(Len(_AppPath), _AppPath, "\") > 0
                _AppPath = Left(_AppPath, Len(_AppPath) - 1)
            End While
        Catch ex As Exception
            drarodorGlobalsSet.WriteSystemLog("DRARODORGlobals.New, Fehler beim Lesen des Anwendungsverzeichnisses: " & ex.Message, 42) 'Fehler beim Einlesen
        End Try

        ' If the application folder could not be read, config.ini is skipped and the default names
        ' stay.
        If Not String.IsNullOrWhiteSpace(_AppPath) Then
            If File.Exists(_AppPath & "\config.ini") Then
                Dim configLines() As String
                ' Read with the system's default encoding, so non-ASCII names depend on that code
                ' page.
                configLines = File.ReadAllLines(_AppPath & "\config.ini", Encoding.Default)

                For Each configLine In configLines
                    ' Splits on every '=', so only the text between the first and second '='
                    ' becomes the value; lines without '=' give one part and are skipped.
                    Dim configParts() As String = configLine.Split("="c)

                    ' The key match ignores case and surrounding spaces, and all double quotes are
                    ' removed from the value, for example instance = "Test" sets the name to Test.
                    ' If a key occurs more than once, the last line wins.
                    If configParts.Length > 1 AndAlso UCase(Trim(configParts(0))) = UCase("Instance") Then
                        _InstanceName = Replace(Trim(configParts(1)), """", "")
                    End If


                    If configParts.Length > 1 AndAlso UCase(Trim(configParts(0))) = UCase("ShowName") Then
                        _ShowName = Replace(Trim(configParts(1)), """", "")
                    End If

                Next configLine
            End If
        End If

        Try
            'Anwendungsdaten-Verzeichnis lesen:
            _AppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
            ' Same trailing-backslash trim as for the application folder.
            While InStr(Len(_AppDataPath), _AppDataPath, "\") > 0
                _AppDataPath = Left(_AppDataPath, Len(_AppDataPath) - 1)
            End While
            _AppDataPath = _AppDataPath & "\DRARODOR GmbH\WelleRex"

            ' Each named instance gets its own subfolder, so its settings and log stay apart from
            ' other instances; an empty Instance value from config.ini leaves the base folder.
            If Not String.IsNullOrWhiteSpace(_InstanceName) Then
                _AppDataPath = _AppDataPath & "\" & _InstanceName
            End If

            'Anwendungsdaten-Verzeichnis prüfen und ggf. anlegen:
            If Not Directory.Exists(_AppDataPath) Then
                ' CreateDirectory also creates any missing parent folders.
                Directory.CreateDirectory(_AppDataPath)
            End If

            'Settingsdatei Addin Config:
            _ConfigFilePath = _AppDataPath & "\WelleRex.xml"

            'Logfile Verzeichnis prüfen und ggf. anlegen:
            Dim logFolder As String
            ' The log folder lives inside the instance folder, so it is only created if the data
            ' folder step got this far.
            logFolder = _AppDataPath & "\DRARODORLog"
            If Not Directory.Exists(logFolder) Then
                Directory.CreateDirectory(logFolder)
            End If

            ' Must come before the log writes below, which go to this file; the folder is created
            ' first so the path is valid.
            drarodorGlobalsSet.SetLogFilePath(logFolder & "\WelleRex.log")

            drarodorGlobalsSet.WriteSystemLog(ThisAddIn.ThisAddInStartTime, 22)
            drarodorGlobalsSet.WriteSystemLog(logText, 22)
            drarodorGlobalsSet.WriteSystemLog("DRARODORGlobal.new after get user data path", 22)


        Catch ex As Exception
            ' If this fails part-way, _AppDataPath, _ConfigFilePath and the log path can be left
            ' unset or only partly built.
            drarodorGlobalsSet.WriteSystemLog("DRARODORGlobals.New, Fehler beim Lesen des Datenverzeichnisses: " & ex.Message, 43) 'Fehler beim Einlesen
        End Try

        _ConfigState = 0

        ' Sits outside any Try block; for a missing file .NET returns a fixed default date instead
        ' of throwing.
        _AddInDate = File.GetLastWriteTime(Path.Combine(_AppPath, String.Format("{0}.dll", My.Application.Info.AssemblyName)))

        'Initialisieren mit Defaultwerten (vor dem Lesen der Konfigurationsdatei):
        _ActivateDRARODORTabInMainView = False
        ' Of the three ribbon tabs, only the new-email one is switched on by default.
        _ActivateDRARODORTabInNewEmailView = True
        _ActivateDRARODORTabInSingleEmailView = False

        _ArchivFromOutlook = True
        _ArchiveByApi = False
        _ArchivSettingsDone = False
        _NewInstallationInfoShown = False
        _CrmShowOnOpenEmail = False
        ' The comparison ignores case, so only non-default instances get a suffix, e.g. "Test"
        ' gives "DRARODOR_Send_Archiv_Test". Later changes to InstanceName do not update this
        ' folder name.
        If Not _InstanceName.Equals("DRARODOR", StringComparison.InvariantCultureIgnoreCase) Then
            _FolderNameSendArchiv = _FolderNameSendArchiv & "_" & _InstanceName
        End If
    End Sub

    ''' <summary>
    ''' Reads the host's version string through Globals.ThisAddIn, so it can only run once the
    ''' add-in is loaded. It keeps the text before the first dot, for example "16.0.0.1234" gives
    ''' 16. A version without a dot, or with a non-numeric first part, leaves the previous value in
    ''' place.
    ''' </summary>
    Friend Sub Initialize()
        Dim value As String = Globals.ThisAddIn.Application.Version

        If InStr(value, ".") > 0 Then
            value = Left(value, InStr(value, ".") - 1)
            If IsNumeric(value) Then
                _OutlookVersionMain = CType(value, Long)
            End If
        End If
    End Sub


End Class
End Namespace
