''' <summary>
''' The two devices and the scope, with each frame handed to ilper7.hpil_transmit as MainForm's
''' PILBox does, on this thread's MainForm default instance.
''' </summary>
Public Class DeviceTests
    Implements IDisposable

    Private ReadOnly form As MainForm
    Private ReadOnly lif As String = Path.GetTempFileName()

    Public Sub New()
        Global.WindowsApplication1.My.MyProject.Forms.MainForm = Nothing
        form = Global.WindowsApplication1.My.MyProject.Forms.MainForm
        File.Delete(lif)
        form.TextBox_filename.Text = lif
        ilper7.init_hpil()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(lif)
    End Sub

    Private Function Send(ParamArray frames As Integer()) As Integer
        Dim r As Integer
        For Each f As Integer In frames
            r = ilper7.hpil_transmit(f)
        Next
        Return r
    End Function

    ' Plays the listening controller after a ready frame: each data frame goes round again, and
    ' after count of them NRD ends the transfer. The frame that ends it must be ETO.
    Private Function Talk(ByVal rdy As Integer, Optional ByVal count As Integer = -1) As Integer()
        Dim got As New List(Of Integer)
        Dim r As Integer = Send(rdy)
        While (r And &H400) = 0
            got.Add(r)
            If got.Count = count Then Send(&H542)
            r = Send(r)
        End While
        Assert.Equal(&H540, r)
        Return got.ToArray()
    End Function

    Private Function Text(ByVal bytes As Integer()) As String
        Return String.Concat(bytes.Select(Function(b) ChrW(b)))
    End Function

    <Fact>
    Public Sub DisplayShowsWhatItIsSentAsListener()
        Assert.Equal(&H583, Send(&H581)) ' the display takes 1, the drive 2
        Send(&H421, &H48, &H49, &H43F, &H4A)
        Assert.Equal("HI", form.TextBox_display.Text)
    End Sub

    <Fact>
    Public Sub DisplaySubstitutesAndDropsTheCharacterAfterEsc()
        Send(&H581, &H421, &H0, &HC, &H1C, &H1D, &H7C, &H7F, &HC8, &H1B, &H41, &H42)
        Assert.Equal("*us#a`.B", form.TextBox_display.Text)
    End Sub

    <Fact>
    Public Sub DisplayClearsOnSdcOnlyWhileListeningAndOnDcl()
        Send(&H581, &H421, &H41, &H43F, &H404)
        Assert.Equal("A", form.TextBox_display.Text)
        Send(&H414)
        Assert.Equal("", form.TextBox_display.Text)
        Send(&H421, &H42, &H404)
        Assert.Equal("", form.TextBox_display.Text)
    End Sub

    <Fact>
    Public Sub DisplayAnswersStatusAndIdsOnlyAsTalker()
        Assert.Equal(&H562, Send(&H581, &H562))
        Send(&H441)
        Assert.Equal({0}, Talk(&H561))
        Assert.Equal("DISPLAY", Text(Talk(&H562)))
        Assert.Equal({46}, Talk(&H563))
    End Sub

    <Fact>
    Public Sub AauGivesTheDisplayAddress3AndTheDrive2()
        Send(&H49A, &H423, &H41, &H43F, &H442)
        Assert.Equal("A", form.TextBox_display.Text)
        Assert.Equal("HDRIVE1", Text(Talk(&H562)))
        Assert.Equal({16}, Talk(&H563))
    End Sub

    <Fact>
    Public Sub DriveFormatsWritesAndReadsBackARecord()
        Send(&H581, &H422, &H4A5, &H4A4, 0, 1, &H4A2, &H41, &H42, &H243, &H43F)
        Send(&H422, &H4A4, 0, 1, &H43F, &H442, &H4C2)
        Assert.Equal("ABC", Text(Talk(&H560, 3)))
        Dim data As Byte() = File.ReadAllBytes(lif)
        Assert.Equal(&HA00 * 256, data.Length)
        Assert.Equal(New Byte() {&HFF, &H41, &H42, &H43}, data.Skip(255).Take(4).ToArray())
    End Sub

    <Fact>
    Public Sub DriveWritesAndStreamsAcrossRecords()
        Send(&H581, &H422, &H4A5, &H4A4, 0, 0, &H4A2)
        For i As Integer = 0 To 256
            Send(i And &HFF)
        Next
        Send(&H258, &H4A4, 0, 0, &H43F, &H442, &H4C2)
        Dim back As Integer() = Talk(&H560, 258)
        Assert.Equal(Enumerable.Range(0, 257).Select(Function(i) i And &HFF).Concat({&H58}), back)
    End Sub

    <Fact>
    Public Sub DrivePositionPastTheLastRecordSetsStatus1COnce()
        Send(&H581, &H422, &H4A4, &HA, 0, &H43F, &H442)
        Assert.Equal({&H1C}, Talk(&H561))
        Assert.Equal({0}, Talk(&H561))
    End Sub

    <Fact>
    Public Sub DriveReportsAMissingFile()
        Send(&H581, &H442, &H4C2)
        Assert.Equal({&H14}, Talk(&H561))
        Send(&H45F, &H422, &H4A2, &H241, &H43F, &H442)
        Assert.Equal({&H1D}, Talk(&H561))
        Assert.False(File.Exists(lif))
    End Sub

    <Fact>
    Public Sub DriveBufferOperations()
        ' DDL 3 sets the buffer pointer, DDL 1 fills buf1 and DDT 1 reads it.
        Send(&H581, &H422, &H4A4, 0, 0, &H4A3, 0, &H4A1, &H58, &H59, &H4A3, 0, &H43F, &H442, &H4C1)
        Assert.Equal("XY", Text(Talk(&H560, 2)))
        ' DDL 10 swaps the buffers and DDT 0 reads buf0.
        Send(&H45F, &H422, &H4AA, &H43F, &H442, &H4C0)
        Assert.Equal("XY", Text(Talk(&H560, 2)))
        ' With buf1 = ZW, DDT 4 swaps them back and ends at once.
        Send(&H45F, &H422, &H4A3, 0, &H4A1, &H5A, &H57, &H43F, &H442, &H4C4)
        Assert.Empty(Talk(&H560))
        Send(&H4C1)
        Assert.Equal("XY", Text(Talk(&H560, 2)))
        ' DDT 3 gives the record and the pointer.
        Send(&H4C3)
        Assert.Equal({0, 0, 2}, Talk(&H560))
        ' DDL 9 copies buf0 into buf1.
        Send(&H45F, &H422, &H4A9, &H43F, &H442, &H4C1)
        Assert.Equal("ZW", Text(Talk(&H560, 2)))
        ' DDT 7 gives the number of records, DDT 6 the 12 LIF bytes.
        Send(&H4C7)
        Assert.Equal({&HA, 0}, Talk(&H560))
        Send(&H4C6)
        Assert.Equal({0, 0, 0, &H50, 0, 0, 0, 2, 0, 0, 0, &H10}, Talk(&H560))
    End Sub

    <Fact>
    Public Sub ScopeListsMnemonicsThreeToALineWhileChecked()
        form.CheckBox_scope.Checked = True
        Send(&H581, &H421, &H48, &H215, &H404, &H49A, &H4A5, &H4C2, &H560, &H5A3, &H4F3, &H402, &H465, &H486)
        form.CheckBox_scope.Checked = False
        Send(&H43F)
        Assert.Equal("AAD 01  LAD 01  DAB 48  " & vbCrLf &
                     "END 15  SDC     AAU     " & vbCrLf &
                     "DDL 05  DDT 02  SDA     " & vbCrLf &
                     "AEP 03  CMD F3  CMD 02  " & vbCrLf &
                     "SAD 05  PPE 06  ", form.TextBox_scope.Text)
    End Sub
End Class
