''' <summary>
''' Gemeinsame Objekte des Add-ins. Die Reihenfolge zählt: der Protokollpfad und die Protokollliste
''' müssen stehen, bevor DRARODOR angelegt wird, denn schon dessen Konstruktor protokolliert.
''' </summary>
Public Module DRARODORGlobalsHelper
    ' Ein Protokoll je Tag im Temp-Ordner; DeleteOldLogfiles räumt dort WordAddInStartup*.log auf.
    Public ProtocolFilePath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "WordAddInStartup" & Now.ToString("yyyyMMdd") & ".log")
    Public StartProtocol As New List(Of ProtocolData)
    Public DRARODOR As New DRARODORGlobals
End Module
