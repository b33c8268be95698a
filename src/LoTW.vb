''' <summary>
''' Decides whether the current record goes to the LoTW file from the LoTW settings, the JA/DX class
''' in ja_dx_chk and Mode. Its flags are only ever set to 1, so the caller zeroes them first;
''' LoTW_out_put_flag becomes 1 only when both the JA/DX test and the mode test pass.
''' </summary>
Module LoTW

    Public Sub select_LoTW()
        ' A setting of "ja" or "dx" passes only that class of call; any other value passes all
        ' calls.
        If LoTW_adif_out_ja_dx = "ja" Then
            If ja_dx_chk = "ja" Then LoTW_out_jadx_flag = 1
        Else
            If LoTW_adif_out_ja_dx = "dx" Then
                If ja_dx_chk = "dx" Then LoTW_out_jadx_flag = 1
            Else
                LoTW_out_jadx_flag = 1
            End If
        End If

        out_mode_flag = 0


        'モード SSB
        LoTW_mode_flag = 0
        If Mode = "SSB" Then
            LoTW_mode_flag = 1
            If LoTW_mode_ssb = "1" Then LoTW_out_mode_flag = 1
        End If


        'モード CW
        If Mode = "CW" Then
            LoTW_mode_flag = 1
            If LoTW_mode_cw = "1" Then LoTW_out_mode_flag = 1
        End If

        'モード CW
        If Mode = "CW" Then
            LoTW_mode_flag = 1
            If LoTW_mode_cw = "1" Then LoTW_out_mode_flag = 1
        End If

        'モード FM
        If Mode = "FM" Then
            LoTW_mode_flag = 1
            If LoTW_mode_fm = "1" Then LoTW_out_mode_flag = 1
        End If

        'モード RTTY
        If Mode = "RTTY" Then
            LoTW_mode_flag = 1
            If LoTW_mode_rtty = "1" Then LoTW_out_mode_flag = 1
        End If

        'モード PSK
        If InStr(Mode, "PSK") > 0 Then
            LoTW_mode_flag = 1
            If LoTW_mode_psk = "1" Then LoTW_out_mode_flag = 1
        End If

        'Digi
        If LoTW_mode_flag = 0 Then
            If LoTW_mode_digi = "1" Then LoTW_out_mode_flag = 1
        End If

        If LoTW_out_jadx_flag > 0 And LoTW_out_mode_flag > 0 Then LoTW_out_put_flag = 1
    End Sub
End Module
