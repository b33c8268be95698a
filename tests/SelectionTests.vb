''' <summary>
''' Tests the JA/DX classification and, through reflection, each site's select routine, so one set
''' of cases covers ClubLog, eQSL and LoTW alike.
''' </summary>
Public Class SelectionTests

    <Fact>
    Sub Japanese_calls_are_ja()
        ' JA and 7K prefixes both count as Japanese, while JT1AB counts as dx even though it
        ' starts with J.
        For Each c In {"JA1ABC", "7K3XYZ"}
            calls_chk = c
            check_JA_DX_sub()
            Assert.Equal("ja", ja_dx_chk)
        Next
        calls_chk = "JT1AB"
        check_JA_DX_sub()
        Assert.Equal("dx", ja_dx_chk)
    End Sub

    ''' <summary>
    ''' Runs select_(site) on one record with the site's JA/DX setting and the modes turned on, as
    ''' the run does, and tells whether Write_adif would write the record for that site.
    ''' </summary>
    Private Shared Function Selected(ByVal site As String, ByVal jadx As String, ByVal calls As String, ByVal recordMode As String, ByVal modesOn As String) As Boolean
        ' Each mode switch is set explicitly to 1 or 0, so no value left by an earlier case can
        ' leak in. modesOn is a comma list such as "cw,fm".
        For Each m In {"ssb", "cw", "fm", "rtty", "psk", "digi"}
            SetVariable(site & "_mode_" & m, If(modesOn.Split(","c).Contains(m), "1", "0"))
        Next
        SetVariable(site & "_adif_out_ja_dx", jadx)
        ' The select routines only ever set these flags to 1, never back to 0, so they are cleared
        ' before each call or a pass from an earlier case would carry over.
        For Each flag In {"_out_jadx_flag", "_out_mode_flag", "_out_put_flag"}
            SetVariable(site & flag, 0)
        Next
        calls_chk = calls
        check_JA_DX_sub()
        Mode = recordMode
        ' Finds the module by name under the thw2adi namespace in the program's assembly and
        ' invokes its shared select_ method with no arguments.
        GetType(Module1).Assembly.GetType("thw2adi." & site).GetMethod("select_" & site).Invoke(Nothing, Nothing)
        Return GetVariable(site & "_out_put_flag") = 1
    End Function

    <Theory>
    <InlineData("ClubLog")>
    <InlineData("eQSL")>
    <InlineData("LoTW")>
    Sub Site_filters_by_ja_dx_setting(ByVal site As String)
        Assert.True(Selected(site, "ja", "JA1ABC", "CW", "cw"))
        Assert.False(Selected(site, "ja", "W1AW", "CW", "cw"))
        Assert.True(Selected(site, "dx", "W1AW", "CW", "cw"))
        Assert.False(Selected(site, "dx", "7K3XYZ", "CW", "cw"))
        ' An empty setting is neither ja nor dx, so every callsign passes.
        Assert.True(Selected(site, "", "W1AW", "CW", "cw"))
        Assert.True(Selected(site, "", "JA1ABC", "CW", "cw"))
    End Sub

    <Theory>
    <InlineData("ClubLog")>
    <InlineData("eQSL")>
    <InlineData("LoTW")>
    Sub Site_filters_by_mode_settings(ByVal site As String)
        Assert.True(Selected(site, "", "JA1ABC", "SSB", "ssb"))
        Assert.False(Selected(site, "", "JA1ABC", "SSB", "cw,fm,rtty,psk,digi"))
        Assert.True(Selected(site, "", "JA1ABC", "FM", "fm"))
        Assert.True(Selected(site, "", "JA1ABC", "RTTY", "rtty"))
        ' PSK31 matches the PSK test by substring, so the psk switch decides and digi does not
        ' apply. FT8 matches no named mode and falls through to digi.
        Assert.True(Selected(site, "", "JA1ABC", "PSK31", "psk"))
        Assert.False(Selected(site, "", "JA1ABC", "PSK31", "digi"))
        Assert.True(Selected(site, "", "JA1ABC", "FT8", "digi"))
        Assert.False(Selected(site, "", "JA1ABC", "FT8", "ssb,cw,fm,rtty,psk"))
    End Sub

End Class
