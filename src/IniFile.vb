''' <summary>
''' Stores and loads the program's settings in thw2adi.ini under strPath, using the ANSI Win32
''' profile functions. GetIni hands GetPrivateProfileString a 255-character buffer and keeps the
''' text before the first null, while PutIni passes one value to WritePrivateProfileString.
''' ini_write saves module-level setting strings into the sections Config, ADIF, ADIF_LoTW,
''' ADIF_eQSL and ADIF_ClubLog, and ini_read assigns them back from the same sections. The two are
''' not exact mirrors: ini_read loads "ver" into get_ver and also reads Save_LastNr_zenkai, which
''' ini_write does not write, while set_mode is written but not read back.
''' </summary>
Module IniFile
    ''' <summary>
    ''' The A aliases select the ANSI entry points, so keys and values pass through the system code
    ''' page.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "KERNEL32.DLL" Alias "WritePrivateProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' GetIni relies on the text the API writes into this ByVal String buffer being copied back
    ''' into its own variable by the Declare marshaling.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "KERNEL32.DLL" Alias "GetPrivateProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Returns the value of KeyName in section ApName of Filename, or Defaults when the key or
    ''' section is missing; the API keeps room for its terminating null, so at most 254 characters
    ''' come back.
    ''' </summary>
    Public Function GetIni(ByVal ApName As String, ByVal KeyName As String, ByVal Defaults As String, ByVal Filename As String) As String
        '第一引数はセクション名称
        '第２引数は、値を取り出すキー名称
        '第３引数は、エントリが見つからないときに返す初期値
        '第４引数は、文字列を取り出すファイル名

        Dim ret As String
        Dim BffLen As Integer

        ' The API writes into existing memory, so the buffer is made first from 255 spaces and its
        ' length is passed as the size.
        ret = Space(255)    'バッファ領域を作成
        BffLen = Len(ret)   'バッファ領域の長さを取得

        Call GetPrivateProfileString(ApName, KeyName, Defaults, ret, BffLen, Filename)

        ' The API ends the copied value with a null, so cutting before it drops the filler spaces.
        ' For a stored value UTC, the buffer starts "UTC" & vbNullChar, InStr returns 4 and Left
        ' keeps 3 characters; an empty value gives InStr 1 and an empty result.
        Return Left(ret, InStr(ret, vbNullChar) - 1)

    End Function

    ''' <summary>
    ''' Writes one key, creating the section and key if they are missing; a Param of Nothing reaches
    ''' the API as a null pointer, which deletes the key.
    ''' </summary>
    Public Sub PutIni(ByVal ApName As String, ByVal KeyName As String, ByVal Param As String, ByVal Filename As String)
        Call WritePrivateProfileString(ApName, KeyName, Param, Filename)
    End Sub

    ''' <summary>
    ''' Saves each setting under a key spelled exactly like its variable, so renaming a variable
    ''' here also renames its key in the file.
    ''' </summary>
    Public Sub ini_write()

        'Config 
        PutIni("Config", "ver", ver, strPath & "thw2adi.ini")
        PutIni("Config", "hamlog_hdb_dir", hamlog_hdb_dir, strPath & "thw2adi.ini")
        PutIni("Config", "time_utc_jst", time_utc_jst, strPath & "thw2adi.ini")
        PutIni("Config", "QSL_str", QSL_str, strPath & "thw2adi.ini")
        PutIni("Config", "set_mode", set_mode, strPath & "thw2adi.ini")
        PutIni("Config", "send_to_thw_name_from_JTAlert", send_to_thw_name_from_JTAlert, strPath & "thw2adi.ini")
        PutIni("Config", "qth_rmk_from_JTAlert", qth_rmk_from_JTAlert, strPath & "thw2adi.ini")
        PutIni("Config", "pre_qth_from_JTAlert", pre_qth_from_JTAlert, strPath & "thw2adi.ini")
        PutIni("Config", "QRZcom_ID", QRZcom_ID, strPath & "thw2adi.ini")


        'ADIF
        PutIni("ADIF", "eqsl_jtalert_send", eqsl_jtalert_send, strPath & "thw2adi.ini")
        PutIni("ADIF", "clublog_jtalert_send", clublog_jtalert_send, strPath & "thw2adi.ini")
        PutIni("ADIF", "clublog_lotw_send", clublog_lotw_send, strPath & "thw2adi.ini")
        PutIni("ADIF", "eqsl_thw2adi_send", eqsl_thw2adi_send, strPath & "thw2adi.ini")
        PutIni("ADIF", "hdb_now_last_number", hdb_now_last_number, strPath & "thw2adi.ini")
        PutIni("ADIF", "hdb_new_last_number", hdb_new_last_number, strPath & "thw2adi.ini")
        PutIni("ADIF", "last_output_day_time", last_output_day_time, strPath & "thw2adi.ini")
        PutIni("ADIF", "last_output_start_end", last_output_start_end, strPath & "thw2adi.ini")


        'LoTW mode
        PutIni("ADIF_LoTW", "LoTW_mode_ssb", LoTW_mode_ssb, strPath & "thw2adi.ini")
        PutIni("ADIF_LoTW", "LoTW_mode_cw", LoTW_mode_cw, strPath & "thw2adi.ini")
        PutIni("ADIF_LoTW", "LoTW_mode_fm", LoTW_mode_fm, strPath & "thw2adi.ini")
        PutIni("ADIF_LoTW", "LoTW_mode_rtty", LoTW_mode_rtty, strPath & "thw2adi.ini")
        PutIni("ADIF_LoTW", "LoTW_mode_psk", LoTW_mode_psk, strPath & "thw2adi.ini")
        PutIni("ADIF_LoTW", "LoTW_mode_digi", LoTW_mode_digi, strPath & "thw2adi.ini")
        PutIni("ADIF_LoTW", "LoTW_adif_out_ja_dx", LoTW_adif_out_ja_dx, strPath & "thw2adi.ini")


        'eQSL mode
        PutIni("ADIF_eQSL", "eQSL_mode_ssb", eQSL_mode_ssb, strPath & "thw2adi.ini")
        PutIni("ADIF_eQSL", "eQSL_mode_cw", eQSL_mode_cw, strPath & "thw2adi.ini")
        PutIni("ADIF_eQSL", "eQSL_mode_fm", eQSL_mode_fm, strPath & "thw2adi.ini")
        PutIni("ADIF_eQSL", "eQSL_mode_rtty", eQSL_mode_rtty, strPath & "thw2adi.ini")
        PutIni("ADIF_eQSL", "eQSL_mode_psk", eQSL_mode_psk, strPath & "thw2adi.ini")
        PutIni("ADIF_eQSL", "eQSL_mode_digi", eQSL_mode_digi, strPath & "thw2adi.ini")
        PutIni("ADIF_eQSL", "eQSL_adif_out_ja_dx", eQSL_adif_out_ja_dx, strPath & "thw2adi.ini")

        'ClubLog mode
        PutIni("ADIF_ClubLog", "ClubLog_mode_ssb", ClubLog_mode_ssb, strPath & "thw2adi.ini")
        PutIni("ADIF_ClubLog", "ClubLog_mode_cw", ClubLog_mode_cw, strPath & "thw2adi.ini")
        PutIni("ADIF_ClubLog", "ClubLog_mode_fm", ClubLog_mode_fm, strPath & "thw2adi.ini")
        PutIni("ADIF_ClubLog", "ClubLog_mode_rtty", ClubLog_mode_rtty, strPath & "thw2adi.ini")
        PutIni("ADIF_ClubLog", "ClubLog_mode_psk", ClubLog_mode_psk, strPath & "thw2adi.ini")
        PutIni("ADIF_ClubLog", "ClubLog_mode_digi", ClubLog_mode_digi, strPath & "thw2adi.ini")
        PutIni("ADIF_ClubLog", "ClubLog_adif_out_ja_dx", ClubLog_adif_out_ja_dx, strPath & "thw2adi.ini")


    End Sub

    ''' <summary>
    ''' Loads every setting with an empty default, so a missing file, section or key leaves the
    ''' variable as an empty string rather than Nothing.
    ''' </summary>
    Public Sub ini_read()
        '---------------------------------------------------------------------------------------------------
        'Config 
        get_ver = GetIni("Config", "ver", "", strPath & "thw2adi.ini")

        ' ini_write never writes this key, so any value must already be in the file.
        Save_LastNr_zenkai = GetIni("Config", "Save_LastNr_zenkai", "", strPath & "thw2adi.ini")

        hamlog_hdb_dir = GetIni("Config", "hamlog_hdb_dir", "", strPath & "thw2adi.ini")
        time_utc_jst = GetIni("Config", "time_utc_jst", "", strPath & "thw2adi.ini")
        QSL_str = GetIni("Config", "QSL_str", "", strPath & "thw2adi.ini")

        send_to_thw_name_from_JTAlert = GetIni("Config", "send_to_thw_name_from_JTAlert", "", strPath & "thw2adi.ini")
        qth_rmk_from_JTAlert = GetIni("Config", "qth_rmk_from_JTAlert", "", strPath & "thw2adi.ini")
        pre_qth_from_JTAlert = GetIni("Config", "pre_qth_from_JTAlert", "", strPath & "thw2adi.ini")
        QRZcom_ID = GetIni("Config", "QRZcom_ID", "", strPath & "thw2adi.ini")

        '---------------------------------------------------------------------------------------------------
        'ADIF
        eqsl_jtalert_send = GetIni("ADIF", "eqsl_jtalert_send", "", strPath & "thw2adi.ini")
        clublog_jtalert_send = GetIni("ADIF", "clublog_jtalert_send", "", strPath & "thw2adi.ini")
        clublog_lotw_send = GetIni("ADIF", "clublog_lotw_send", "", strPath & "thw2adi.ini")
        eqsl_thw2adi_send = GetIni("ADIF", "eqsl_thw2adi_send", "", strPath & "thw2adi.ini")

        ' These counters come back as text; arithmetic on them needs a conversion that handles the
        ' empty default.
        hdb_now_last_number = GetIni("ADIF", "hdb_now_last_number", "", strPath & "thw2adi.ini")
        hdb_new_last_number = GetIni("ADIF", "hdb_new_last_number", "", strPath & "thw2adi.ini")
        last_output_day_time = GetIni("ADIF", "last_output_day_time", "", strPath & "thw2adi.ini")
        last_output_start_end = GetIni("ADIF", "last_output_start_end", "", strPath & "thw2adi.ini")


        '---------------------------------------------------------------------------------------------------
        'LoTW mode
        LoTW_mode_ssb = GetIni("ADIF_LoTW", "LoTW_mode_ssb", "", strPath & "thw2adi.ini")
        LoTW_mode_cw = GetIni("ADIF_LoTW", "LoTW_mode_cw", "", strPath & "thw2adi.ini")
        LoTW_mode_fm = GetIni("ADIF_LoTW", "LoTW_mode_fm", "", strPath & "thw2adi.ini")
        LoTW_mode_rtty = GetIni("ADIF_LoTW", "LoTW_mode_rtty", "", strPath & "thw2adi.ini")
        LoTW_mode_psk = GetIni("ADIF_LoTW", "LoTW_mode_psk", "", strPath & "thw2adi.ini")
        LoTW_mode_digi = GetIni("ADIF_LoTW", "LoTW_mode_digi", "", strPath & "thw2adi.ini")
        LoTW_adif_out_ja_dx = GetIni("ADIF_LoTW", "LoTW_adif_out_ja_dx", "", strPath & "thw2adi.ini")

        'eQSL mode
        eQSL_mode_ssb = GetIni("ADIF_eQSL", "eQSL_mode_ssb", "", strPath & "thw2adi.ini")
        eQSL_mode_cw = GetIni("ADIF_eQSL", "eQSL_mode_cw", "", strPath & "thw2adi.ini")
        eQSL_mode_fm = GetIni("ADIF_eQSL", "eQSL_mode_fm", "", strPath & "thw2adi.ini")
        eQSL_mode_rtty = GetIni("ADIF_eQSL", "eQSL_mode_rtty", "", strPath & "thw2adi.ini")
        eQSL_mode_psk = GetIni("ADIF_eQSL", "eQSL_mode_psk", "", strPath & "thw2adi.ini")
        eQSL_mode_digi = GetIni("ADIF_eQSL", "eQSL_mode_digi", "", strPath & "thw2adi.ini")
        eQSL_adif_out_ja_dx = GetIni("ADIF_eQSL", "eQSL_adif_out_ja_dx", "", strPath & "thw2adi.ini")

        'ClubLog mode
        ClubLog_mode_ssb = GetIni("ADIF_ClubLog", "ClubLog_mode_ssb", "", strPath & "thw2adi.ini")
        ClubLog_mode_cw = GetIni("ADIF_ClubLog", "ClubLog_mode_cw", "", strPath & "thw2adi.ini")
        ClubLog_mode_fm = GetIni("ADIF_ClubLog", "ClubLog_mode_fm", "", strPath & "thw2adi.ini")
        ClubLog_mode_rtty = GetIni("ADIF_ClubLog", "ClubLog_mode_rtty", "", strPath & "thw2adi.ini")
        ClubLog_mode_psk = GetIni("ADIF_ClubLog", "ClubLog_mode_psk", "", strPath & "thw2adi.ini")
        ClubLog_mode_digi = GetIni("ADIF_ClubLog", "ClubLog_mode_digi", "", strPath & "thw2adi.ini")
        ClubLog_adif_out_ja_dx = GetIni("ADIF_ClubLog", "ClubLog_adif_out_ja_dx", "", strPath & "thw2adi.ini")

    End Sub

End Module
