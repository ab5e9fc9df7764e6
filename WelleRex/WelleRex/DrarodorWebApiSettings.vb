' Holds web API availability, address and login values; a new instance is unavailable with empty
' strings.
Namespace WelleRex
Public Class DrarodorWebApiSettings
    Public Property DrarodorWebApiAvailable As Boolean = False
    Public Property Url As String = ""
    Public Property User As String = ""
    Public Property Password As String = ""
    Public Property UserCode As String = ""
End Class
End Namespace
