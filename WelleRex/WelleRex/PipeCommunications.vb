Imports System.IO
Imports System.IO.Pipes

Namespace DRARODOR.PipeCommunications
''' <summary>
''' One message on a DRARODOR pipe: a header (the command or the answer state, e.g. "Main.SearchContact"
''' or "OK") and its content.
''' </summary>
Public Class PipeMessage
    Public Property Header As String = ""
    Public Property Content As Byte() = New Byte() {}
End Class

''' <summary>
''' Client end of a named pipe of the DRARODOR host.
''' </summary>
Public Class PipeClient

    Private ReadOnly m_serverName As String
    Private ReadOnly m_pipeName As String

    ''' <summary>
    ''' serverNameSet Nothing or empty means the local machine.
    ''' </summary>
    Public Sub New(serverNameSet As String, pipeNameSet As String)
        m_serverName = If(String.IsNullOrEmpty(serverNameSet), ".", serverNameSet)
        m_pipeName = pipeNameSet
    End Sub

    ''' <summary>
    ''' Connects within timeoutMilliseconds (0: one attempt) and returns the open stream; throws
    ''' TimeoutException when no server listens.
    ''' </summary>
    Public Function Connect(timeoutMilliseconds As Integer) As PipeStream
        Dim client As New NamedPipeClientStream(m_serverName, m_pipeName, PipeDirection.InOut)
        Try
            client.Connect(timeoutMilliseconds)
        Catch
            client.Dispose()
            Throw
        End Try
        Return client
    End Function

End Class

''' <summary>
''' Writes and reads messages: Int32 length of the UTF-8 header, header, Int32 length of the content,
''' content (lengths little endian).
''' </summary>
Public NotInheritable Class MessageHelper

    Private Sub New()
    End Sub

    Public Shared Function TextMessage(header As String, text As String) As PipeMessage
        Return New PipeMessage With {.Header = header, .Content = System.Text.Encoding.UTF8.GetBytes(If(text, ""))}
    End Function

    Public Shared Function GetContentAsString(message As PipeMessage) As String
        If message Is Nothing OrElse message.Content Is Nothing Then Return ""
        Return System.Text.Encoding.UTF8.GetString(message.Content)
    End Function

    Public Shared Sub WriteMessage(stream As Stream, message As PipeMessage)
        WriteBlock(stream, System.Text.Encoding.UTF8.GetBytes(If(message.Header, "")))
        WriteBlock(stream, If(message.Content, New Byte() {}))
        stream.Flush()
    End Sub

    ''' <summary>
    ''' Blocks until a whole message is read; throws IOException when the pipe ends before.
    ''' </summary>
    Public Shared Function GetMessage(stream As Stream) As PipeMessage
        Dim header As Byte() = ReadBlock(stream)
        Dim content As Byte() = ReadBlock(stream)
        Return New PipeMessage With {.Header = System.Text.Encoding.UTF8.GetString(header), .Content = content}
    End Function

    Private Shared Sub WriteBlock(stream As Stream, data As Byte())
        stream.Write(BitConverter.GetBytes(data.Length), 0, 4)
        stream.Write(data, 0, data.Length)
    End Sub

    Private Shared Function ReadBlock(stream As Stream) As Byte()
        Return ReadExact(stream, BitConverter.ToInt32(ReadExact(stream, 4), 0))
    End Function

    Private Shared Function ReadExact(stream As Stream, count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim read As Integer = 0
        While read < count
            Dim n As Integer = stream.Read(buffer, read, count - read)
            If n = 0 Then Throw New IOException("Pipe beendet vor Ende der Nachricht")
            read += n
        End While
        Return buffer
    End Function

End Class
End Namespace
