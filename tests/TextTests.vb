''' <summary>
''' Checks the helpers that count call lines in a file and that measure, pad and cut strings by
''' Shift-JIS byte length.
''' </summary>
Public Class TextTests

    <Fact>
    Sub Count_adif_counts_lines_with_lower_case_call_tags()
        Dim dir = NewStrPath()
        fileName1 = Path.Combine(dir, "a.adi")
        ' The first line holds two lower-case call tags but counts once, and the upper-case <CALL:
        ' line is not counted, which gives 2.
        File.WriteAllText(fileName1, "<call:6>JA1ABC <call:4>W1AW" & vbCrLf & "<EOR>" & vbCrLf &
                                     "<CALL:4>W1AW" & vbCrLf & "<call:5>JT1AB" & vbCrLf)
        count_adif_sub()
        Assert.Equal(2, CallRecordCount)

        File.WriteAllText(fileName1, "")
        count_adif_sub()
        Assert.Equal(0, CallRecordCount)
    End Sub

    <Fact>
    Sub Shift_jis_lengths_pad_and_cut()
        ' LenB counts one byte per ASCII character and two per kanji. So 東京 fills 4 of 8 bytes and
        ' gets four spaces of padding, and null or empty input becomes ---- padded to the width.
        Assert.Equal(3, LenB("JA1"))
        Assert.Equal(4, LenB("東京"))
        Assert.Equal("東京    ", fStrCut("東京", 8))
        Assert.Equal("JA1", fStrCut("JA1ABC", 3))
        Assert.Equal("---- ", fStrCut(Nothing, 5))
        Assert.Equal("----   ", fStrCut("", 7))
    End Sub

    <Fact>
    Sub Null_cut_keeps_text_before_the_nul()
        Assert.Equal("ABC", fNullCut("ABC" & vbNullChar & "xx"))
        Assert.Equal("ABC", fNullCut("ABC"))
    End Sub

End Class
