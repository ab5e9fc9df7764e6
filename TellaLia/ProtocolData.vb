''' <summary>
''' Each instance appends its line to the protocol file as soon as it is constructed, and a write
''' failure throws out of the constructor.
''' </summary>
Public Class ProtocolData

#Region "data management"

    Private m_timeStamp As Date
    Private m_info As String

    ' Konstruktor
    Public Sub New(ByVal infoSet As String)
        ' Set the data:
        m_timeStamp = Now()
        m_info = infoSet

        ' Write the protocol data into the file:
        System.IO.File.AppendAllText(DRARODORGlobalsHelper.ProtocolFilePath, Me.GetOutputForLogging)
    End Sub

    ' Konstruktor
    Public Sub New(ByVal timeStamp As Date, ByVal infoSet As String)
        ' Set the data:
        m_timeStamp = timeStamp
        m_info = infoSet

        ' Write the protocol data into the file:
        System.IO.File.AppendAllText(DRARODORGlobalsHelper.ProtocolFilePath, Me.GetOutputForLogging)
    End Sub

    ' Version for the report in chronological order.
    Public Function GetOutputForLogging() As String
        ' ":" becomes the culture's time separator, and ffff gives four fraction digits, e.g.
        ' 09:05:03,2500.
        Return String.Format("{0} {1}   {2}", m_timeStamp.ToString("yyyy_MM_dd"), m_timeStamp.ToString("HH:mm:ss,ffff"), m_info) & vbNewLine
    End Function

#End Region

End Class
