''' <summary>
''' Emulates the display device. The payload is the low byte of each frame. fvideo holds &amp;H80
''' while listening and &amp;H40 while talking, and both while a reply is being sent.
''' </summary>
Module ildisp
    Private Const AID = 46 ' device address 46 (display) cmd=116
    Private Const DEFADDR = 3   ' default address
    Private status As Integer
    Private adr As Integer
    Private fvideo As Integer ' mode 13760 = idt doe
    Private ptsdi As Integer     ' pointer to sdi string
    Private did As String = "DISPLAY" & ControlChars.Cr


    Sub init_ildisplay()
        status = 0
        adr = 0
        fvideo = 0
        ptsdi = 0
    End Sub


    '***********************************************************************
    '*        Data Output External function
    Private Function traite_doe(ByVal frame As Integer) As Integer
        Dim a8 As Integer
        Dim c As Char

        a8 = frame And &HFF

        If (fvideo And &H80) Then ' data in
            ' With both bits set a reply is in progress, and each data frame is replaced by the
            ' next character of did. ptsdi is a 1-based Mid index, and 0 means no string is
            ' pending.
            If (fvideo And &H40) Then ' data out
                If (ptsdi > 0) Then
                    c = Microsoft.VisualBasic.Mid(did, ptsdi, 1)
                    frame = Asc(c)
                    If Asc(c) = 13 Then
                        ptsdi = 0
                    Else
                        ptsdi += 1
                    End If
                End If
                ' The Cr itself is never sent. Once the string is used up, the frame becomes
                ' &H540, a ready frame with low byte &H40 that the trace prints as ETO, and the
                ' device falls back to talker only.
                If (ptsdi = 0) Then
                    frame = &H540
                    fvideo = &H40
                End If
            Else
                ' As listener only, each data byte is shown as one character.
                MainForm.DisplayStr(Chr(a8))
            End If
        End If
        Return frame
    End Function
    '*********************************************************************
    '*     commands traitment
    Private Function traite_cmd(ByVal frame As Integer) As Integer
        Dim sc As Integer

        sc = frame And &HFF

        Select Case (sc \ 32)
            Case 0
                Select Case sc
                    Case 4  ' CTO Clear Type Output
                        If (fvideo And &H80) Then  ' display output
                            MainForm.ClrDisplay()
                        End If
                    Case 20 'Clear error buffer and error channel Cette commande
                        'efface le code dans le buffer des erreur ERR#
                        'positionne ERR# à zéro et réinitialise le canal
                        'd'erreur à l'état 1 (reset).
                        MainForm.ClrDisplay()
                End Select
            Case 1 ' LAD
                sc = sc And &H1F
                If (sc = &H1F) Then ' UNL
                    ' UNL releases the listener role unless the device is talking.
                    If ((fvideo And &H40) = 0) Then
                        fvideo = 0 ' not sure of this line
                    End If
                ElseIf (sc = (adr And &H1F)) Then ' listen
                    fvideo = &H80
                End If
            Case 2 ' TAD
                sc = sc And &H1F
                If (sc = (adr And &H1F)) Then ' talk addr
                    fvideo = &H40
                Else
                    ' Any other talk address, UNT included, ends this device's talker role.
                    If ((fvideo And &H40) <> 0) Then
                        fvideo = 0
                    End If
                End If
            Case 4 ' sec addr
                sc = sc And &H1F
                Select Case sc
                    Case &H10 ' enable listener ESL/PPE
                        fvideo = 0
                    Case &H1A ' enable device ESE
                        ' Sets the fixed address 3. Bit 7 is clear again, so a later auto-address
                        ' frame can replace it.
                        adr = DEFADDR
                End Select
        End Select

        Return frame

    End Function

    Private Function traite_rdy(ByVal frame As Integer) As Integer
        Dim rdy As Integer

        rdy = frame And &HFF

        ' Queries are answered only while the device is addressed to talk.
        If (rdy < &H80) Then ' device addr
            If ((fvideo And &H40) <> 0) Then
                If (rdy = 66) Then
                    ptsdi = 0
                ElseIf (rdy = 96) Then ' iddt
                ElseIf (rdy = 97) Then ' gpe ssf
                    frame = status
                    fvideo = &HC0 ' 192
                ElseIf (rdy = 98) Then
                    frame = Asc(Microsoft.VisualBasic.Left(did, 1))
                    ' The first character goes out in the ready frame itself. ptsdi = 2 makes the
                    ' next data frame carry the second.
                    ptsdi = 2
                    fvideo = &HC0 ' 192
                ElseIf (rdy = 99) Then  ' sai set auxiliary req.
                    frame = AID
                    fvideo = &HC0 '192
                End If
            End If
        ElseIf (rdy < 158) Then
            If ((adr And &H80) = 0) Then
                adr = rdy
                frame = frame + &H1
            End If
        End If
        Return frame
    End Function


    Function ILdisplay(ByVal frame As Integer) As Integer

        ' Frames with &H400 clear are data, &H400 and &H500 are commands and ready frames, and
        ' anything else passes unchanged.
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
