''' <summary>
''' Decides whether the current entry qualifies for ClubLog output from shared JA/DX and per-mode
''' settings; its out flags are only raised to 1, so clear them before each entry.
''' </summary>
Module ClubLog

    ''' <summary>
    ''' Sets ClubLog_out_put_flag to 1 only when the entry passes both the JA/DX and mode filters; set
    ''' ja_dx_chk and Mode first.
    ''' </summary>
    Public Sub select_ClubLog()
        ' Any other setting, empty included, reaches the Else branch and passes every entry.
        If ClubLog_adif_out_ja_dx = "ja" Then
            If ja_dx_chk = "ja" Then ClubLog_out_jadx_flag = 1
        ElseIf ClubLog_adif_out_ja_dx = "dx" Then
            If ja_dx_chk = "dx" Then ClubLog_out_jadx_flag = 1
        Else
            ClubLog_out_jadx_flag = 1
        End If

        ClubLog_mode_flag = 0
        If Mode = "SSB" Then
            ClubLog_mode_flag = 1
            If ClubLog_mode_ssb = "1" Then ClubLog_out_mode_flag = 1
        End If

        If Mode = "CW" Then
            ClubLog_mode_flag = 1
            If ClubLog_mode_cw = "1" Then ClubLog_out_mode_flag = 1
        End If

        If Mode = "FM" Then
            ClubLog_mode_flag = 1
            If ClubLog_mode_fm = "1" Then ClubLog_out_mode_flag = 1
        End If

        If Mode = "RTTY" Then
            ClubLog_mode_flag = 1
            If ClubLog_mode_rtty = "1" Then ClubLog_out_mode_flag = 1
        End If

        ' Substring match: "PSK31" counts as PSK, while the other modes need an exact,
        ' case-sensitive match.
        If InStr(Mode, "PSK") > 0 Then
            ClubLog_mode_flag = 1
            If ClubLog_mode_psk = "1" Then ClubLog_out_mode_flag = 1
        End If

        'Digi
        If ClubLog_mode_flag = 0 Then
            If ClubLog_mode_digi = "1" Then ClubLog_out_mode_flag = 1
        End If

        If ClubLog_out_jadx_flag > 0 And ClubLog_out_mode_flag > 0 Then ClubLog_out_put_flag = 1
    End Sub
End Module
