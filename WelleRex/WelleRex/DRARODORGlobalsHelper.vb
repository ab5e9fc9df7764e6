Namespace WelleRex
''' <summary>
''' Hält die eine DRARODORGlobals-Instanz des Add-ins. Sie entsteht beim ersten Zugriff, also schon
''' im Konstruktor von COAUserElements, bevor ThisAddIn_Startup läuft.
''' </summary>
Public Module DRARODORGlobalsHelper
    Public DRARODORGlob As New DRARODORGlobals

    Function GetResourceString(ByVal ResourceId As String) As String
        Return DRARODORGlob.GetResourceString(ResourceId)
    End Function
End Module
End Namespace
