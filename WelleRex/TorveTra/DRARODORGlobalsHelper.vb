Namespace TorveTra
''' <summary>
''' Hält die eine DRARODORGlobals-Instanz des Add-ins. Sie entsteht beim ersten Zugriff (im
''' Konstruktor der Ribbons); Initialize rufen später die Timer der Ribbons.
''' </summary>
Public Module DRARODORGlobalsHelper
    Public DRARODOR As New DRARODORGlobals
End Module
End Namespace
