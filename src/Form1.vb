''' <summary>
''' Reads the settings and the logbook on load, shows both, and proposes a range that runs from one
''' past the last stored record number (or 1 if none is stored) up to the record count. The button
''' passes the typed range to adif_output and then shows each site's record count and file name.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ini_read()
        read_hdb_rec()
        show_hdb()
        If hdb_now_last_number = "" Then
            TextBox_start.Text = "1"
        Else
            ' Val gives 0 for text that is not a number, so a stored value of that kind also makes
            ' the range start at 1.
            TextBox_start.Text = (Val(hdb_now_last_number) + 1).ToString
        End If
        TextBox_end.Text = recno.ToString
    End Sub

    ''' <summary>
    ''' Shows the logbook, its record count and the last output.
    ''' </summary>
    Private Sub show_hdb()
        Label_hdb.Text = "HAMLOG: " & hamlog_hdb_dir & "  (" & recno & " レコード)"
        Label_last.Text = "前回出力: " & last_output_day_time & "  " & last_output_start_end
    End Sub

    Private Sub Button_output_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_output.Click
        start_rec = TextBox_start.Text
        end_rec = TextBox_end.Text
        adif_output()
        show_hdb()
        Label_result.Text = "ClubLog: " & output_rec_ClubLog & "  " & out_filename_ClubLog & vbCrLf &
            "eQSL: " & output_rec_eQSL & "  " & out_filename_eQSL & vbCrLf &
            "LoTW: " & output_rec_LoTW & "  " & out_filename_LoTW
    End Sub

End Class
