'One connection to one interface of the PPDS driver, with a thread that reads the lines the driver sends
Public Class PPDCommThread
    Dim client As TcpClient
    Dim reader As Thread
    Dim inputlines As New Queue(Of String)      'lines received and not yet read, each with its CRLF

    Public Sub New(ByVal address As String, ByVal port As Integer)
        client = New TcpClient(address, port)
        reader = New Thread(AddressOf readlines)
        reader.IsBackground = True
        reader.Start()
    End Sub
    Private Sub readlines()
        Dim input As New StreamReader(client.GetStream(), Encoding.ASCII)
        Dim line As String
        Try
            line = input.ReadLine()
            Do Until line Is Nothing
                SyncLock inputlines
                    inputlines.Enqueue(line & vbCrLf)
                End SyncLock
                line = input.ReadLine()
            Loop
        Catch ex As Exception                   'the connection was closed
        End Try
    End Sub
    Public Sub send(ByVal text As String)
        Dim data() As Byte = Encoding.ASCII.GetBytes(text)
        client.GetStream().Write(data, 0, data.Length)
    End Sub
    Public Function getinputflag() As Boolean
        SyncLock inputlines
            Return inputlines.Count > 0
        End SyncLock
    End Function
    Public Function getinputdata() As String
        SyncLock inputlines
            Return inputlines.Dequeue()
        End SyncLock
    End Function
    Public Function commandstatemachine(ByVal command As String, ByVal expectedanswer As String, ByVal tries As Integer, ByVal showanswer As Boolean) As String
        'send the command until the driver gives the expected answer, at most tries times
        Dim answer As String = "NO ANSWER"
        Dim deadline As DateTime
        For i As Integer = 1 To tries
            SyncLock inputlines
                inputlines.Clear()
            End SyncLock
            send(command)
            deadline = DateTime.Now.AddSeconds(1)
            Do Until getinputflag() Or DateTime.Now > deadline
                Thread.Sleep(10)
            Loop
            If getinputflag() Then
                answer = getinputdata().TrimEnd(vbCr, vbLf)
                If showanswer Then Console.WriteLine(answer)
                If answer = expectedanswer Then Return answer
            End If
        Next
        Return "ANSWER WRONG: " & answer
    End Function
    Public Sub close()
        client.Close()
        reader.Join()
    End Sub
End Class
