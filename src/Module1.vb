' Turns a range of logbook records into ADIF files for ClubLog, eQSL and LoTW, and holds the
' program's shared state as public module fields. adif_output moves each record through a chain:
' read_field loads the fields, JstToUtc or ParseExact sets the UTC date and time, and
' check_JA_DX_sub classes the call. The per-site flags are then zeroed, the select routines set
' them, and Write_adif writes the record to each file whose flag is set. Data passes between these
' steps through fields, not parameters, so each step depends on what the one before it filled.
Imports System.Runtime.InteropServices
Module Module1

    ''' <summary>
    ''' Ends in a backslash so file names are appended directly; the .adi files are written beside
    ''' the executable.
    ''' </summary>
    Public strPath As String = Application.StartupPath & "\"
    Public ver As String = "0.01"

    Public get_ver As String


    'adif出力用 Mode条件を設定する
    Public ClubLog_mode_flag As Integer
    ''' <summary>
    ''' Per-site filter state for the current record: *_mode_flag marks that the mode is one of the
    ''' named modes, and *_out_mode_flag and *_out_jadx_flag mark that the mode and JA/DX filters
    ''' pass. *_out_put_flag, set only when both pass, is what Write_adif checks before writing to
    ''' that site's file.
    ''' </summary>
    Public eQSL_mode_flag As Integer
    Public LoTW_mode_flag As Integer
    Public ClubLog_out_mode_flag As Integer
    Public eQSL_out_mode_flag As Integer
    Public LoTW_out_mode_flag As Integer

    'adif出力用 JA/DXフラグを設定する
    Public ClubLog_out_jadx_flag As Integer
    Public eQSL_out_jadx_flag As Integer
    Public LoTW_out_jadx_flag As Integer

    'ADIF出力Site別フラグ
    Public ClubLog_out_put_flag As Integer
    Public eQSL_out_put_flag As Integer
    Public LoTW_out_put_flag As Integer


#Region "ini_file データ"
    Public mode_ssb As String
    Public mode_cw As String
    Public mode_fm As String
    Public mode_rtty As String
    Public mode_psk As String
    Public mode_digi As String


    '各ボタンを押した時に入力したフラグ
    Public eqsl_jtalert_send As String
    Public clublog_jtalert_send As String
    Public clublog_lotw_send As String
    Public eqsl_thw2adi_send As String

    '保存されている最終レコード番号
    Public hdb_now_last_number As String

    '入力された開始レコード番号
    Public hdb_new_last_number As String

    '最後に作成したファイルの時刻
    Public last_output_day_time As String

    '最後に作成したファイルの範囲
    Public last_output_start_end As String

    '各サイト ini file データ
    '--------------------------------------
    'eqsl
    '--------------------------------------
    Public eQSL_mode_ssb As String
    Public eQSL_mode_cw As String
    Public eQSL_mode_fm As String
    Public eQSL_mode_rtty As String
    Public eQSL_mode_psk As String
    Public eQSL_mode_digi As String
    Public eQSL_adif_out_ja_dx As String

    '--------------------------------------
    'clublog
    '--------------------------------------
    Public ClubLog_mode_ssb As String
    Public ClubLog_mode_cw As String
    Public ClubLog_mode_fm As String
    Public ClubLog_mode_rtty As String
    Public ClubLog_mode_psk As String
    Public ClubLog_mode_digi As String
    Public ClubLog_adif_out_ja_dx As String

    '--------------------------------------
    'LoTW
    '--------------------------------------
    Public LoTW_mode_ssb As String
    ''' <summary>
    ''' Each mode setting enables that mode only when it equals "1"; the digi setting covers any
    ''' mode that is none of SSB, CW, FM, RTTY or a PSK variant.
    ''' </summary>
    Public LoTW_mode_cw As String
    Public LoTW_mode_fm As String
    Public LoTW_mode_rtty As String
    Public LoTW_mode_psk As String
    Public LoTW_mode_digi As String
    Public LoTW_adif_out_ja_dx As String

