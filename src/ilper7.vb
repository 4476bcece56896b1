''' <summary>
''' Turns each frame into a short text mnemonic and shows it, then passes the frame to the display
''' module and then to the drive module. Bits &amp;H700 of a frame give its class, and the low byte
''' gives its value. Either module may return a changed frame, for example a reply byte, and the
''' drive sees whatever the display returned.
''' </summary>
Module ilper7
    'convert integer to hex string
    Private Function itoh(ByVal n As Integer) As String
        ' Pads only values below 16 to two digits, so 5 gives "05" and 200 gives "C8".
        Return (If(n < 16, "0" + Hex(n), Hex(n)))
    End Function

    '************************************************************
    '* IL frame to Mnemo
    Private Function ILMnemo(ByVal frame As Integer) As String
        ' Each table entry is four characters, a three-letter name and a space, so entry k starts
        ' at position 1 + k*4.
        Dim DABDE As String = "DAB DSR END ESR CMD RDY IDY ISR"
        Dim ac As String = "NUL GTL ??? ??? SDC PPD ??? ??? GET ??? ??? ??? ??? ??? ??? ELN NOP LLO ??? ??? DCL PPU ??? ??? EAR ??? ??? ??? ??? ??? ??? ??? "
        Dim uc As String = "IFC ??? REN NRE ??? ??? ??? ??? ??? ??? AAU LPD ??? ??? ??? ??? "
        Dim IL8 As Integer

        IL8 = frame And &HFF

        ' Default label built from the class name and the low byte, kept for data frames and other
        ' classes not matched below; for example &H241 gives class 2, "END 41".
        Dim m As String = Microsoft.VisualBasic.Mid(DABDE, 1 + (frame \ 256) * 4, 3) + " " + itoh(IL8)

        If (frame And &H700) = &H400 Then

            ' The top three bits of the low byte pick the command group, and the low five bits
            ' carry an address or code.
            Select Case (IL8 \ 32)
                Case 0
                    m = Microsoft.VisualBasic.Mid(ac, 1 + (IL8 And &H1F) * 4, 3)
                Case 1
                    If ((IL8 And &H1F) = &H1F) Then
                        m = "UNL"
                    Else
                        m = "LAD " + itoh(IL8 And &H1F)
                    End If
                Case 2
                    If ((IL8 And &H1F) = &H1F) Then
                        m = "UNT"
                    Else
                        m = "TAD " + itoh(IL8 And &H1F)
                    End If
                Case 3
                    m = "SAD " + itoh(IL8 And &H1F)
                Case 4
                    If ((IL8 And &H1F) < &H10) Then
                        m = "PPE " + itoh(IL8 And &H1F)
                    Else
                        ' Codes &H90 to &H9F index the uc table by their low four bits, so &H90
                        ' gives "IFC".
                        m = Microsoft.VisualBasic.Mid(uc, 1 + (IL8 And &HF) * 4, 3)
                    End If
                Case 5
                    m = "DDL " + itoh(IL8 And &H1F)

                Case 6
                    m = "DDT " + itoh(IL8 And &H1F)
            End Select
            ' Table entries shown as "???" fall back to the raw form, such as "CMD 03".
            If Microsoft.VisualBasic.Left(m, 1) = "?" Then
                m = "CMD " + itoh(IL8)
            End If

        ElseIf ((frame And &H700) = &H500) Then
            If (IL8 < &H80) Then
                Select Case IL8
                    Case 0
                        m = "RFC"
                    Case &H40 '64
                        m = "ETO"
                    Case &H41 '65
                        m = "ETE"
                    Case &H42 '66
                        m = "NRD"
                    Case &H60 '96
                        m = "SDA"
                    Case &H61 '97
                        m = "SST"
                    Case &H62 '98
                        m = "SDI"
                    Case &H63 '99
                        m = "SAI"
                    Case &H64 '100
                        m = "TCT"
                    Case Else
                        m = "RDY " + itoh(IL8)
                End Select
            Else
                ' Ready bytes from &H80 upward map groups 4 to 7 onto cases 0 to 3, so &HA3 gives
                ' "AEP 03".
                Select Case (IL8 \ 32) - 4
                    Case 0
                        m = "AAD " + itoh(IL8 And &H1F)
                    Case 1
                        m = "AEP " + itoh(IL8 And &H1F)
                    Case 2
                        m = "AES " + itoh(IL8 And &H1F)
                    Case 3
                        m = "AMP " + itoh(IL8 And &H1F)
                    Case Else
                        m = "RDY " + itoh(IL8)
                End Select
            End If
        End If

        ' Pads the label to eight characters for a fixed-width display.
        While Microsoft.VisualBasic.Len(m) < 8
            m += " "
        End While

        Return m
    End Function

    Function hpil_transmit(ByVal frame As Integer) As Integer
        Dim m As String

        m = ILMnemo(frame)
        MainForm.DisplayMnemo(m)

        frame = ildisp.ILdisplay(frame)
        frame = ildrive.ILhdisc(frame)
        Return frame
    End Function

    Sub init_hpil()
        ildisp.init_ildisplay()
        ' An empty text box makes the drive module use its default file name.
        ildrive.init_ilhdisc(MainForm.TextBox_filename.Text)
    End Sub
End Module
