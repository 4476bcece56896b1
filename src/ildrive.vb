''' <summary>
''' Emulates the disc drive. Records are 256 bytes kept in hdiscfile at offset pe * 256. fetat uses
''' &amp;H80 for listen and &amp;H40 for talk like the display, plus &amp;H2 while a data stream is
''' sent and &amp;H1 for a fixed reply.
''' </summary>
Module ildrive
    Private Const AID = &H10 ' device address (disc) cmd=100
    Private Const DEFADDR = &H2   ' default address
    Private did As String = "HDRIVE1" & ControlChars.Cr
    Private lif As Byte() = New Byte() {&H0, _
                    &H0, &H0, &H50, _
                    &H0, &H0, &H0, &H2, _
                    &H0, &H0, &H0, _
                    &H10}
    ''' <summary>
    ''' &amp;HA00 is 2560 records. Positioning in indata rejects any record number at or above this.
    ''' </summary>
    Private nbe As Integer = &HA00  ' number of blocks (default)
    Private buf0 As Byte() = New Byte(0 To &HFF) {}
    Private buf1 As Byte() = New Byte(0 To &HFF) {}
    ' buf0 = DSB0 (255 octets)
    ' buf1 = DSB1 (255 octets)
    Private status As Integer
    Private adr As Integer
    Private fetat As Integer ' Flag état
    Private ptsdi As Integer  ' pointer to did (device name)
    Private devl As Integer
    ' commande device (0 = non remplie, 1 = LOBA,
    '                  2 = PPOL, 3 = PEST, 4 = CPT,
    '                  5 = format, 6= FEX0+, 7 = read id,
    '                  8 = copy DSB0->DSB1, 9 = exch dsb0<->dsb1)
    Private devt As Integer  ' reponse du device (0 = DSB0, 1 = DSB1,
    '                          2 = FEX0=, 3 = PEST, 4 = CPT,
    '                          6 = ??, 7 = ??)
    Private oc As Integer ' pointeur sur le dsb0 ou dsb1
    Private pe As Integer ' pointeur d'enregistrement disque
    Private pe0 As Integer  ' pointeur de positionnement comporte
    '                         les valeurs transitoire 
    Private fpt As Integer  ' fanion indiquant que le pointeur est
    '                        redesigne par les octets 1 et 2
    '                        depuis le controlleur
    Private flpwr As Integer ' fanion indiquant que le lecteur est occupe
    Private ptout As Integer ' pointeur de sortie de data
    '*****************************************************************
    '*        file handling
    Dim hdiscfile As String
    ''' <summary>
    ''' Past the end of the file, Read returns fewer bytes without throwing, so the rest of buf0
    ''' keeps its previous contents; only an exception fills it with &amp;HFF. A missing file sets
    ''' status &amp;H14 and leaves buf0 untouched.
    ''' </summary>
    Private Sub rrec()
        Const flt As Integer = &H100

        ' read record in buf0 from the hard disc
        If System.IO.File.Exists(hdiscfile) Then
            With New System.IO.FileStream(hdiscfile, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                Try
                    .Seek(pe * flt, System.IO.SeekOrigin.Begin)
                    .Read(buf0, 0, flt)
                Catch
                    For m As Integer = 0 To &HFF
                        buf0(m) = 255
                    Next
                End Try
                .Close()
            End With
        Else
            status = &H14
        End If
    End Sub
    '**************************************************************
    '*         file handling
    '* write record to the hard disc
    Private Sub wrec()
        Const flt As Integer = &H100

        ' FileMode.Open needs an existing file, hence the check. Writing past the end extends the
        ' file. All 256 bytes of buf0 are always written, even after a short transfer.
        If System.IO.File.Exists(hdiscfile) Then
            With New System.IO.FileStream(hdiscfile, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
                Try
                    .Seek(pe * flt, System.IO.SeekOrigin.Begin)
                    .Write(buf0, 0, flt)
                Catch
                    status = &H18
                End Try
                .Close()
            End With
        Else
            status = &H1D
        End If

    End Sub

    '**************************************************************
    '*         file handling
    '* Format a hard disc file
    Private Sub format_disc()
        Dim buf2 As Byte() = New Byte(0 To &H100) {}
        status = 0
        For m As Integer = 0 To &HFF
            buf2(m) = 255
        Next
        ' Create truncates an existing file. nbe records of 256 bytes of &HFF are written, 655360
        ' bytes in all. buf2 has 257 elements, but only the first 256 are used.
        With New System.IO.FileStream(hdiscfile, System.IO.FileMode.Create)
            Try
                .Seek(0, System.IO.SeekOrigin.Begin)
                For m As Integer = 0 To nbe - 1
                    .Write(buf2, 0, &H100)
                Next
            Catch
                status = &H1D
            End Try
            .Close()
        End With
    End Sub

    '*****************************************************************
    '*        utilities
    'reset drive
    Private Sub clrdrv()
        fpt = 0
        pe = 0
        oc = 0
    End Sub
    ''' <summary>
    ''' n is the whole data frame, so bit &amp;H200, the class the trace prints as END, is still
    ''' visible here. What happens to the byte depends on devl, set by the last DDL command.
    ''' </summary>
    Private Sub indata(ByVal n As Integer)

        Select Case devl
            Case 0, 2, 6  ' formatted 256 bytes
                buf0(oc) = n And &HFF
                oc += 1
                ' A full record is written at pe and pe advances. With flpwr set, the new record
                ' is read into buf0 so that later bytes overwrite it.
                If (oc > &HFF) Then
                    oc = 0
                    wrec()
                    pe += 1
                    If (flpwr) Then
                        rrec()
                    End If
                Else
                    ' An END byte flushes a partial record. Bytes of buf0 not received for this
                    ' record keep whatever they held.
                    If ((n And &H200) <> 0) Then
                        wrec()
                        If flpwr = 0 Then
                            pe += 1
                        End If
                    End If
                End If
            Case 1  ' raw data
                buf1(oc) = n And &HFF
                oc += 1
                ' buf1 wraps around, so more than 256 bytes overwrite it from the start.
                If (oc > &HFF) Then
                    oc = 0
                End If
            Case 3  ' la donne correspond a la valeur du pointeur
                oc = n And &HFF
            Case 4  ' positioning comport
                n = n And &HFF
                ' Two bytes arrive, high first. With fpt at 0 the high byte is taken and fpt
                ' becomes -1 (true), and the next byte completes pe0. Example: &H01 then &H20
                ' gives pe0 = &H120 = 288, below 2560, so pe = 288. An out-of-range value sets
                ' status &H1C and keeps pe.
                If (fpt) Then
                    pe0 = pe0 And &HFF00
                    pe0 = pe0 Or n
                    If (pe0 < nbe) Then
                        pe = pe0
                        status = 0
                    Else
                        status = &H1C
                    End If
                    fpt = 0
                Else
                    pe0 = pe0 And &HFF
                    pe0 = pe0 Or (n << 8)
                    fpt -= 1
                End If
        End Select

    End Sub

    '**************************************
    '*            data output
    Private Function outdta() As Integer
        Dim rep As Integer

        ' Returns the next reply byte for devt, which is set by the last DDT command. &H540 ends
        ' the reply and leaves the drive talker only, so later data frames pass unchanged.
        Select Case devt
            Case 0, 2  ' formatted 256 bytes
                rep = buf0(oc)
                oc += 1
                ' Reading runs one record ahead: pe already points past the record in buf0, so the
                ' next record is loaded before pe advances again.
                If (oc > &HFF) Then
                    oc = 0
                    rrec()
                    pe += 1
                End If
            Case 1  ' raw data, 2 sides, 16 bytes track
                rep = buf1(oc)
                oc += 1
                If (oc > &HFF) Then
                    oc = 0
                    ' devt &HF has no case, so the request after the 256th byte ends the transfer.
                    devt = &HF
                End If
            Case 3  ' positioning comport
                ' Sends three bytes, pe high, pe low and oc, then ends.
                Select Case (ptout)
                    Case 0
                        rep = pe >> 8
                    Case 1
                        rep = pe And &HFF
                    Case 2
                        rep = oc And &HFF
                    Case Else
                        rep = &H540
                End Select
                ptout += 1
            Case 6
                ' Sends the 12 bytes of lif in order, then ends.
                If (ptout < 12) Then
                    rep = lif(ptout)
                    ptout += 1
                Else
                    rep = &H540
                End If
            Case 7  ' return the number of blocks
                Select Case (ptout)
                    Case 0
                        rep = nbe >> 8
                    Case 1
                        rep = nbe And &HFF
                    Case Else
                        rep = &H540
                End Select
                ptout += 1
            Case Else
                rep = &H540
        End Select
        If (rep = &H540) Then
            fetat = 64
        End If
        Return rep
    End Function

    '***********************************************************************
    '*        Data Output External function
    Private Function traite_doe(ByVal frame As Integer) As Integer

        If ((fetat And &H80) <> 0) Then ' data in
            If ((fetat And &H40) <> 0) Then ' data out
                ' With &H2 and &H1 set, did is sent; with &H2 alone, bytes stream from outdta.
                ' With neither, a one-byte reply already went out in the ready frame, so this
                ' frame ends it.
                If ((fetat And &H2) <> 0) Then
                    If ((fetat And &H1) <> 0) Then
                        Dim c As Char

                        If (ptsdi <> 0) Then
                            c = Mid(did, ptsdi, 1)
                            If (c = ControlChars.Cr) Then
                                ptsdi = 0
                            Else
                                ptsdi += 1
                                frame = Asc(c)
                            End If
                        End If
                        ' As in the display, the Cr is replaced by &H540.
                        If (ptsdi = 0) Then
                            frame = &H540
                            fetat = 64
                        End If
                    Else
                        frame = outdta()
                    End If
                Else
                    frame = &H540
                    fetat = 64
                End If
            Else
                ' As listener only, the byte is taken in by indata.
                indata(frame)
            End If
        End If
        Return frame
    End Function

    '*****************************************************************
    '*        utilities
    '* copy buf0 to buf1
    Private Sub copybuf()
        Dim ud As Integer
        oc = 0
        For ud = 0 To &HFF
            buf1(ud) = buf0(ud)
        Next
    End Sub
    '*****************************************************************
    '*        utilities
    '* exchg buf0 and buf1
    Private Sub exchbuf()
        ' A temporary copy is needed because the two buffers are swapped element by element.
        Dim tbuf As Byte() = New Byte(0 To &H100) {} ' temporary buffer
        Dim ud As Integer
        oc = 0
        For ud = 0 To &HFF
            tbuf(ud) = buf1(ud)
        Next
        For ud = 0 To &HFF
            buf1(ud) = buf0(ud)
        Next
        For ud = 0 To &HFF
            buf0(ud) = tbuf(ud)
        Next

    End Sub
    '*****************************************************************
    '*        Traite commandes ill
    Private Function traite_cmd(ByVal frame As Integer) As Integer
        Dim sc As Integer


        sc = frame And &HFF

        Select Case (sc >> 5)
            Case 0
                Select Case sc
                    Case 4 '4  ' CTO Clear Type Output
                        If (fetat And &H80) Then  ' display output
                            clrdrv()
                        End If
                    Case &H14 '20 'Clear Error Buffer and Error Channel. 1241.
                        clrdrv()
                End Select
            Case 1 ' LAD 
                sc = sc And &H1F
                If (sc = &H1F) Then ' UNL
                    If ((fetat And &H40) = 0) Then
                        fetat = 0 ' not sure of this line
                    End If
                ElseIf (sc = (adr And &H1F)) Then ' listen
                    fetat = &H80
                End If
            Case 2 ' TAD 
                sc = sc And &H1F
                If (sc = (adr And &H1F)) Then ' talk addr
                    fetat = &H40
                Else
                    If ((fetat And &H40) <> 0) Then
                        fetat = 0
                    End If
                End If
            Case 4 ' sec addr
                sc = sc And &H1F
                Select Case sc
                    Case &H10 ' enable device ESL/PPE
                        fetat = 0
                    Case &H1A ' enable device ESE
                        adr = DEFADDR
                End Select
            Case 5 ' Secondary addresses (SDC)
                       '       device listen, condition enable (SDC,ESE)
                sc = sc And &H1F
                ' DDL commands are taken only while listening and not talking. devl is stored for
                ' every value, but indata acts only on 0 to 4 and 6.
                If ((fetat And &HC0) = &H80) Then
                    devl = sc
                    Select Case sc
                        Case 1
                            flpwr = 0   ' LOBA
                        Case 2 ' PPOL (parallel poll)
                            oc = 0
                            flpwr = 0
                        Case 4 ' CTI
                            flpwr = 0
                            fpt = 0
                        Case 5 ' FORMAT OUT 
                            ' Reformatting replaces the whole file whatever its size.
                            format_disc()
                        Case 6 ' FEXO 
                            ' A nonzero flpwr makes indata read the following record after each
                            ' full write, and stops END or command 8 from advancing pe.
                            flpwr = &H80
                            rrec()
                        Case 7 ' read id
                            fpt = 0
                            pe = 0
                            oc = 0
                        Case 8
                            wrec()
                            If flpwr = 0 Then
                                pe = pe + 1
                            End If
                        Case 9 ' BRDI copy buf0 to buf1
                            copybuf()
                        Case 10 ' BSDI exch buf0 and buf1
                            exchbuf()
                    End Select
                End If
            Case 6 'Condition enable device A encours d'execution
                'Condition Enable DEVice Dependent
                sc = sc And &H1F
                ' DDT commands need the talk bit. ptout restarts each multi-byte reply.
                If ((fetat And &H40) = &H40) Then
                    devt = sc
                    ptout = 0
                    Select Case sc
                        Case 0 'DIPO Dimensionnement
                            flpwr = 0
                        Case 2 'Dimensionnement du lecteur
                            ' Loads record pe and leaves pe one past it, as outdta expects for the
                            ' following record.
                            rrec()
                            oc = 0
                            flpwr = 0
                            pe += 1
                        Case 4
                            ' devt 4 has no case in outdta, so the first data byte asked for ends
                            ' the reply.
                            exchbuf()
                    End Select
                End If
        End Select

        Return frame
    End Function


    Private Function traite_rdy(ByVal frame As Integer) As Integer
        Dim rdy As Integer

        rdy = frame And &HFF

        If (rdy < &H80) Then ' device addr
            If ((fetat And &H40) <> 0) Then
                If (rdy = 66) Then
                    ' NRD clears &H2, so the next data frame ends the transfer.
                    fetat = fetat And Not &H2
                ElseIf (rdy = 96) Then
                    fetat = &HC2
                    ' The first byte of the stream travels in the SDA frame itself.
                    frame = outdta()
                ElseIf (rdy = 97) Then ' gpe (get parallel enable)
                    frame = status
                    ' Only the top three bits survive a status read. Example: &H1C is reported
                    ' once and then reads 0.
                    status = status And &HE0
                    fetat = &HC1
                ElseIf (rdy = 98) Then ' SDI (Secondary ID)
                    frame = Asc(Microsoft.VisualBasic.Left(did, 1)) ' (first character is enough)
                    ptsdi = 2
                    fetat = &HC3
                ElseIf (rdy = 99) Then '99 SAI (SAR request)
                    frame = AID '= 16
                    ' &HC1 has no &H2, so the next data frame ends the one-byte reply.
                    fetat = &HC1
                End If
            End If
        ElseIf (rdy < 158) Then
            ' Same auto-address rule as the display. Since the display is asked first, the drive
            ' normally gets the address after it.
            If ((adr And &H80) = 0) Then
                adr = rdy
                frame = frame + &H1
            End If
        End If
        Return frame
    End Function


    Sub init_ilhdisc(ByVal filename As String)
        If filename <> "" Then
            hdiscfile = filename
        Else
            ' A relative name is resolved against the process working directory.
            hdiscfile = "hdrive1.dat"
        End If
        ' Only these are reset; the buffers, pe, oc, devl and devt keep their values.
        status = 0
        adr = 0
        fetat = 0
        ptsdi = 0
    End Sub

    Function ILhdisc(ByVal frame As Integer) As Integer

        If ((frame And &H400) = 0) Then
            frame = traite_doe(frame)
        ElseIf ((frame And &H700) = &H400) Then
            frame = traite_cmd(frame)
        ElseIf ((frame And &H700) = &H500) Then
            frame = traite_rdy(frame)
        End If

        Return frame
    End Function
End Module