#End Region

    Public hamlog_hdb_dir As String


    Public send_to_thw_name_from_JTAlert As String   'Cq受信エントリ相手局を転送する
    Public pre_qth_from_JTAlert As String            '前回QSO QTHを転送する
    Public qth_rmk_from_JTAlert As String            '受信QTH Rmkを転送する
    Public call_from_JTAlert As String               'JTAlertからコールサインを取得する
    Public name_from_JTAlert As String               'JTAlertから名前を取得する
    Public qth_from_JTAlert As String                'JTAlertからQTHを取得する
    Public OK_from_JTAlert As String                 'JTAlertからのデータを正常転送されたフラグ
    Public QRZcom_ID As String                       'qrzcom契約者ID


    Public hamlogw_ini_dir As String

    Public start_rec As String '出力データ開始レコード
    Public end_rec As String   '出力データ終了レコード

    Public now_ As String '現在時刻
    Public today_ As String 'local時間
    Public yymmdd As String '西暦年月日
    Public hhmm As String 'hhmm

    Public Band As String
    Public Mode As String
    Public RST As String
    Public Rmks As String
    Public set_mode As String = ""

    Public ymd_yyyy As String '年月日から西暦を抽出
    Public ymd_mm As String   '年月日から月を抽出
    Public ymd_dd As String   '年月日から日を抽出
    Public hhmm_hh As String  '時分から時を抽出
    Public hhmm_mm As String  '時分から分を抽出


    Public Save_LastNr As String         'hamlog.hdbは一つ
    Public Save_LastNr_konkai As String  'hamlog_thw%.hdbは最新データは一個だけ
    Public Save_LastNr_zenkai As String  'hamlog_thw%.hdbは前回データは一個だけ


    ''' <summary>
    ''' Each is FreeFile plus an offset, computed once when the module initializes, giving five
    ''' consecutive numbers from the lowest free one at that moment; adif_output opens fileNo2 to
    ''' fileNo4 for ClubLog, eQSL and LoTW.
    ''' </summary>
    Public fileNo1 As Integer = FreeFile()  'hamlogファイル用FileNo
    Public fileNo2 As Integer = FreeFile() + 1  'clublog用　thw2adiファイル用FileNo
    Public fileNo3 As Integer = FreeFile() + 2  'eQSL用　thw2adiファイル用FileNo
    Public fileNo4 As Integer = FreeFile() + 3  'LoTW用　thw2adiファイル用FileNo
    Public fileNo5 As Integer = FreeFile() + 4  'clublog用　thw2adiファイル用FileNo


    Public hdb_dat(17) As String       'hamlog_dat.hdb
    Public rec_fp As Integer    'hamlog.hdb 最終レコード数
    Public conv_log_last_day As String

    Public fileName_Length As Integer
    Public fileName_Length_mae As Integer

    Public fileName As String
    Public fileName1 As String
    Public fileName2 As String
    Public fileName5 As String
    Public CallRecordCount As Integer
    Public FileHandleSlot0 As Integer
    Public FileHandleSlot1 As Integer
    Public FileHandleSlot2 As Integer
    Public FileHandleSlot3 As Integer
    Public FileHandleSlot4 As Integer
    Public FileHandleSlot5 As Integer
    Public tmp As String
    Public ScratchText0 As String
    Public ScratchText1 As String
    Public ScratchText2 As String
    Public ScratchText3 As String
    Public ScratchText4 As String
    Public ScratchText5 As String
    Public ScratchText6 As String
    Public ScratchText7 As String
    Public ScratchText8 As String
    Public ScratchText9 As String
    Public ScratchTextAlt As String

    Public ini_flag As Integer
    Public buf As String
    Public LineBuffer0 As String
    Public LineBuffer1 As String
    Public LineBuffer2 As String
    Public LineBuffer3 As String
    Public LineBuffer4 As String
    Public LineBuffer5 As String
    Public LineBuffer6 As String
    Public LineBuffer7 As String
    Public LineBuffer8 As String
    Public LineBuffer9 As String

    Public bbuf As String

    Public LineBuffer10 As String
    Public bbuf0 As String
    Public bbuf1 As String
    Public bbuf2 As String
    Public bbuf3 As String

    Public lbuf1 As String
    Public lbuf2 As String
    Public lbuf3 As String


    Public call_adi As String
    Public ymd_adi As String
    Public hhmm_adi As String
    Public rcvd_adi As String
    Public sent_adi As String
    Public mode_adi As String
    Public freq_adi As String
    Public band_adi As String
    Public gl_adi As String

    Public YmdAdifAlt As String
    Public HhmmAdifAlt As String

    Public hhmm_c As String
    Public mode_c As String
    Public freq_c As String
    Public band_c As String
    Public qsl_c As String
    Public QSL_str As String
    Public gl_c As String
    Public qra_c As String
    Public qth_c As String
    Public rmk1_c As String
    Public rmk2_c As String

    Public ReturnCode As Integer
    Public FormFilePos As Integer
    Public FormFilePos1 As Integer
    Public FormFilePos2 As Integer
    Public FormFilePos3 As Integer
    Public FormFilePos4 As Integer
    Public FormFilePos5 As Integer
    Public FormFilePosPrev As Integer


    <DllImport("User32.dll", CharSet:=CharSet.Auto)> _
    Public Function MessageBoxTimeout(ByVal hwnd As IntPtr, ByVal lpText As String, ByVal lpCaption As String, ByVal uType As Integer, ByVal wLanguageId As Integer, ByVal dwTimeOut As Integer) As MsgBoxResult
    End Function
    ''' <summary>
    ''' adif_output compares this with "JST": a match converts logged times from local time to UTC,
    ''' and any other value takes them as already UTC.
    ''' </summary>
    Public time_utc_jst As String

    Public calls_c As String

    Public CALL_a As String
    Public BAND_a As String
    Public FREQ_a As String
    Public MODE_a As String
    Public QSO_DATE_a As String
    Public TIME_ON_a As String
    Public RST_RCVD_a As String
    Public RST_SENT_a As String
    Public COMMENT_a As String
    Public FREQ_RX_a As String
    Public BAND_RX_a As String
    Public SAT_NAME_a As String
    Public PROP_MODE_a As String

    Public ymd_utc_a As String   'ADIF用
    Public hhmm_utc_a As String  'ADIF用


    Public his_c As String
    Public my_c As String

    Public code_c As String
    Public adif_tmp1 As String
    Public adif_tmp2 As String
    Public out_filename As String
    Public out_filename_ClubLog As String
    Public out_filename_eQSL As String
    Public out_filename_LoTW As String

    ''' <summary>
    ''' Zeroed when adif_output starts and raised by one for each record Write_adif writes to that
    ''' site's file.
    ''' </summary>
    Public output_rec_ClubLog As Integer
    Public output_rec_eQSL As Integer
    Public output_rec_LoTW As Integer

    Public dx_out_flag As String   '出力は import.aspx ?JA,JD
    Public out_put_flag As String
    Public out_mode_flag As Integer
    Public mode_flag As Integer

    Public MyCheck As Object

    Public MyCheck_fp As Integer
    Public calls_chk As String
    Public ja_dx_chk As String


    ''' <summary>
    ''' Sets ja_dx_chk to "ja" when calls_chk starts with 7J–7N, 8J–8N or JA–JS followed by a digit,
    ''' otherwise "dx". For example JA1ABC and 7K3XYZ give "ja", while W1AW gives "dx", and JT1
    ''' fails because T is outside A–S.
    ''' </summary>
    Public Sub check_JA_DX_sub()

        MyCheck_fp = 0
        MyCheck = calls_chk Like "7[J-N]#*"
        If MyCheck = True Then MyCheck_fp = MyCheck_fp + 1
        MyCheck = calls_chk Like "8[J-N]#*"
        If MyCheck = True Then MyCheck_fp = MyCheck_fp + 1
        MyCheck = calls_chk Like "J[A-S]#*"
        If MyCheck = True Then MyCheck_fp = MyCheck_fp + 1

        If MyCheck_fp > 0 Then
            ja_dx_chk = "ja"
        Else
            ja_dx_chk = "dx"
        End If
    End Sub

    ''' <summary>
    ''' Counts the lines of fileName1 that contain "&lt;call:", read in the system's default
    ''' encoding; a line counts once however many tags it holds, and the result is left in
    ''' CallRecordCount.
    ''' </summary>
    Public Sub count_adif_sub()

        CallRecordCount = 0
        Dim objReader1 As New System.IO.StreamReader(fileName1, System.Text.Encoding.Default)
        Do While objReader1.Peek() <> -1
            tmp = objReader1.ReadLine()
            If InStr(tmp, "<call:") > 0 Then CallRecordCount = CallRecordCount + 1
        Loop
        objReader1.Close()
    End Sub

    Public Sub JstToUtc()
        Dim ymd_GMT As DateTime
        Dim input_jst_date As DateTime


        Dim ymd_dd_jst As Integer
        Dim ymd_mm_jst As Integer
        Dim ymd_yyyy_jst As Integer

        Dim ymd_hh_jst As Integer
        Dim ymd_min_jst As Integer
        Dim ymd_ss_jst As Integer

        Dim hhmm_buf() As String
        Dim ymd_buf() As String

        ' Hamlog.ymd_jst is split as yy/mm/dd, so "17/03/08" gives 17, 3 and 8.
        ymd_buf = Split(Hamlog.ymd_jst, "/")                      'ymd_jstの区切り文字(/)を含む2017/03/08 
        ymd_yyyy_jst = Val(ymd_buf(0))                            'Cq utfの年を保存
        ' Two-digit year window: 51 to 99 become 1951 to 1999 and 0 to 50 become 2000 to 2050, so
        ' 17 gives 2017.
        If ymd_yyyy_jst > 50 Then                                 'ymd_yyyy_jstの"17から下2桁を取り出す
            ymd_yyyy_jst = 1900 + ymd_yyyy_jst
        Else
            ymd_yyyy_jst = 2000 + ymd_yyyy_jst
        End If
        ymd_mm_jst = Val(ymd_buf(1))                              'Cq utfの月を保存
        ymd_dd_jst = Val(ymd_buf(2))                              'Cq utfの日を保存


        hhmm_buf = Split(Hamlog.hhmm_jst, ":")                    'hhmm_jstの区切り文字(:)を含む13:14
        ymd_hh_jst = Val(hhmm_buf(0))                             'Cq utfの時を保存
        ymd_min_jst = Val(hhmm_buf(1))                            'Cq utfの分を保存
        ymd_ss_jst = 0                                            'hhmm_jstに秒が無いため、ss=00)


        ' Seconds are zero because the logged time has only hours and minutes; a date or time out
        ' of range makes this constructor throw.
        input_jst_date = New DateTime(ymd_yyyy_jst, ymd_mm_jst, ymd_dd_jst, ymd_hh_jst, ymd_min_jst, ymd_ss_jst)

        ' The value has Kind Unspecified, which ToUniversalTime treats as local time, so the
        ' offset comes from the machine's time zone: on a UTC+9 machine 2017/03/08 13:14 becomes
        ' 2017/03/08 04:14, stored as 20170308 and 0414.
        ymd_GMT = input_jst_date.ToUniversalTime()


        Hamlog.ymd_utc = Format(ymd_GMT, "yyyyMMdd")
        Hamlog.hhmm_utc = Format(ymd_GMT, "HHmm")

    End Sub

    ''' <summary>
    ''' Clears every ADIF fragment and band_c so a record never carries over text from the one
    ''' before; freq_c is left alone because adif_output reloads it for each record.
    ''' </summary>
    Public Sub Write_adif_clear()
        CALL_a = ""                      '<CALL:6>
        ymd_utc_a = ""
        hhmm_utc_a = ""
        BAND_a = ""                      '<BAND:3>40m
        FREQ_a = ""                      '<FREQ:7>7.104.0
        MODE_a = ""
        QSO_DATE_a = ""
        TIME_ON_a = ""
        RST_RCVD_a = ""
        RST_SENT_a = ""
        COMMENT_a = ""
        FREQ_RX_a = ""
        BAND_RX_a = ""
        SAT_NAME_a = ""
        PROP_MODE_a = ""

        band_c = ""

    End Sub

    Public Sub Write_adif()

        ' Each field is <NAME:length>value, with Len counting characters, so JA1ABC gives
        ' "<CALL:6>JA1ABC " and the trailing space separates the fields.
        CALL_a = "<CALL:" & Len(calls_c).ToString & ">" & calls_c & " "
        ' The lengths 8 and 4 are fixed because both paths in adif_output format ymd_utc and
        ' hhmm_utc as yyyyMMdd and HHmm.
        QSO_DATE_a = "<QSO_DATE:8>" & Hamlog.ymd_utc & " "
        TIME_ON_a = "<TIME_ON:4>" & Hamlog.hhmm_utc & " "

        ' This must run before BAND and FREQ are built: for an unknown frequency it blanks both
        ' band_c and freq_c, giving "<BAND:0> " and "<FREQ:0> ".
        Call freq_to_band()
        BAND_a = "<BAND:" & Len(band_c).ToString & ">" & band_c & " "
        FREQ_a = "<FREQ:" & Len(freq_c).ToString & ">" & freq_c & " "
        MODE_a = "<MODE:" & Len(mode_c).ToString & ">" & mode_c & " "
        RST_SENT_a = "<RST_SENT:" & Len(his_c).ToString & ">" & his_c & " "
        RST_RCVD_a = "<RST_RCVD:" & Len(my_c).ToString & ">" & my_c & " "
        ' The record is written as two lines, the second ending with <EOR>, to each site whose
        ' flag is set; the three files must already be open, as adif_output leaves them.
        adif_tmp1 = CALL_a & QSO_DATE_a & TIME_ON_a & BAND_a & FREQ_a & MODE_a
        adif_tmp2 = RST_SENT_a & RST_RCVD_a & "<EOR>"

        If ClubLog_out_put_flag = 1 Then
            PrintLine(fileNo2, adif_tmp1)
            PrintLine(fileNo2, adif_tmp2)
            output_rec_ClubLog = output_rec_ClubLog + 1
        End If

        If eQSL_out_put_flag = 1 Then
            PrintLine(fileNo3, adif_tmp1)
            PrintLine(fileNo3, adif_tmp2)
            output_rec_eQSL = output_rec_eQSL + 1
        End If

        If LoTW_out_put_flag = 1 Then
            PrintLine(fileNo4, adif_tmp1)
            PrintLine(fileNo4, adif_tmp2)
            output_rec_LoTW = output_rec_LoTW + 1
        End If

    End Sub

    Public Sub freq_to_band()

        Dim freq As Double
        ' Val reads the leading number in MHz and stops at the first character it cannot use, so
        ' "7.104.0" gives 7.104.
        freq = Val(freq_c)

        ' The ranges include both ends, so 2 gives 160m and 14.074 gives 20m; anything between
        ' ranges, such as 2.5, falls to the last branch.
        If freq >= 1 And freq <= 2 Then
            band_c = "160m"
        ElseIf freq >= 3 And freq <= 4 Then
            band_c = "80m"
        ElseIf freq >= 7 And freq <= 8 Then
            band_c = "40m"
        ElseIf freq >= 10 And freq <= 11 Then
            band_c = "30m"
        ElseIf freq >= 14 And freq <= 15 Then
            band_c = "20m"
        ElseIf freq >= 18 And freq <= 19 Then
            band_c = "17m"
        ElseIf freq >= 21 And freq <= 22 Then
            band_c = "15m"
        ElseIf freq >= 24 And freq <= 25 Then
            band_c = "12m"
        ElseIf freq >= 28 And freq <= 30 Then
            band_c = "10m"
        ElseIf freq >= 50 And freq <= 54 Then
            band_c = "6m"
        ElseIf freq >= 144 And freq <= 146 Then
            band_c = "2m"
        ElseIf freq >= 430 And freq <= 440 Then
            band_c = "70cm"
        ElseIf freq >= 1200 And freq <= 1300 Then
            band_c = "23cm"
        ElseIf freq >= 2300 And freq <= 2450 Then
            band_c = "13cm"
        ElseIf freq >= 5600 And freq <= 5850 Then
            band_c = "6cm"
        Else
            band_c = ""
            freq_c = ""
        End If
    End Sub

    ''' <summary>
    ''' The program's one job, started by the main window's button: writes the logbook records
    ''' start_rec to end_rec to ClubLog.adi, eQSL.adi and LoTW.adi in strPath, each record to the
    ''' sites whose filters pass it, then saves the range in thw2adi.ini.
    ''' </summary>
    Public Sub adif_output()
        hdb_new_last_number = start_rec
        out_filename_ClubLog = strPath & "ClubLog.adi"
        out_filename_eQSL = strPath & "eQSL.adi"
        out_filename_LoTW = strPath & "LoTW.adi"
        ' Output mode creates or truncates each file, so the files hold only this run's records,
        ' even when no record passes a filter.
        FileOpen(fileNo2, out_filename_ClubLog, OpenMode.Output)
        FileOpen(fileNo3, out_filename_eQSL, OpenMode.Output)
        FileOpen(fileNo4, out_filename_LoTW, OpenMode.Output)
        output_rec_ClubLog = 0
        output_rec_eQSL = 0
        output_rec_LoTW = 0

        ' The logbook library is set up and the log opened before the loop; both are closed after
        ' it in reverse order.
        InitHamlogDLL()
        HamlogOpen(LogHandleOne, hamlog_hdb_dir, 0)
        ' Val turns the range strings into numbers; if start_rec is greater than end_rec the loop
        ' does nothing, yet the files are still created and the range is still saved.
        For rec As Integer = Val(start_rec) To Val(end_rec)
            ' A record that THW_read does not load (result 0) is skipped and written nowhere.
            If THW_read(LogHandleOne, rec, 0) = 0 Then Continue For
            ' The field order is call, date, time, sent report, received report, frequency and
            ' mode; each field must be read after THW_read for the same record.
            calls_c = read_field(0)
            Hamlog.ymd_jst = read_field(1)
            Hamlog.hhmm_jst = read_field(2)
            his_c = read_field(3)
            my_c = read_field(4)
            freq_c = read_field(5)
            mode_c = read_field(6)

            Write_adif_clear()
            If time_utc_jst = "JST" Then
                JstToUtc()
            Else
                ' Non-JST logs are taken as already in UTC and only reformatted: "17/03/08 13:14"
                ' gives 20170308 and 1314, and text in any other shape makes ParseExact throw.
                Dim logged As DateTime = DateTime.ParseExact(Hamlog.ymd_jst & " " & Hamlog.hhmm_jst, "yy/MM/dd HH:mm", Globalization.CultureInfo.InvariantCulture)
                Hamlog.ymd_utc = Format(logged, "yyyyMMdd")
                Hamlog.hhmm_utc = Format(logged, "HHmm")
            End If
            ' ja_dx_chk and Mode must be set before the select routines, which read them.
            calls_chk = calls_c
            check_JA_DX_sub()
            Mode = mode_c

            ' The selections only ever set their flags to 1.
            ClubLog_out_jadx_flag = 0 : ClubLog_out_mode_flag = 0 : ClubLog_out_put_flag = 0
            eQSL_out_jadx_flag = 0 : eQSL_out_mode_flag = 0 : eQSL_out_put_flag = 0
            LoTW_out_jadx_flag = 0 : LoTW_out_mode_flag = 0 : LoTW_out_put_flag = 0
            ' The select routines run after the reset and before Write_adif, which reads the flags
            ' they set.
            select_ClubLog()
            select_eQSL()
            select_LoTW()
            Write_adif()
        Next
        ' The log is closed before the library is shut down, and then the three ADIF files are
        ' closed so their contents are flushed.
        HamlogClose(LogHandleOne, 0)
        DoneHamlogDLL()
        FileClose(fileNo2, fileNo3, fileNo4)

        ' The end of the range is kept as the last record done and is saved by ini_write together
        ' with the time and the range.
        hdb_now_last_number = end_rec
        last_output_day_time = Format(Now, "yyyy/MM/dd HH:mm:ss")
        last_output_start_end = start_rec & "-" & end_rec
        ini_write()
    End Sub

    ''' <summary>
    ''' Field index (0-based, in the logbook's field order) of the record THW_read loaded.
    ''' </summary>
    Private Function read_field(ByVal index As Integer) As String
        ' Copies the field at index from the record THW_read last loaded into readbuffer, bounded
        ' by its capacity, and returns the text after fNullCut; it reads LogHandleOne, so the log
        ' must be open.
        THWVB_ReadBuffer(readbuffer, readbuffer.Capacity, LogHandleOne, index)
        Return fNullCut(readbuffer.ToString)
    End Function

End Module
