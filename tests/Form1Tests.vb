'Runs Form1 with its own PPDRIVER against the stand-in PPDS driver from stubs/, on this machine
Public Class Form1Tests
    ''' <summary>
    ''' The directory the test assembly runs from, where the child executables and the built
    ''' program's config file are looked for.
    ''' </summary>
    Shared ReadOnly folder As String = AppDomain.CurrentDomain.BaseDirectory

    Sub New()
        'under Mono the settings are not read from this test's config file, so the driver address is set here
        Dim settings As ApplicationSettingsBase = Type.GetType("dcmotor.My.MySettings, dcmotor").GetProperty("Default").GetValue(Nothing)
        ' The program's default settings object is reached by reflection, so every Form1 these
        ' tests create connects to this machine.
        settings("DriverAddress") = "127.0.0.1"
    End Sub

    'the stand-in PPDS driver as a child process: what it prints, and lever messages typed to it
    Class StandIn
        Implements IDisposable
        ReadOnly driver As Process
        ReadOnly printed As New StringBuilder

        ''' <summary>
        ''' Each argument names a card in hex, and with none the child uses its default cards; the
        ''' constructor fails the test unless the ready line is printed within 20 seconds.
        ''' </summary>
        Sub New(ByVal ParamArray cards() As String)
            Dim info As New ProcessStartInfo("mono", Path.Combine(folder, "ppds.exe") & " " & String.Join(" ", cards))
            info.UseShellExecute = False
            info.RedirectStandardInput = True
            info.RedirectStandardOutput = True
            driver = New Process With {.StartInfo = info}
            ' Lines arrive on another thread, so appending here and reading in Output both lock
            ' printed.
            AddHandler driver.OutputDataReceived, Sub(sender, e)
                                                      SyncLock printed
                                                          printed.AppendLine(e.Data)
                                                      End SyncLock
                                                  End Sub
            driver.Start()
            driver.BeginOutputReadLine()
            Assert.True(WaitFor(Function() Output.Contains("ready")))
        End Sub
        Function Output() As String
            SyncLock printed
                Return printed.ToString()
            End SyncLock
        End Function
        Sub Lever(ByVal message As String)
            driver.StandardInput.WriteLine(message)
        End Sub
        Sub Dispose() Implements IDisposable.Dispose
            ' Killing the child frees its listening ports for the next test's child, which sets
            ' ReuseAddress before binding.
            driver.Kill()
            driver.WaitForExit()
        End Sub
    End Class

    'pumps the window's messages until the condition holds, for at most 20 seconds
    Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim deadline As DateTime = DateTime.Now.AddSeconds(20)
        ' DoEvents lets the form, created on this same thread, run its timers and handlers while
        ' the test waits.
        Do Until condition() Or DateTime.Now > deadline
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        ' The condition is checked once more, so a condition that became true on the last pass
        ' still returns True.
        Return condition()
    End Function
    Shared Function Started() As Form1
        Dim form As New Form1
        form.Show()
        Return form
    End Function
    'waits until the form's log shows the text, and fails with the log when it doesn't
    Shared Sub WaitForLog(ByVal form As Form1, ByVal text As String)
        ' The wait result is ignored on purpose; Assert.Contains then fails and shows the whole
        ' log when the text never came.
        WaitFor(Function() Log(form).Contains(text))
        Assert.Contains(text, Log(form))
    End Sub
    Shared Function Log(ByVal form As Form1) As String
        ' The log TextBox is found by its control name, so renaming it in the designer breaks
        ' these tests.
        Return form.Controls("TextBox1").Text
    End Function

    <Fact>
    Sub Start_ConnectsOnlyWhenTheDriverListens()
        ' The first form connects while the child listens; after the Using block kills it, the
        ' second form finds no listener.
        Using driver As New StandIn()
            Dim form As Form1 = Started()
            WaitForLog(form, "---CONTROLLER PROGRAM CONNECTED TO PPDS DRIVER---")
        End Using
        Dim alone As Form1 = Started()
        WaitForLog(alone, "---CONTROLLER PROGRAM CANNOT CONNECT TO PPDS DRIVER---")
    End Sub

    <Fact>
    Sub Preconditions_CorrectTheCardsAndStartTheWorkingLoop()
        ' With cards 3 and 6, MSR0 of card 3 is set to 0A and ANMASK of card 6 to 10 (bit 4, the
        ' channel of the a6b4d lever messages), polling is enabled, and the motor is sent to
        ' output 0x80.
        Using driver As New StandIn()
            Dim form As Form1 = Started()
            WaitForLog(form, "---WORKING LOOP ACTIVATED---")
            Assert.Contains("---MSR0 NEED CORRECTION---", Log(form))
            Assert.Contains("ANMASK NEED CORRECTION", Log(form))
            Assert.True(WaitFor(Function() driver.Output.Contains("output 0x80")))
            Assert.Contains("SETMSR0:3=0A -> MPS:0x3:MSR0:0x0A", driver.Output)
            Assert.Contains("SETANMASK:6=10 -> AMS:0x6:0x10", driver.Output)
            Assert.Contains("POLLON:6 -> >", driver.Output)
            Assert.Contains("ENABLEPOLL -> >", driver.Output)
        End Using
        ' Card 3 is absent, so its commands get ERR and the program must stop before any POLLON is
        ' sent.
        Using driver As New StandIn("6")
            Dim form As Form1 = Started()
            WaitForLog(form, "---WORKING LOOP CANNOT ACTIVATE---")
            Assert.Contains("---SOMETHING WRONG WITH DC MOTOR CONTROLLER CARD---", Log(form))
            Assert.DoesNotContain("---WORKING LOOP ACTIVATED---", Log(form))
            Assert.DoesNotContain("POLLON", driver.Output)
        End Using
    End Sub

    <Fact>
    Sub Lever_ShowsDirectionAndDriveAndReachesTheMotor()
        Using driver As New StandIn()
            Dim form As Form1 = Started()
            WaitForLog(form, "---WORKING LOOP ACTIVATED---")
            'messages too short or not hex, as they reach the working loop from the IO interface, are ignored
            Dim io As PPDCommThread = CType(GetType(Form1).GetField("conPIS", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), PPDSInterfaces).IOIF
            Dim received As Queue(Of String) = GetType(PPDCommThread).GetField("inputlines", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(io)
            SyncLock received
                received.Enqueue("a6" & vbCrLf)
                received.Enqueue("a6b4dZZ" & vbCrLf)
            End SyncLock
            ' Each row holds a lever byte and the expected direction and drive labels, e.g. 3B
            ' gives FWD and 050%; card 3 channel 1 must receive the same byte.
            For Each lever As String() In {New String() {"3B", "FWD", "050%"}, New String() {"80", "NEU", "000%"}, New String() {"C4", "BWD", "050%"}}
                Dim motor As String = "IO a3b1d" & lever(0) & ": card 3 channel 1 output 0x" & lever(0)
                ' Searching only the output printed after this lever keeps an earlier identical
                ' line from satisfying the wait.
                Dim before As Integer = driver.Output.Length
                driver.Lever("a6b4d" & lever(0))
                Assert.True(WaitFor(Function() driver.Output.IndexOf(motor, before) >= 0))
                Assert.Equal(lever(1), form.Controls("lbl_Dir").Text)
                Assert.Equal(lever(2), form.Controls("lbl_DrvValue").Text)
            Next
        End Using
    End Sub

    <Fact>
    Sub ShowIO_EchoesTrafficOnlyWhenTicked()
        Using driver As New StandIn()
            Dim form As Form1 = Started()
            WaitForLog(form, "---WORKING LOOP ACTIVATED---")
            driver.Lever("a6b4d3B")
            Assert.True(WaitFor(Function() driver.Output.Contains("output 0x3B")))
            ' With cb_IO unticked no arrow lines appear, even though the lever reached the motor.
            Assert.DoesNotContain("<--", Log(form))
            Assert.DoesNotContain("-->", Log(form))
            CType(form.Controls("cb_IO"), CheckBox).Checked = True
            driver.Lever("a6b4dC4")
            ' Once ticked, the received lever message and the motor message sent for it appear on
            ' consecutive lines.
            WaitForLog(form, "  <-- a6b4dC4" & vbCrLf & "  --> a3b1dC4" & vbCrLf)
        End Using
    End Sub

    'closes the built program's window as a user would, through the window manager
    <Fact>
    Sub Close_PutsTheMotorToNeutralAndSwitchesPollingOff()
        Using driver As New StandIn()
            Dim config As String = Path.Combine(folder, "dcmotor.exe.config")
            ' The built program reads its own config file, not the settings changed in the
            ' constructor, so its driver address is rewritten in place.
            File.WriteAllText(config, File.ReadAllText(config).Replace("192.168.56.1", "127.0.0.1"))
            ' The windows listed before the start let the new program's window be found as the
            ' single unseen line; the first field of a wmctrl line is the window id.
            Dim others As String = Windows()
            Dim program As Process = Process.Start("mono", Path.Combine(folder, "dcmotor.exe"))
            Assert.True(WaitFor(Function() driver.Output.Contains("output 0x80")))
            Dim window As String = Windows().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Single(Function(line) Not others.Contains(line)).Split(" "c)(0)
            ' The output length here separates what the program sends while closing from its
            ' start-up traffic.
            Dim opened As Integer = driver.Output.Length
            Process.Start("wmctrl", "-i -c " & window).WaitForExit()
            ' The program must exit within 30 seconds with code 0, and only the traffic after the
            ' close request is checked.
            Assert.True(program.WaitForExit(30000))
            Assert.Equal(0, program.ExitCode)
            Dim closing As String = driver.Output.Substring(opened)
            Assert.Contains("output 0x80", closing)
            Assert.Contains("POLLOFF:6 -> >", closing)
            Assert.Contains("DISABLEPOLL -> >", closing)
        End Using
    End Sub
    Shared Function Windows() As String
        Dim info As New ProcessStartInfo("wmctrl", "-l") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Return Process.Start(info).StandardOutput.ReadToEnd()
    End Function
End Class
