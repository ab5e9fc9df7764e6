''' <summary>
''' Gemeinsamer Zugriff auf das Add-in, seine Factory und die Menübänder. Nicht instanziierbar.
''' </summary>
<System.Diagnostics.DebuggerNonUserCode()>
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0")>
Friend NotInheritable Class Globals

    ''' <summary>
    ''' Assigned in ThisAddIn.Initialize; it stays Nothing until the host has initialized the
    ''' add-in.
    ''' </summary>
    Friend Shared ThisAddIn As ThisAddIn

    ''' <summary>
    ''' Set once through Factory from the ThisAddIn constructor; Ribbons depends on it.
    ''' </summary>
    Private Shared _factory As Microsoft.Office.Tools.Word.ApplicationFactory

    Private Shared _ThisRibbonCollection As ThisRibbonCollection

    Private Sub New()
    End Sub

    Friend Shared Property Factory() As Microsoft.Office.Tools.Word.ApplicationFactory
        Get
            Return _factory
        End Get
        Set(ByVal value As Microsoft.Office.Tools.Word.ApplicationFactory)
            ' Die Factory wird nur einmal gesetzt; ein zweites Setzen wirft NotSupportedException.
            If _factory Is Nothing Then
                _factory = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared ReadOnly Property Ribbons() As ThisRibbonCollection
        Get
            ' The collection is built lazily on first access from the factory's ribbon factory, so
            ' Factory must already be set; while _factory is still Nothing this line throws a
            ' NullReferenceException. Later calls return the same collection.
            If _ThisRibbonCollection Is Nothing Then
                _ThisRibbonCollection = New ThisRibbonCollection(_factory.GetRibbonFactory())
            End If
            Return _ThisRibbonCollection
        End Get
    End Property

End Class

<System.Diagnostics.DebuggerNonUserCode()>
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "15.0.0.0")>
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase

    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub

    Friend ReadOnly Property RibbonMain() As RibbonMain
        Get
            ' Finds the RibbonMain instance among the ribbons that the add-in returns from
            ' CreateRibbonObjects.
            Return Me.GetRibbon(Of RibbonMain)()
        End Get
    End Property
End Class
