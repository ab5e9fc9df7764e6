Namespace TorveTra
''' <summary>
''' Gemeinsamer Zugriff auf das Add-in, seine Factory und die Ribbons (RibbonEdit, RibbonExplorer,
''' RibbonView). Kann nicht instanziiert werden.
''' </summary>
<System.Diagnostics.DebuggerNonUserCode()>
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")>
Friend NotInheritable Class Globals

    ''' <summary>
    ''' Set by ThisAddIn.Initialize, so it stays Nothing until the host has initialized the add-in.
    ''' </summary>
    Friend Shared ThisAddIn As ThisAddIn

    ''' <summary>
    ''' Written only through Factory, which the ThisAddIn constructor calls; InitializeControls and
    ''' Ribbons both read it afterward.
    ''' </summary>
    Private Shared _factory As Microsoft.Office.Tools.Outlook.Factory

    Private Shared _ThisRibbonCollection As ThisRibbonCollection

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The setter keeps the first non-Nothing value; assigning Nothing while unset leaves the
    ''' factory unset and does not throw.
    ''' </summary>
    Friend Shared Property Factory() As Microsoft.Office.Tools.Outlook.Factory
        Get
            Return _factory
        End Get
        Set(ByVal value As Microsoft.Office.Tools.Outlook.Factory)
            ' Die Factory wird nur einmal gesetzt, jede weitere Zuweisung wirft.
            If _factory Is Nothing Then
                _factory = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared ReadOnly Property Ribbons() As ThisRibbonCollection
        Get
            ' Built on first read and reused afterward; Factory must be set first, because a
            ' Nothing _factory makes GetRibbonFactory fail here.
            If _ThisRibbonCollection Is Nothing Then
                _ThisRibbonCollection = New ThisRibbonCollection(_factory.GetRibbonFactory())
            End If
            Return _ThisRibbonCollection
        End Get
    End Property

End Class

<System.Diagnostics.DebuggerNonUserCode()>
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")>
Friend NotInheritable Class ThisRibbonCollection
    Inherits Microsoft.Office.Tools.Ribbon.RibbonCollectionBase
    Friend Sub New(ByVal factory As Microsoft.Office.Tools.Ribbon.RibbonFactory)
        MyBase.New(factory)
    End Sub

    ''' <summary>
    ''' Narrows the collection to the ribbons of one inspector window, so a typed ribbon property
    ''' read from the result belongs to that window.
    ''' </summary>
    Friend Overloads Default ReadOnly Property Item(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As ThisRibbonCollection
        Get
            Return Me.GetRibbonContextCollection(Of ThisRibbonCollection)(inspector)
        End Get
    End Property

    Friend Overloads Default ReadOnly Property Item(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As ThisRibbonCollection
        Get
            Return Me.GetRibbonContextCollection(Of ThisRibbonCollection)(explorer)
        End Get
    End Property

    ''' <summary>
    ''' Read on a collection returned by one of the indexers, this gives the ribbon of that class
    ''' for that window.
    ''' </summary>
    Friend ReadOnly Property RibbonEdit() As RibbonEdit
        Get
            Return Me.GetRibbon(Of RibbonEdit)()
        End Get
    End Property

    Friend ReadOnly Property RibbonExplorer() As RibbonExplorer
        Get
            Return Me.GetRibbon(Of RibbonExplorer)()
        End Get
    End Property

    Friend ReadOnly Property RibbonView() As RibbonView
        Get
            Return Me.GetRibbon(Of RibbonView)()
        End Get
    End Property
End Class
End Namespace
