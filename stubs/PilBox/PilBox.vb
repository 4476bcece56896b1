''' <summary>
''' Stand-in for the PIL-Box, the serial-to-HP-IL interface, with a calculator as the loop's
''' controller. It holds the other end of the pty pair whose first end the program opens as its
''' port, and speaks the 8-bit framing of MainForm.vb: a header byte &amp;H20 Or bits 7-10 of the
''' frame, sent only when it differs from the last header either side sent, then &amp;H80 Or bits
''' 0-6. COFF and TDIS from the program are answered with their low byte. Frames to send come
''' from standard input, one a line in hex; after a ready frame that asks a device to talk, each
''' data frame that comes back is sent round again, and a count after the frame (decimal) ends
''' the transfer with NRD after that many data frames.
''' </summary>
Module PilBox
    Const COFF = &H497
    Const TDIS = &H494
    Const NRD = &H542
    Private portIn, portOut As FileStream
    Private lasth As Integer
    Private waiting As Boolean
    Private replies As New System.Collections.Concurrent.BlockingCollection(Of Integer)

    Sub Main(ByVal args As String())
        Dim words As String()
        Dim frame, r, n, count As Integer

        portIn = New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        portOut = New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
        Dim reader As New System.Threading.Thread(AddressOf Receive)
        reader.IsBackground = True
        reader.Start()
        Console.WriteLine("PIL-Box on " & args(0) & ": press Start, then type frames in hex")
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            words = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length > 0 Then
                frame = Convert.ToInt32(words(0), 16)
                count = If(words.Length > 1, CInt(words(1)), 0)
                r = Exchange(frame)
                If (frame And &H7FC) = &H560 Then ' SDA SST SDI SAI
                    n = 0
                    While r >= 0 AndAlso (r And &H400) = 0
                        n += 1
                        If n = count Then
                            Exchange(NRD)
                            Exchange(r)
                            Exit While
                        End If
                        r = Exchange(r)
                    End While
                End If
            End If
            line = Console.ReadLine()
        End While
    End Sub

    ' Sends a frame round the loop and prints it beside the frame that came back (-1 for none).
    Private Function Exchange(ByVal frame As Integer) As Integer
        Dim r As Integer
        Dim h As Integer = &H20 Or ((frame >> 6) And &H1E)
        SyncLock portOut
            waiting = True
            If h <> lasth Then
                lasth = h
                portOut.WriteByte(h)
            End If
            portOut.WriteByte(&H80 Or (frame And &H7F))
            portOut.Flush()
        End SyncLock
        If Not replies.TryTake(r, 2000) Then r = -1
        waiting = False
        Console.WriteLine(frame.ToString("X3") & " -> " & If(r < 0, "no answer", r.ToString("X3")))
        Return r
    End Function

    ' Reads the program's bytes: headers set lasth (the Cr that answers a header is passed over),
    ' and each frame is either the reply awaited or a COFF or TDIS to answer.
    Private Sub Receive()
        Dim b, frame As Integer
        Do
            b = portIn.ReadByte()
            If b < 0 Then Exit Sub
            If (b And &HC0) = 0 Then
                If (b And &H20) <> 0 Then lasth = b
            ElseIf (b And &H80) <> 0 Then
                frame = ((lasth And &H1E) << 6) Or (b And &H7F)
                If Not waiting AndAlso (frame = COFF Or frame = TDIS) Then
                    SyncLock portOut
                        portOut.WriteByte(frame And &HFF)
                        portOut.Flush()
                    End SyncLock
                    Console.WriteLine(If(frame = COFF, "COFF", "TDIS") & " answered")
                Else
                    replies.Add(frame)
                End If
            End If
        Loop
    End Sub
End Module
