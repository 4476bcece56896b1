Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' The main window and its link to the PIL-Box, through MainForm's own handlers. The test plays
''' the PIL-Box on the far end of a socat pty pair; stubs/serialshim.so, preloaded, lets Mono's
''' SerialPort open a pty.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly form As MainForm
    Private socat As Process

    Public Sub New()
        Directory.CreateDirectory(dir)
        Global.WindowsApplication1.My.MyProject.Forms.MainForm = Nothing
        form = Global.WindowsApplication1.My.MyProject.Forms.MainForm
        form.TextBox_filename.Text = Path.Combine(dir, "hdrive1.dat")
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Global.WindowsApplication1.My.MyProject.Forms.MainForm = Nothing
        If socat IsNot Nothing Then socat.Kill()
        Directory.Delete(dir, True)
    End Sub

    ' Makes a pty pair, points the port box at one end and opens the other as the PIL-Box.
    Private Function PilBox() As SerialPort
        socat = Process.Start("socat", "pty,raw,echo=0,link=" & dir & "/COM4 pty,raw,echo=0,link=" & dir & "/BOX")
        While Not File.Exists(dir & "/COM4") OrElse Not File.Exists(dir & "/BOX")
            Thread.Sleep(50)
        End While
        form.TextBox_ComPort.Text = dir & "/COM4"
        Dim box As New SerialPort(dir & "/BOX")
        box.ReadTimeout = 3000
        box.Open()
        Return box
    End Function

    ' Presses Start while a thread plays the PIL-Box: it answers COFF, sends each frame's bytes and
    ' reads two back, then ends the link with endLink and answers TDIS. Returns all it read.
    Private Function Link(ByVal endLink As MethodInvoker, ParamArray sends As Byte()()) As List(Of Integer)
        Dim box As SerialPort = PilBox()
        Dim got As New List(Of Integer)
        Dim player As New Thread(
            Sub()
                Try
                    got.Add(box.ReadByte())
                    got.Add(box.ReadByte())
                    box.Write({&H97}, 0, 1)
                    For Each bytes As Byte() In sends
                        box.Write(bytes, 0, bytes.Length)
                        got.Add(box.ReadByte())
                        got.Add(box.ReadByte())
                    Next
                    form.BeginInvoke(endLink)
                    got.Add(box.ReadByte())
                    got.Add(box.ReadByte())
                    box.Write({&H94}, 0, 1)
                Catch ex As Exception
                    form.BeginInvoke(endLink)
                End Try
            End Sub)
        player.Start()
        form.ButtonStart.PerformClick()
        player.Join()
        box.Close()
        Return got
    End Function

    <Fact>
    Public Sub MainWindowOpensAsDesigned()
        Using f As New MainForm()
            f.Show()
            Assert.Equal("ILPer", f.Text)
            Assert.Equal("COM4", f.TextBox_ComPort.Text)
            Assert.True(f.RadioButton_lowspeed.Checked)
            Assert.Equal("hdrive1.dat", f.TextBox_filename.Text)
            Assert.Equal("", f.TextBox_display.Text)
            Assert.False(f.ButtonStop.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub StartServesFramesUntilStop()
        ' AAD 1, LAD 1 and the byte H, each with its header: every header is answered with Cr, and
        ' the replies need none, as their headers are the last ones sent.
        Dim got As List(Of Integer) = Link(AddressOf form.ButtonStop.PerformClick,
                                           New Byte() {&H36, &H81}, New Byte() {&H30, &HA1}, New Byte() {&H20, &HC8})
        Assert.Equal({&H32, &H97, &HD, &H83, &HD, &HA1, &HD, &HC8, &H32, &H94}, got)
        Assert.Equal("H", form.TextBox_display.Text)
        Assert.False(form.SerialPort1.IsOpen)
        Assert.True(form.ButtonStart.Enabled And form.TextBox_ComPort.Enabled And form.TextBox_filename.Enabled And form.RadioButton_highspeed.Enabled)
        Assert.False(form.ButtonStop.Enabled)
    End Sub

    <Fact>
    Public Sub ClosingTheWindowEndsTheLinkWithTdis()
        Dim got As List(Of Integer) = Link(AddressOf form.Close)
        Assert.Equal({&H32, &H97, &H32, &H94}, got)
    End Sub

    <Fact>
    Public Sub StartShowsWhyItCannotLink()
        Dim shown As New List(Of String)
        Dim closer As New Windows.Forms.Timer()
        closer.Interval = 100
        AddHandler closer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    If f IsNot form Then
                        shown.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                        f.Close()
                    End If
                Next
            End Sub
        closer.Start()
        form.TextBox_ComPort.Text = dir & "/none"
        form.ButtonStart.PerformClick()
        Dim box As SerialPort = PilBox()
        form.ButtonStart.PerformClick()
        box.Close()
        closer.Stop()
        Assert.Equal({"Error: COM port not available.", "Error: no response from PILBox."}, shown)
        Assert.False(form.SerialPort1.IsOpen)
        Assert.True(form.ButtonStart.Enabled And form.TextBox_ComPort.Enabled)
    End Sub
End Class
