''' <summary>
''' Drives a whole run from settings written to a fresh thw2adi.ini. It checks the three ADIF files
''' the run produces, the per-site record counts and the bookkeeping saved back to the ini.
''' </summary>
Public Class RunTests

    ''' <summary>
    ''' Keeps only the lines that start a record and cuts each at its first space, so the assertions
    ''' compare call tags in file order.
    ''' </summary>
    Private Shared Function Records(ByVal file As String) As String()
        Return System.IO.File.ReadAllLines(file).Where(Function(l) l.StartsWith("<CALL:")).Select(Function(l) l.Split(" "c)(0)).ToArray()
    End Function

    ''' <summary>
    ''' The sample logbook (in JST, read in Asia/Tokyo) through the run the main window's button
    ''' starts, with ClubLog taking DX in every mode, eQSL JA in SSB, LoTW all calls in CW and digital.
    ''' </summary>
    <Fact>
    Sub Run_writes_each_site_the_records_its_filters_pass()
        ' NewStrPath points strPath at an empty folder, so the ini and all three output files
        ' start out empty there.
        Dim dir = NewStrPath()
        Dim ini = strPath & "thw2adi.ini"
        PutIni("Config", "hamlog_hdb_dir", SampleLogbook(), ini)
        PutIni("Config", "time_utc_jst", "JST", ini)
        For Each m In {"ssb", "cw", "fm", "rtty", "psk", "digi"}
            PutIni("ADIF_ClubLog", "ClubLog_mode_" & m, "1", ini)
        Next
        PutIni("ADIF_ClubLog", "ClubLog_adif_out_ja_dx", "dx", ini)
        PutIni("ADIF_eQSL", "eQSL_mode_ssb", "1", ini)
        PutIni("ADIF_eQSL", "eQSL_adif_out_ja_dx", "ja", ini)
        PutIni("ADIF_LoTW", "LoTW_mode_cw", "1", ini)
        PutIni("ADIF_LoTW", "LoTW_mode_digi", "1", ini)
        ini_read()

        start_rec = "1"
        end_rec = "6"
        adif_output()
        Assert.Equal({"<CALL:4>W1AW", "<CALL:6>DL1ABC", "<CALL:5>JT1AB"}, Records(Path.Combine(dir, "ClubLog.adi")))
        Assert.Equal({"<CALL:6>7K3XYZ", "<CALL:6>JR2QQQ"}, Records(Path.Combine(dir, "eQSL.adi")))
        Dim lotw = File.ReadAllLines(Path.Combine(dir, "LoTW.adi"))
        ' In JST mode the first record's 08:30 on 20170308, as the UTC run below shows it, goes
        ' out nine hours earlier as 2330 on 20170307.
        Assert.Equal("<CALL:6>JA1ABC <QSO_DATE:8>20170307 <TIME_ON:4>2330 <BAND:3>40m <FREQ:5>7.104 <MODE:2>CW ", lotw(0))
        Assert.Equal("<RST_SENT:3>599 <RST_RCVD:3>599 <EOR>", lotw(1))
        Assert.Equal({"<CALL:6>JA1ABC", "<CALL:5>JT1AB"}, Records(Path.Combine(dir, "LoTW.adi")))
        Assert.Equal({3, 2, 2}, {output_rec_ClubLog, output_rec_eQSL, output_rec_LoTW})
        ' The run saves the end of its range and the range written as start-end, which Form1 reads
        ' back to suggest the next start.
        Assert.Equal("6", GetIni("ADIF", "hdb_now_last_number", "", ini))
        Assert.Equal("1-6", GetIni("ADIF", "last_output_start_end", "", ini))

        ' A logbook kept in UTC goes out as logged.
        time_utc_jst = "UTC"
        start_rec = "1"
        end_rec = "1"
        adif_output()
        Assert.StartsWith("<CALL:6>JA1ABC <QSO_DATE:8>20170308 <TIME_ON:4>0830 ", File.ReadAllLines(Path.Combine(dir, "LoTW.adi"))(0))

        ' A range past the six records writes no records, yet LoTW.adi still exists with no call
        ' lines, so the earlier output has not been kept.
        start_rec = "7"
        end_rec = "9"
        adif_output()
        Assert.Equal({0, 0, 0}, {output_rec_ClubLog, output_rec_eQSL, output_rec_LoTW})
        Assert.Empty(Records(Path.Combine(dir, "LoTW.adi")))
    End Sub

End Class
