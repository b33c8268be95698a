''' <summary>
''' Round-trips every named setting through ini_write and ini_read. The file written to already
''' holds a section of its own, and the test checks that this section survives.
''' </summary>
Public Class SettingsTests

    ''' <summary>
    ''' Every setting that ini_write saves under its own name; ver is read back into get_ver.
    ''' </summary>
    Private Shared ReadOnly Names As String() = (
        "hamlog_hdb_dir time_utc_jst QSL_str send_to_thw_name_from_JTAlert qth_rmk_from_JTAlert pre_qth_from_JTAlert QRZcom_ID " &
        "eqsl_jtalert_send clublog_jtalert_send clublog_lotw_send eqsl_thw2adi_send hdb_now_last_number hdb_new_last_number " &
        "last_output_day_time last_output_start_end").Split(" "c)

    ''' <summary>
    ''' Lists the six mode switches plus the JA/DX choice for each of the three sites, 21 names in
    ''' all.
    ''' </summary>
    Private Shared Function SiteNames() As String()
        Dim list As New List(Of String)
        For Each site In {"LoTW", "eQSL", "ClubLog"}
            For Each m In {"ssb", "cw", "fm", "rtty", "psk", "digi"}
                list.Add(site & "_mode_" & m)
            Next
            list.Add(site & "_adif_out_ja_dx")
        Next
        Return list.ToArray()
    End Function

    <Fact>
    Sub Settings_written_come_back_and_other_sections_stay()
        Dim dir = NewStrPath()
        File.WriteAllText(Path.Combine(dir, "thw2adi.ini"), "[Mine]" & vbCrLf & "keep=yes" & vbCrLf)
        Dim all = Names.Concat(SiteNames()).ToArray()
        For Each name In all
            ' Each field gets a value made from its own name, so a key read into the wrong field
            ' shows up as a mismatch.
            SetVariable(name, "v_" & name)
        Next
        ' QSL_str gets Japanese text and is checked on its own, to test that non-ASCII text
        ' survives the round trip.
        QSL_str = "東京 QSL"
        ini_write()

        For Each name In all
            ' Clearing every field first makes sure the asserted values come from the file and not
            ' from memory.
            SetVariable(name, Nothing)
        Next
        ini_read()
        For Each name In all
            If name <> "QSL_str" Then Assert.Equal("v_" & name, GetVariable(name))
        Next
        Assert.Equal("東京 QSL", QSL_str)
        Assert.Equal(ver, get_ver)
        Assert.Equal("", Save_LastNr_zenkai)
        Assert.Equal("yes", GetIni("Mine", "keep", "", strPath & "thw2adi.ini"))
    End Sub

End Class
