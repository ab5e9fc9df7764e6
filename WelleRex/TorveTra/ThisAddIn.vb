' Outlook add-in that marks unsent mail as archivable when it is opened, asks at send time whether
' to archive it, and on a positive answer hands the mail to COAMailArchiver and moves its sent
' copy into a DRARODOR_Send_Archiv subfolder. Control runs from Startup, which hooks the
' Inspectors collection, to m_Inspectors_NewInspector, which adds the user property. OnItemSend
' then reads and removes that property, shows FrmAskArchiv, archives, records the sent/archive
' folder pair and starts m_ArchiveTimer. Each timer tick calls ArchiveEmails on every recorded
' pair and re-arms itself until a recheck counter runs out. The folder list, sync control, timer
' and counter are shared between these handlers, so Startup must run before the first send.
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Office.Interop.Outlook

Namespace TorveTra
''' <summary>
''' The permission attribute demands full trust from every caller in the call stack before this
''' class can be used.
''' </summary>
<Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.Outlook.OutlookAddInBase

    ''' <summary>
    ''' Created in InitializeControls, framed by BeginInit/EndInit in the data-binding pass and
    ''' disposed in OnShutdown; it is dereferenced without a null check in all three places.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Microsoft.Office.Tools.CustomTaskPaneCollection

    ''' <summary>
    ''' Assigned in Initialize from the host; because it is declared WithEvents, OnItemSend receives
    ''' its ItemSend event, and Startup reads its Inspectors collection.
    ''' </summary>
    Friend WithEvents Application As Microsoft.Office.Interop.Outlook.Application

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal factory As Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        ' Stored globally here because InitializeControls later builds the task pane collection
        ' through Globals.Factory, not through the parameter.
        Globals.Factory = factory

    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' Application and Globals.ThisAddIn are set before the Initialize* steps below, so those
        ' steps and later handlers can reach the host through either.
        Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Outlook.Application)(GetType(Microsoft.Office.Interop.Outlook.Application), "Application")
        Globals.ThisAddIn = Me

        System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        ' InitializeControls must run before BeginInitialization, because BeginInitialization
        ' calls BeginInit on CustomTaskPanes, which is created here.
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub FinishInitialization()
        ' OnStartup raises the Startup event, which reaches ThisAddIn_Startup and creates the
        ' folder list, sync control and inspector hook.
        Me.OnStartup()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub InitializeDataBindings()
        ' BindToData is empty, so this pass only brackets the base object and the task pane
        ' collection in BeginInit/EndInit; EndInitialization closes them in reverse order.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeCachedData()
        ' With no data host there is no cache to read, so the cached-data step is skipped rather
        ' than failing.
        If Me.DataHost Is Nothing Then
            Return
        End If

        ' Cached members are filled only once the host reports its cache ready; otherwise they
        ' keep their defaults.
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeData()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BindToData()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        ' StartCaching, StopCaching, IsCached and NeedsFill all call DataHost directly, so they
        ' require DataHost to be set, unlike InitializeCachedData, which checks first.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        MyBase.BeginInit()
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit()
        MyBase.EndInit()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeControls()
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeComponents()

    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub OnShutdown()
        ' The task panes are disposed before the base shutdown runs, while the add-in object is
        ' still intact.
        DirectCast(Me.CustomTaskPanes, System.IDisposable).Dispose()
        MyBase.OnShutdown()
    End Sub

    ''' <summary>
    ''' Set and reset to Nothing within the same branch of OnItemSend, so it holds Nothing outside
    ''' that call.
    ''' </summary>
    Private WithEvents m_ItemToArchiv As MailItem
    ''' <summary>
    ''' Replaced on every successful archive in OnItemSend; WithEvents binds m_ArchiveTimer_Elapsed
    ''' to whichever instance is current.
    ''' </summary>
    Private WithEvents m_ArchiveTimer As Timers.Timer
    ''' <summary>
    ''' Assigned in Startup; WithEvents binds m_Inspectors_NewInspector to this collection's
    ''' NewInspector event.
    ''' </summary>
    Private WithEvents m_Inspectors As Inspectors
    ''' <summary>
    ''' Zero means keep polling with no limit; once a tick archives something it counts ticks up to
    ''' 15, at which point polling stops.
    ''' </summary>
    Private m_MailFoundRecheckCount As Long
    ''' <summary>
    ''' VB Collection of COASendArchiveFolders, one entry for each distinct sent folder, keyed by
    ''' name plus FolderPath.
    ''' </summary>
    Private m_SendArchiveFolders As Collection
    ''' <summary>
    ''' Used only as the timer's SynchronizingObject, so Elapsed runs on the thread that created
    ''' this control instead of a thread-pool thread.
    ''' </summary>
    Private m_SyncControl As System.Windows.Forms.Control
    ''' <summary>
    ''' The lifecycle handlers here only write a system log entry with a fixed message and code.
    ''' </summary>
    Private Sub ThisAddIn_BindingContextChanged(sender As Object, e As EventArgs) Handles Me.BindingContextChanged
        DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn BindingContextChanged", 11)
    End Sub

    Private Sub ThisAddIn_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn Disposed", 12)
    End Sub

    Private Sub ThisAddIn_FormRegionFactoryResolve(sender As Object, e As FormRegionFactoryResolveEventArgs) Handles Me.FormRegionFactoryResolve
        DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn FormRegionFactoryResolve", 13)
    End Sub


    Private Sub ThisAddIn_Startup() Handles Me.Startup
        m_SendArchiveFolders = New Collection
        m_SyncControl = New System.Windows.Forms.Control
        ' CreateControl forces the control to exist on the startup thread, so the timer has a
        ' target to marshal Elapsed onto.
        m_SyncControl.CreateControl()
        DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn Startup", 14)
        ' Hooking Inspectors last means the flagging handler only starts once the folder list and
        ' sync control exist.
        m_Inspectors = Application.Inspectors
    End Sub

    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn Shutdown", 15)
    End Sub

    ''' <summary>
    ''' Marks every new unsent mail as archivable. When DRARODOR is initialized, the property name
    ''' carries the instance suffix and ArchivFromOutlook must be on. Otherwise the plain name is
    ''' set regardless of that setting.
    ''' </summary>
    Public Sub m_Inspectors_NewInspector(Inspector As Inspector) Handles m_Inspectors.NewInspector
        Dim eah As New COAEmailAddressHelper
        Try
            DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector Start", 13)

            Dim ItemProp As ItemProperty
            Dim im As MailItem
            If DRARODORGlobalsHelper.DRARODOR.IsInitalized Then
                DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector DRARODOR initialisiert", 1301)
                If DRARODORGlobalsHelper.DRARODOR.ArchivFromOutlook Then
                    DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector Archivierung an", 1302)
                    ' The type test comes before the cast, so opening appointments, contacts or
                    ' other item types adds no property.
                    If TypeOf (Inspector.CurrentItem) Is Microsoft.Office.Interop.Outlook.MailItem Then
                        DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector Mail item", 1303)
                        im = CType(Inspector.CurrentItem, MailItem)
                        If Not IsNothing(im) Then
                            DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector Mail Item vorhanden", 1304)
                            ' Already sent mail opened for reading is not flagged, so only mail
                            ' being composed can trigger the send-time question.
                            If Not im.Sent Then
                                DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector noch nicht gesendet", 1305)
                                ' The value 1 is the exact value OnItemSend tests for; any other
                                ' value or a missing property means no question is asked.
                                ItemProp = im.ItemProperties.Add("DRARODORArchivable" & DRARODORGlobalsHelper.DRARODOR.InstanceNameProperty, OlUserPropertyType.olInteger)
                                ItemProp.Value = 1
                                DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector archivierbar gesetzt", 1306)
                            End If
                        End If
                    End If
                End If
            Else
                DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector DRARODOR initialisiert", 1310)
                If TypeOf (Inspector.CurrentItem) Is Microsoft.Office.Interop.Outlook.MailItem Then
                    DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector Mail item", 1311)
                    im = CType(Inspector.CurrentItem, MailItem)
                    If Not IsNothing(im) Then
                        DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector Mail Item vorhanden", 1312)
                        If Not im.Sent Then
                            DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector noch nicht gesendet", 1313)
                            ItemProp = im.ItemProperties.Add("DRARODORArchivable", OlUserPropertyType.olInteger)
                            ItemProp.Value = 1
                            DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector archivierbar gesetzt", 1314)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' A failure is only logged, so the inspector still opens, but the mail carries no flag
            ' and later sends without the archive question.
            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.m_Inspectors_NewInspector Fehler bei Setzen der E-Mail Eigenschaft: " & ex.Message, 13)
        End Try
        DRARODORGlobalsHelper.DRARODOR.WriteSystemLog("ThisAddIn m_Explorers_NewInspector End", 13)
    End Sub

    Private Sub OnItemSend(Item As Object, ByRef Cancel As Boolean) Handles Application.ItemSend
        Dim Archivable As Integer
        Dim FolderFound As Boolean
        Dim EmailId As String
        Dim im As MailItem
        Dim eah As New COAEmailAddressHelper
        Dim f As New FrmAskArchiv
        Dim fo As MAPIFolder
        Dim DRARODORArchiveFolder As MAPIFolder
        Dim mf As MAPIFolder
        Dim l As Long
        Dim ItemProp As ItemProperty
        Dim ma As COAMailArchiver
        Dim OldSendFolder As COASendArchiveFolders
        Dim ArchiveResult As Long
        Try
            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Neue E-Mail zum Archivieren", 501)
            ' Cancel starts False, so every path that does not set it explicitly lets the send go
            ' ahead.
            Cancel = False
            ' Anything that is not a MailItem, such as a meeting request, skips all archive logic
            ' and is sent unchanged.
            If TypeOf (Item) Is Microsoft.Office.Interop.Outlook.MailItem Then
                DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Ist E-Mail", 502)
                im = CType(Item, MailItem)
                Archivable = 0
                Try
                    ' The loop reads by index from 0 up to Count - 1 and exits right after
                    ' removing the matching property, so no shifted index is read after the
                    ' removal.
                    For l = 0 To im.ItemProperties.Count - 1
                        ItemProp = im.ItemProperties.Item(l)
                        ' Both names are accepted because NewInspector sets the plain name when
                        ' DRARODOR was not initialized and the suffixed name otherwise. If neither
                        ' is found or reading fails, Archivable stays 0 and the mail is sent
                        ' without asking.
                        If ItemProp.Name = "DRARODORArchivable" & DRARODORGlobalsHelper.DRARODOR.InstanceNameProperty Or ItemProp.Name = "DRARODORArchivable" Then
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Property gefunden", 511)
                            Archivable = CInt(ItemProp.Value)
                            ' The flag is removed before the question; only the cancel paths below
                            ' add it again, so a cancelled mail asks again on the next send while
                            ' an archived or declined one carries no flag.
                            im.ItemProperties.Remove(CInt(l))
                            Exit For
                        End If
                    Next
                    DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Nach Get Property Archivable " & Archivable.ToString, 504)
                Catch ex As Exception
                    DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Fehler bei Archivierbarkeit ermitteln: " & ex.Message, 512)
                End Try
                ' ArchivFromOutlook is checked again at send time, so a mail flagged under the
                ' plain name while DRARODOR was not initialized is still asked about only when
                ' archiving is switched on.
                If DRARODORGlobalsHelper.DRARODOR.ArchivFromOutlook Then
                    DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Archivierung eingeschaltet", 503)
                    If Archivable = 1 Then
                        DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Archivierbar", 505)
                        ' Centers the dialog on the compose window: for example, Left 100 and
                        ' Width 801 give 100 + 400.5 = 500.5, which CLng rounds to even, giving
                        ' 500.
                        f.CenterX = CLng(im.GetInspector.Left + (im.GetInspector.Width / 2))
                        f.CenterY = CLng(im.GetInspector.Top + (im.GetInspector.Height / 2))
                        ' The dialog is modal, so the send is blocked until it closes; ResultValue
                        ' 1 archives, -3 cancels the send, and any other value sends without
                        ' archiving.
                        f.ShowDialog()
                        If (f.ResultValue = 1) Then
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Nach positiver Archivierungsabfrage", 506)
                            ma = New COAMailArchiver
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Nach ma = New COAMailArchiver", 50610)
                            ma.MailItem = CType(Item, MailItem)
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Nach ma.MailItem = Item", 50611)
                            ' The current user's address is looked up once and passed to DoArchive
                            ' as the sender data.
                            Dim Sender As COAMailAddressData = eah.GetUserAddress
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Nach Dim Sender As COAMailAddressData = eah.GetUserAddress", 50612)
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Nach End If", 50615)
                            ' The round-trip ("o") format gives a sortable timestamp with
                            ' fractional seconds. The same value goes to DoArchive and into
                            ' DRARODORMustArchiveId.
                            EmailId = Now.ToString("o")
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Nach EmailId = Now.ToString(""o"")", 506)
                            ' Only results 2 and 3 are handled: 2 redirects the sent copy and
                            ' starts polling, 3 cancels the send, and any other value lets the
                            ' mail go out with no folder change.
                            ArchiveResult = ma.DoArchive(False, COAMailArchiver.COAArchiveOption.aoOnlyData, EmailId, Sender)
                            If ArchiveResult = 2 Then
                                DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Nach Archivierung OK", 507)
                                ' The mail's current save-sent folder is the parent under which
                                ' the archive subfolder is searched for or created.
                                fo = im.SaveSentMessageFolder
                                DRARODORArchiveFolder = Nothing
                                For Each mf In fo.Folders
                                    ' The match ignores case and the loop does not stop at a hit,
                                    ' so if several subfolders match, the last one wins.
                                    If UCase(mf.Name) = UCase("DRARODOR_Send_Archiv") Then
                                        DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Ordner DRARODOR_Send_Archiv gefunden", 506)
                                        DRARODORArchiveFolder = mf
                                    End If
                                Next
                                If DRARODORArchiveFolder Is Nothing Then
                                    ' The subfolder is created on first use, so each distinct sent
                                    ' folder gets its own DRARODOR_Send_Archiv child.
                                    DRARODORArchiveFolder = fo.Folders.Add("DRARODOR_Send_Archiv")
                                    DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Ordner DRARODOR_Send_Archiv angelegt", 506)
                                End If
                                If Not (DRARODORArchiveFolder Is Nothing) Then
                                    ' Outlook then files the sent copy in the archive subfolder
                                    ' instead of the normal sent folder, which is where the
                                    ' timer's ArchiveEmails pass works.
                                    im.SaveSentMessageFolder = DRARODORArchiveFolder
                                    DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Ordner DRARODOR_Send_Archiv in Email setzt", 506)
                                    FolderFound = False
                                    For Each OldSendFolder In m_SendArchiveFolders
                                        ' Duplicates are detected by both name and path, so two
                                        ' accounts that each have a sent folder with the same name
                                        ' still get separate entries because their paths differ.
                                        If OldSendFolder.DefaultFolder.Name = fo.Name And OldSendFolder.DefaultFolder.FolderPath = fo.FolderPath Then
                                            FolderFound = True
                                            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Folder Klasse in liste gefunden", 506)
                                        End If
                                    Next
                                    If FolderFound = False Then
                                        OldSendFolder = New COASendArchiveFolders
                                        OldSendFolder.DefaultFolder = fo
                                        OldSendFolder.ArchiveFolder = DRARODORArchiveFolder
                                        m_SendArchiveFolders.Add(OldSendFolder)
                                        DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Folder Klasse neu angelegt", 506)
                                    End If
                                    ' The same timestamp passed to DoArchive is stored on the mail
                                    ' under DRARODORMustArchiveId, tying the sent copy to that
                                    ' archive call.
                                    ItemProp = im.ItemProperties.Add("DRARODORMustArchiveId", OlUserPropertyType.olText)
                                    ItemProp.Value = EmailId
                                    m_ItemToArchiv = im
                                    DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Merker in E-Mail zum Archivieren gesetzt", 506)
                                    m_MailFoundRecheckCount = 0
                                    ' Each archived send throws away any running timer and its
                                    ' count, so polling always restarts from zero with a fresh
                                    ' 30-second first delay.
                                    If m_ArchiveTimer IsNot Nothing Then m_ArchiveTimer.Dispose()
                                    m_ArchiveTimer = New Timers.Timer
                                    ' Elapsed is marshalled through m_SyncControl, so folder
                                    ' access in the tick runs on the same thread as the other
                                    ' Outlook handlers.
                                    m_ArchiveTimer.SynchronizingObject = m_SyncControl
                                    m_ArchiveTimer.Interval = 30000 ' 30 Sekunden
                                    m_ArchiveTimer.Enabled = True
                                    m_ItemToArchiv = Nothing
                                    DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Timer gestartet", 506)
                                Else
                                    MsgBox(DRARODORGlobalsHelper.DRARODOR.GetResourceString("ui.message.newsletter.archivSendNotPossible"))
                                End If
                            ElseIf ArchiveResult = 3 Then
                                ' Re-adding the flag always uses the suffixed name, even if the
                                ' mail was first flagged under the plain name; OnItemSend accepts
                                ' both, so the next send asks again.
                                ItemProp = im.ItemProperties.Add("DRARODORArchivable" & DRARODORGlobalsHelper.DRARODOR.InstanceNameProperty, OlUserPropertyType.olInteger)
                                ItemProp.Value = 1
                                Cancel = True
                                DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Versenden abgebrochen aus Archivierung", 521)
                            End If
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Nach Archivierung", 507)
                        ElseIf f.ResultValue = -3 Then
                            ' Same re-flagging as the archive-cancel path: the user aborted, so
                            ' the question must come back when the mail is sent again.
                            ItemProp = im.ItemProperties.Add("DRARODORArchivable" & DRARODORGlobalsHelper.DRARODOR.InstanceNameProperty, OlUserPropertyType.olInteger)
                            ItemProp.Value = 1
                            Cancel = True
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Versenden abgebrochen", 520)
                        Else
                            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Keine Archivierung", 530)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' An error raised before any Cancel = True leaves Cancel False, so the mail is still
            ' sent, only without archiving.
            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.OnItemSend Fehler bei Archivierung: " & ex.Message, 510)
        Finally
            ' The form is disposed on every path, including non-mail items and errors where it was
            ' never shown.
            f.Dispose()
        End Try
    End Sub

    Public Sub m_ArchiveTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles m_ArchiveTimer.Elapsed
        ' Disabling first means no second tick can fire while folders are being processed; the
        ' timer is re-enabled only at the end.
        m_ArchiveTimer.Enabled = False
        DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.m_ArchiveTimer_Elapsed start", 10001)
        Dim LaunchReCheck As Boolean = False
        Dim OldSendFolder As COASendArchiveFolders

        For Each OldSendFolder In m_SendArchiveFolders
            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.m_ArchiveTimer_Elapsed Folder: " & OldSendFolder.DefaultFolder.Name, 10002)
            ' Every recorded folder pair is processed on each tick; one True result is enough to
            ' reset the recheck counter.
            If OldSendFolder.ArchiveEmails Then
                DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.m_ArchiveTimer_Elapsed Archiviert", 10003)
                LaunchReCheck = True
            End If
        Next

        If LaunchReCheck Then
            ' Trace: after a send the count is 0, so ticks without a result leave it at 0 and
            ' polling repeats every 10 seconds with no end; a tick that archives sets it to 1,
            ' then to 2.
            m_MailFoundRecheckCount = 1
        End If

        If m_MailFoundRecheckCount > 0 Then
            m_MailFoundRecheckCount = m_MailFoundRecheckCount + 1
        End If

        ' Continuing the trace, ticks without a result raise it 3, 4 and so on; the tick that
        ' makes it 15 does not re-arm, so polling stops about 130 seconds after the last
        ' successful archive.
        If m_MailFoundRecheckCount < 15 Then
            ' Only the first wait after a send is 30 seconds; every later wait is 10 seconds on
            ' the same timer instance.
            m_ArchiveTimer.Interval = 10000 ' 10 Sekunden
            m_ArchiveTimer.Enabled = True
            DRARODORGlobalsHelper.DRARODOR.WriteLog("ThisAddIn.m_ArchiveTimer_Elapsed wieder gestartet", 10004)
        End If
    End Sub


End Class
End Namespace
