Imports System.Threading
Public Structure PPDSInterfaces
    Dim CAEIF As PPDCommThread
    Dim IOIF As PPDCommThread
    Dim MONIF As PPDCommThread
End Structure

Public Class Form1
    Dim ppdrv As New PPDRIVER         'set up a PPD DRIVER object for doing the work
    Dim conPIS As PPDSInterfaces    'set up a structure for holding the PPDS interface
    Dim DriverOK As Boolean         'check if the driver objec is connected to the PPDS driver
    Dim PrecondErr As Boolean       'Set by preconditions setting routine to indicate a failed setup
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        DriverOK = False                                    'connection is not yet made
        PrecondErr = False                                  'assume no erros right away
        tmr_Start.Enabled = True                            'delay before running start routine so that when it runs, everything would have settled down
    End Sub

    Private Sub tmr_Start_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr_Start.Tick
        ' Disabled first so the start routine runs once.
        tmr_Start.Enabled = False
        msg("---START CONTROLLER PROGRAM---" & vbCrLf)
        ppdrv.registerCAEinterface(My.Settings.DriverAddress, 8000)                        'identify which drivers and port to look for
        ppdrv.registerIOinterface(My.Settings.DriverAddress, 12000)
        ' Exact string match: any other status combination counts as a failed connection.
        If ppdrv.connectinterfaces(True, True, False) = "CAE:OK,IO:OK,MON:NA" Then              'make connection to both drivers
            msg("---CONTROLLER PROGRAM CONNECTED TO PPDS DRIVER---" & vbCrLf)
            conPIS = ppdrv.getinterfaces
            DriverOK = True
        Else
            msg("---CONTROLLER PROGRAM CANNOT CONNECT TO PPDS DRIVER---" & vbCrLf)
        End If
        If DriverOK = True Then
            If Preconditions() Then                                      'Make sure driver is in a good state for normal operation
                tmr_WorkingLoop.Enabled = True
                msg("---WORKING LOOP ACTIVATED---" & vbCrLf)
            Else
                PrecondErr = True
            End If
        End If
    End Sub
    Private Function CAECommand(ByVal command As String, ByVal expectedanswer As String)
        'send a single command and expect a single return string for it
        Dim returncode As String
        returncode = conPIS.CAEIF.commandstatemachine(command & vbCrLf, expectedanswer, 4, False)
        msg("   SEND to CAE: " & command & vbCrLf)
        Return returncode
    End Function
    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If DriverOK = True Then                 'Only attempt to unset precondition or endpoll if driver was connected
            If PrecondErr = False Then          'Don't clean up if there were errors setting preconditions
                ' Stop the loop before Postconditions, or a tick let in by msg's DoEvents could
                ' resend a lever value after neutral.
                tmr_WorkingLoop.Enabled = False
                msg("---WORKING LOOP HAS DEACTIVATED---" & vbCrLf)
                Postconditions()
            End If
            ppdrv.disconnectinterfaces()
            msg("---CONTROLLER PROGRAM HAS DISCONNECTED FROM PPDS DRIVER---" & vbCrLf)
        Else
            ppdrv.disconnectinterfaces()
        End If
        ' Sleep blocks the UI; the earlier DoEvents has already painted the message.
        Thread.Sleep(2000)                      'show the message before closing
        msg("---WINDOW IS GOING TO CLOSE---")
        Thread.Sleep(3000)
        Environment.Exit(0)                     'terminate the application
    End Sub
    Private Function Preconditions()
        Dim rtn As String
        Dim cardsOK As Boolean = True
        Dim preconditionsOK As Boolean = True

        msg("---SET PRECONDITIONS---" & vbCrLf)
        rtn = CAECommand("GETMSR0:3", "MSR0:0x3:0x0A")
        ' A wrong reply is detected only by "ANSWER WRONG" appearing in the returned text.
        If Not rtn.IndexOf("ANSWER WRONG") = -1 Then
            msg("---MSR0 NEED CORRECTION---" & vbCrLf)
            rtn = CAECommand("SETMSR0:3=0A", "MPS:0x3:MSR0:0x0A")
            If Not rtn.IndexOf("ANSWER WRONG") = -1 Then
                msg("---SOMETHING WRONG WITH DC MOTOR CONTROLLER CARD---" & vbCrLf)
                cardsOK = False
            End If
        Else
            msg("   MSR0 OK" & vbCrLf)
        End If
        ' cardsOK stays True while checks pass; a failed card skips the remaining setup.
        If cardsOK = True Then
            rtn = CAECommand("GETANMASK:6", "AMV:0x6:0x10")
            If Not rtn.IndexOf("ANSWER WRONG") = -1 Then
                msg("   ANMASK NEED CORRECTION" & vbCrLf)
                rtn = CAECommand("SETANMASK:6=10", "AMS:0x6:0x10")
                If Not rtn.IndexOf("ANSWER WRONG") = -1 Then
                    msg("---SOMETHING WRONG WITH ANALOGUE INPUT CARD---" & vbCrLf)
                    cardsOK = False
                End If
            Else
                msg("   ANMASK OK" & vbCrLf)
            End If
        End If
        If cardsOK = True Then
            msg("   SWITCH POLL ON" & vbCrLf)
            CAECommand("POLLON:6", ">")
            CAECommand("ENABLEPOLL", ">")

            ' Send neutral before the working loop starts so the motor begins at rest.
            conPIS.IOIF.send("a3b1d80" & vbCrLf)
            msg("   DCM CH0 NEUTRAL OK" & vbCrLf)
        Else
            msg("---WORKING LOOP CANNOT ACTIVATE---" & vbCrLf)
            preconditionsOK = False
        End If

        ' Returns True only when both cards were verified or corrected.
        Return preconditionsOK
    End Function
    Private Sub Postconditions()
        If DriverOK = True Then
            msg("---SET POSTCONDITIONS---" & vbCrLf)
            conPIS.IOIF.send("a3b1d80" & vbCrLf)
            msg("   DCM CH0 NEUTRAL OK" & vbCrLf)

            msg("   SWITCH POLL OFF" & vbCrLf)
            CAECommand("POLLOFF:6", ">")
            CAECommand("DISABLEPOLL", ">")

        End If
    End Sub
    Private Sub tmr_WorkingLoop_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr_WorkingLoop.Tick
        Dim input As String
        Dim output As String
        Dim ipval As Byte
        If conPIS.IOIF.getinputflag Then     'Serial input received from i/o driver
            input = conPIS.IOIF.getinputdata
            ' Expects input of at least 7 characters: character 1 must be "6", character 3 must
            ' be "4" and characters 5-6 hex, or the message is ignored.
            If input.Length >= 7 AndAlso input.Substring(1, 1) = "6" Then
                ' Characters 5-6 are a two-digit hex lever value, so it always fits the 0-255
                ' range of ipval.
                Dim ipcmd As String = input.Substring(5, 2)
                If input.Substring(3, 1) = "4" AndAlso Byte.TryParse(ipcmd, Globalization.NumberStyles.AllowHexSpecifier, Nothing, ipval) Then
                    ' Values 119-137 are a dead band shown as neutral, so small lever offsets
                    ' around centre give 000%.
                    If ipval > 118 And ipval < 138 Then     'effect torque 0 when button not pressed 
                        lbl_Dir.Text = "NEU"
                        lbl_Dir.ForeColor = Color.Blue
                        lbl_DrvValue.Text = "000%"
                    End If
                    If ipval >= 0 And ipval <= 118 Then     'effect forward torque from neutral to max
                        lbl_Dir.Text = "FWD"
                        lbl_Dir.ForeColor = Color.Green
                        ' Forward scales 118 down to 0 onto 0-100%, e.g. ipval 59 gives
                        ' (118-59)*100/118 = 50, shown as "050%".
                        lbl_DrvValue.Text = String.Format("{0:d3}%", Convert.ToByte((118 - ipval) * 100 / 118))
                    End If
                    If ipval >= 138 And ipval <= 255 Then   'effect backward torque from neutral to max
                        lbl_Dir.Text = "BWD"
                        lbl_Dir.ForeColor = Color.Red
                        ' Backward scales 138-255 onto 0-100%, e.g. ipval 196 gives 58*100/117 =
                        ' 49.57, which Convert.ToByte rounds to "050%".
                        lbl_DrvValue.Text = String.Format("{0:d3}%", Convert.ToByte((ipval - 138) * 100 / 117))
                    End If

                    ' The raw lever byte is forwarded unchanged, including dead-band values; the
                    ' dead band only affects the labels.
                    output = "a3b1d" & ipcmd & vbCrLf
                    conPIS.IOIF.send(output)
                    If cb_IO.Checked Then
                        msg("  <-- " & input)
                        msg("  --> " & output)
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub msg(ByVal mesg As String)
        TextBox1.Text &= mesg
        TextBox1.Select(TextBox1.Text.Length, 0)   'scroll the textbox by selecting a position at the end
        TextBox1.ScrollToCaret()
        ' DoEvents repaints during blocking work, but it also lets timer ticks run inside any
        ' caller of msg.
        Application.DoEvents()
    End Sub
End Class
