'Stand-in for the PPDS driver and its cards (not the real driver): serves the CAE interface (commands,
'port 8000) and the IO interface (messages, port 12000) on 127.0.0.1 for cards given on the command line
'(default 3 and 6). Lever input is typed on standard input as a message such as a6b4d3B.
Module Program
    Class Card
        Public Msr0 As Byte
        Public Anmask As Byte
        Public Poll As Boolean
    End Class

    ReadOnly cards As New Dictionary(Of Integer, Card)
    Dim polling As Boolean
    Dim io As StreamWriter                      'the program's IO connection, Nothing until it connects
    ReadOnly message As New Regex("^a([0-9A-F])b([0-7])d([0-9A-F]{2})$", RegexOptions.IgnoreCase)

    Sub Main(ByVal args() As String)
        If args.Length = 0 Then args = {"3", "6"}
        For Each arg As String In args
            cards(Convert.ToInt32(arg, 16)) = New Card
        Next
        Serve(8000, AddressOf Command)
        Serve(12000, AddressOf Output)
        Console.WriteLine("PPDS stand-in ready, cards " & String.Join(",", args))
        Dim line As String = Console.ReadLine()
        Do Until line Is Nothing
            Lever(line.Trim())
            line = Console.ReadLine()
        Loop
    End Sub

    'accept one connection after another on the port; each line received goes to handle, whose answer (if any) is sent back
    Sub Serve(ByVal port As Integer, ByVal handle As Func(Of String, String))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        Dim worker As New Thread(
            Sub()
                Do
                    Using client As TcpClient = listener.AcceptTcpClient()
                        Dim reader As New StreamReader(client.GetStream())
                        Dim writer As New StreamWriter(client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
                        If port = 12000 Then io = writer
                        Try
                            Dim line As String = reader.ReadLine()
                            Do Until line Is Nothing
                                Dim answer As String = handle(line)
                                If answer IsNot Nothing Then writer.WriteLine(answer)
                                line = reader.ReadLine()
                            Loop
                        Catch ex As IOException
                        End Try
                        If port = 12000 Then io = Nothing
                    End Using
                Loop
            End Sub)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Function Hex2(ByVal value As Byte) As String
        Return "0x" & value.ToString("X2")
    End Function

    'CAE interface: one answer to each command
    Function Command(ByVal line As String) As String
        Dim answer As String = "ERR"
        Dim parts() As String = line.Split(":"c, "="c)
        Dim card As Card = Nothing
        Try
            If line = "ENABLEPOLL" Or line = "DISABLEPOLL" Then
                polling = line = "ENABLEPOLL"
                answer = ">"
            ElseIf parts.Length > 1 AndAlso cards.TryGetValue(Convert.ToInt32(parts(1), 16), card) Then
                Dim id As String = "0x" & Convert.ToInt32(parts(1), 16).ToString("X")
                Select Case parts(0) & If(parts.Length = 3, "=", "")
                    Case "GETMSR0"
                        answer = "MSR0:" & id & ":" & Hex2(card.Msr0)
                    Case "SETMSR0="
                        card.Msr0 = Convert.ToByte(parts(2), 16)
                        answer = "MPS:" & id & ":MSR0:" & Hex2(card.Msr0)
                    Case "GETANMASK"
                        answer = "AMV:" & id & ":" & Hex2(card.Anmask)
                    Case "SETANMASK="
                        card.Anmask = Convert.ToByte(parts(2), 16)
                        answer = "AMS:" & id & ":" & Hex2(card.Anmask)
                    Case "POLLON", "POLLOFF"
                        card.Poll = parts(0) = "POLLON"
                        answer = ">"
                End Select
            End If
        Catch ex As FormatException
        End Try
        Console.WriteLine("CAE " & line & " -> " & answer)
        Return answer
    End Function

    'find the card, channel and value of a message such as a3b1d80; the card is Nothing when absent
    Function Parse(ByVal line As String, ByRef card As Card, ByRef channel As Integer, ByRef value As Byte) As Boolean
        Dim m As Match = message.Match(line)
        If Not m.Success OrElse Not cards.TryGetValue(Convert.ToInt32(m.Groups(1).Value, 16), card) Then Return False
        channel = Integer.Parse(m.Groups(2).Value)
        value = Convert.ToByte(m.Groups(3).Value, 16)
        Return True
    End Function

    'IO interface: a message from the program sets an output of a card
    Function Output(ByVal line As String) As String
        Dim card As Card = Nothing, channel As Integer, value As Byte
        If Parse(line, card, channel, value) Then
            Console.WriteLine("IO " & line & ": card " & line.Substring(1, 1) & " channel " & channel & " output " & Hex2(value))
        Else
            Console.WriteLine("IO " & line & ": ignored")
        End If
        Return Nothing
    End Function

    'standard input: a lever message sets an analogue input, and is polled to the program when its card and channel are polled
    Sub Lever(ByVal line As String)
        Dim card As Card = Nothing, channel As Integer, value As Byte
        If Not Parse(line, card, channel, value) Then
            Console.WriteLine("LEVER " & line & ": ignored")
            Return
        End If
        Dim writer As StreamWriter = io
        If polling And card.Poll And (card.Anmask And (1 << channel)) <> 0 And writer IsNot Nothing Then
            writer.WriteLine(line)
            Console.WriteLine("LEVER " & line & ": input " & Hex2(value) & " sent")
        Else
            Console.WriteLine("LEVER " & line & ": input " & Hex2(value) & " stored")
        End If
    End Sub
End Module
