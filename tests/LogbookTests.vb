''' <summary>
''' Checks that read_hdb_rec counts six records in the sample logbook and zero for a missing file.
''' </summary>
Public Class LogbookTests

    <Fact>
    Sub Record_count_of_the_logbook()
        hamlog_hdb_dir = SampleLogbook()
        read_hdb_rec()
        Assert.Equal(6L, recno)

        hamlog_hdb_dir = Path.Combine(NewStrPath(), "missing.hdb")
        read_hdb_rec()
        Assert.Equal(0L, recno)
    End Sub

End Class
