''' <summary>
''' Einstieg des Word-Add-ins in der von VSTO erzeugten kürzesten Form. Eigene Startlogik gibt es
''' nicht: alles Weitere läuft über das Menüband RibbonMain (Load und dessen Timer).
''' </summary>
<Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 System.Security.Permissions.PermissionSetAttribute(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.AddInBase

    ''' <summary>
    ''' Assigned in Initialize from the host; WithEvents lets members of this class handle Word
    ''' application events with Handles.
    ''' </summary>
    Friend WithEvents Application As Microsoft.Office.Interop.Word.Application

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal factory As Microsoft.Office.Tools.Word.ApplicationFactory, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        ' Factory accepts only one value, so constructing a second ThisAddIn in the same process
        ' would throw NotSupportedException here.
        Globals.Factory = factory
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' The Word application object is requested from the host under the name "Application".
        Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Word.Application)(GetType(Microsoft.Office.Interop.Word.Application), "Application")
        ' Published so that other code reaches the add-in through Globals.ThisAddIn; before this
        ' line it is Nothing.
        Globals.ThisAddIn = Me

        ' Gives the Windows Forms dialogs that the add-in shows the current visual style.
        System.Windows.Forms.Application.EnableVisualStyles()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub InitializeDataBindings()
        ' There are no data bindings, so the begin/end pair encloses nothing.
        Me.BeginInit()
        Me.EndInit()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub FinishInitialization()
        ' Raises the Startup event; by this point Initialize has already set Application and
        ' Globals.ThisAddIn.
        Me.OnStartup()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub OnShutdown()
        MyBase.OnShutdown()
    End Sub

    ' Das Menüband wird über die Factory angelegt (RibbonMain.New holt sich deren RibbonFactory).
    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Function CreateRibbonObjects() As Microsoft.Office.Tools.Ribbon.IRibbonExtension()
        ' Returns exactly one ribbon, which ThisRibbonCollection.RibbonMain later looks up.
        Return New Microsoft.Office.Tools.Ribbon.IRibbonExtension() {New RibbonMain()}
    End Function

End Class
