''' <summary>
''' Applies the same JA/DX and mode filtering as the ClubLog module, but against the eQSL settings
''' and flags; both modules read the same ja_dx_chk and Mode values.
''' </summary>
Module eQSL

    ''' <summary>
    ''' Sets eQSL_out_put_flag to 1 only when the entry passes both the JA/DX and mode filters; set
    ''' ja_dx_chk and Mode first.
    ''' </summary>
    Public Sub select_eQSL()
        If eQSL_adif_out_ja_dx = "ja" Then
            If ja_dx_chk = "ja" Then eQSL_out_jadx_flag = 1
        ElseIf eQSL_adif_out_ja_dx = "dx" Then
            If ja_dx_chk = "dx" Then eQSL_out_jadx_flag = 1
        Else
            eQSL_out_jadx_flag = 1
        End If

        ' Cleared on each call so it records only whether this entry's mode was one of the five
        ' named groups.
        eQSL_mode_flag = 0
        If Mode = "SSB" Then
            eQSL_mode_flag = 1
            If eQSL_mode_ssb = "1" Then eQSL_out_mode_flag = 1
        End If

        If Mode = "CW" Then
            eQSL_mode_flag = 1
            If eQSL_mode_cw = "1" Then eQSL_out_mode_flag = 1
        End If

        If Mode = "FM" Then
            eQSL_mode_flag = 1
            If eQSL_mode_fm = "1" Then eQSL_out_mode_flag = 1
        End If

        If Mode = "RTTY" Then
            eQSL_mode_flag = 1
            If eQSL_mode_rtty = "1" Then eQSL_out_mode_flag = 1
        End If

        If InStr(Mode, "PSK") > 0 Then
            eQSL_mode_flag = 1
            If eQSL_mode_psk = "1" Then eQSL_out_mode_flag = 1
        End If

        'Digi
        If eQSL_mode_flag = 0 Then
            If eQSL_mode_digi = "1" Then eQSL_out_mode_flag = 1
        End If

        ' Both filters must pass: with setting "ja" and ja_dx_chk "dx", eQSL_out_jadx_flag is not
        ' raised, so the mode alone cannot mark the entry.
        If eQSL_out_jadx_flag > 0 And eQSL_out_mode_flag > 0 Then eQSL_out_put_flag = 1
    End Sub
End Module
