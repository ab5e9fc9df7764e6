Namespace WelleRex
Partial Public NotInheritable Class ThisAddIn
    ''' <summary>
    ''' Zeitpunkt, zu dem die Add-in-Klasse geladen wurde; AddInData schreibt ihn ins Log.
    ''' </summary>
    Public Shared ReadOnly ThisAddInStartTime As String = String.Format("ThisAddIn start time: {0}", Now.ToString("o"))
End Class
End Namespace
