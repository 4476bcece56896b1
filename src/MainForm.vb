' Bridges a serial-port PILBox to the HP-IL frame handler in ilper7. Start opens the port, sends
' COFF and checks the echo, then loops reading bytes until frun is cleared. PILBox stores
' high-part bytes in lasth, or rebuilds a full frame from lasth plus a low byte and passes it to
' ilper7.hpil_transmit. SendFrame splits the returned frame into bytes and sends the high byte
' only when it differs from lasth. Leaving the loop sends TDIS and closes the port.
Imports System.IO.Ports

Public Class MainForm
#Region " Variables "
    ''' <summary>
    ''' The receive loop in ButtonStart_Click runs while this is True; Stop and form closing clear
    ''' it.
    ''' </summary>
    Dim frun As Boolean = False
    ''' <summary>
    ''' Last high-part byte sent or received, shared by SendFrame and PILBox; 0 never matches a real
    ''' high byte, since each has bit &amp;H20 set.
    ''' </summary>
    Dim lasth As Integer = 0
    ''' <summary>
    ''' Nonzero after an ESC byte, so the ESC and the byte that follows it are both dropped.
    ''' </summary>
    Dim fesc As Integer = 0
    'X = byte to send
    Const CON = &H496 'X is command
    Const COFF = &H497 'X is command
    Const TDIS = &H494 ' X is command
    Const USE8BITS As Boolean = True
#End Region

#Region " Custom Functions "
    ''' <summary>
    ''' Ignores strings that are not exactly one character and replaces control and non-ASCII codes
    ''' with printable marks.
    ''' </summary>
    Sub DisplayStr(ByVal ch As String)
        Dim c As Integer
        If Len(ch) <> 1 Then Exit Sub
        If fesc Then
            fesc = 0
            Exit Sub
        End If
        c = Asc(ch)
        If c = 0 Then
            ch = "*"
        ElseIf c = &HC Then
            ch = "u"
        ElseIf c = &H1C Then
            ch = "s"
        ElseIf c = &H1B Then
            fesc = 1
        ElseIf c = &H1D Then
            ch = "#"
        ElseIf c = &H7C Then
            ch = "a"
        ElseIf c = &H7F Then
            ch = "`"
        ElseIf c > &H7F Then
            ch = "."
        End If
        If fesc = 0 Then
            TextBox_display.AppendText(ch)
        End If
    End Sub
    Sub ClrDisplay()
        TextBox_display.Clear()
    End Sub

    Sub DisplayMnemo(ByVal ch As String)
        ' Static, so the column count survives between calls and a line break follows every third
        ' entry.
        Static scope_col As Integer = 0
        If CheckBox_scope.Checked Then
            TextBox_scope.AppendText(ch)
            scope_col += 1
            If scope_col = 3 Then
                scope_col = 0
                TextBox_scope.AppendText(vbCrLf)
            End If
        End If
    End Sub
#End Region

#Region " PILBox Interaction "
    ' Sends CON/COFF/TDIS and wait for the reply
    Private Function InitPILBox(ByVal cmd As Integer) As Integer
        Const SEND_ERROR = -1

        Dim r As Integer

        ' Clearing lasth makes SendFrame send both bytes of the command.
        lasth = 0
        SendFrame(cmd)
        Try
            r = SerialPort1.ReadByte
        Catch ex As Exception
            r = 0
        End Try
        ' A read error leaves r = 0, so the check fails unless the command's low six bits are
        ' zero; for COFF the expected value is &H17.
        If (r And &H3F) = (cmd And &H3F) Then
            Return 0
        Else
            Return SEND_ERROR
        End If
    End Function

    ' Sends a frame over RS232 by splitting it in packets.  It is a
    ' direct translation of the 6120 code.
    Private Sub SendFrame(ByVal frame As Integer)
        Dim byt1, byt2 As Integer
        Dim outp As Byte()
        Dim packs As Integer

        If Not USE8BITS Then
            byt1 = (frame >> 6) And &H1F Or &H20
            byt2 = (frame) And &H3F Or &H40
        Else
            ' With CON (&H496), byt1 = (&H12 And &H1E) Or &H20 = &H32 and byt2 = &H16 Or &H80 =
            ' &H96.
            byt1 = (frame >> 6) And &H1E Or &H20
            byt2 = (frame) And &H7F Or &H80
        End If

        ReDim outp(2)

        ' The high byte is sent only when it changes, which keeps consecutive frames with the same
        ' upper bits to one byte each.
        If byt1 <> lasth Then
            lasth = byt1
            outp(1) = byt1
            outp(2) = byt2
            packs = 2
        Else
            outp(1) = byt2
            packs = 1
        End If


        ' Writing starts at index 1, so outp(0) is never sent.
        SerialPort1.Write(outp, 1, packs)
    End Sub

    ' Sends a single byte to the PILBox or displays the received
    'bytes.  This is again a translation of the 6120 code.
    Private Sub PILBox(ByVal byt As Integer)
        Dim context As Integer

        ' A byte with both top bits clear is a high-part byte only if bit &H20 is set; it is
        ' stored and acknowledged with CR, and other such bytes are ignored.
        If (byt And &HC0) = 0 Then
            If (byt And &H20) <> 0 Then
                lasth = byt
                SerialPort1.Write(ControlChars.Cr)
            End If
        Else

            If (byt And &H80) <> 0 Then
                ' Example: lasth = &H32 and byt = &H96 give (&H12 << 6) + &H16 = &H496.
                context = ((lasth And &H1E) << 6) + (byt And &H7F)
            Else
                context = ((lasth And &H1F) << 6) + (byt And &H3F)
            End If

            context = ilper7.hpil_transmit(context)
            SendFrame(context)
        End If
    End Sub
#End Region

#Region "Events"
    ' Sends the COFF, eventually initialize (soon) the GPIBs
    ' and drive the AM7910 component and redirect its I/Os
    ' to the serial port.
    Private Sub ButtonStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStart.Click
        Dim byt As Integer

        ClrDisplay()
        SerialPort1.PortName = TextBox_ComPort.Text
        If RadioButton_highspeed.Checked Then
            SerialPort1.BaudRate = 115200
        Else
            SerialPort1.BaudRate = 9600
        End If
        Try
            SerialPort1.Open()
        Catch ex As Exception
            MessageBox.Show("Error: COM port not available.", "My Application", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try 'The following line is not too beautiful
        If InitPILBox(COFF) < 0 Then
            MessageBox.Show("Error: no response from PILBox.", "My Application", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            SerialPort1.Close()
            Exit Sub
        End If
        ButtonStop.Enabled = True
        ButtonStart.Enabled = False
        TextBox_filename.Enabled = False
        TextBox_ComPort.Enabled = False
        RadioButton_lowspeed.Enabled = False
        RadioButton_highspeed.Enabled = False
        frun = True 'mainly for a clean exit
        ilper7.init_hpil()
        Do
            Try
                byt = SerialPort1.ReadByte
            Catch ex As Exception
                byt = 0
            End Try

            ' Zero covers read errors as well as a received zero byte, and neither is passed on.
            If byt Then PILBox(byt)

            ' Lets the Stop click and form closing run, since they end the loop through frun.
            My.Application.DoEvents() ' Works fine also without
        Loop While frun
        Try
            ' Failures here are ignored so that the port is still closed.
            InitPILBox(TDIS)
        Catch ex As Exception
        End Try
        Try
            SerialPort1.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ButtonStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStop.Click
        ButtonStop.Enabled = False
        ButtonStart.Enabled = True
        TextBox_filename.Enabled = True
        TextBox_ComPort.Enabled = True
        RadioButton_lowspeed.Enabled = True
        RadioButton_highspeed.Enabled = True
        frun = False
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Clearing frun ends the receive loop if it is running.
        frun = False
    End Sub
#End Region

End Class
