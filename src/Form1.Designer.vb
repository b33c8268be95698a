<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label_hdb = New System.Windows.Forms.Label()
        Me.Label_last = New System.Windows.Forms.Label()
        Me.Label_start = New System.Windows.Forms.Label()
        Me.TextBox_start = New System.Windows.Forms.TextBox()
        Me.Label_end = New System.Windows.Forms.Label()
        Me.TextBox_end = New System.Windows.Forms.TextBox()
        Me.Button_output = New System.Windows.Forms.Button()
        Me.Label_result = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label_hdb
        '
        Me.Label_hdb.AutoSize = True
        Me.Label_hdb.Location = New System.Drawing.Point(12, 12)
        Me.Label_hdb.Name = "Label_hdb"
        '
        'Label_last
        '
        Me.Label_last.AutoSize = True
        Me.Label_last.Location = New System.Drawing.Point(12, 36)
        Me.Label_last.Name = "Label_last"
        '
        'Label_start
        '
        Me.Label_start.AutoSize = True
        Me.Label_start.Location = New System.Drawing.Point(12, 66)
        Me.Label_start.Name = "Label_start"
        Me.Label_start.Text = "開始レコード"
        '
        'TextBox_start
        '
        Me.TextBox_start.Location = New System.Drawing.Point(100, 63)
        Me.TextBox_start.Name = "TextBox_start"
        Me.TextBox_start.Size = New System.Drawing.Size(80, 19)
        '
        'Label_end
        '
        Me.Label_end.AutoSize = True
        Me.Label_end.Location = New System.Drawing.Point(200, 66)
        Me.Label_end.Name = "Label_end"
        Me.Label_end.Text = "終了レコード"
        '
        'TextBox_end
        '
        Me.TextBox_end.Location = New System.Drawing.Point(288, 63)
        Me.TextBox_end.Name = "TextBox_end"
        Me.TextBox_end.Size = New System.Drawing.Size(80, 19)
        '
        'Button_output
        '
        Me.Button_output.Location = New System.Drawing.Point(384, 60)
        Me.Button_output.Name = "Button_output"
        Me.Button_output.Size = New System.Drawing.Size(100, 25)
        Me.Button_output.Text = "ADIF出力"
        '
        'Label_result
        '
        Me.Label_result.AutoSize = True
        Me.Label_result.Location = New System.Drawing.Point(12, 100)
        Me.Label_result.Name = "Label_result"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 180)
        Me.Controls.Add(Me.Label_hdb)
        Me.Controls.Add(Me.Label_last)
        Me.Controls.Add(Me.Label_start)
        Me.Controls.Add(Me.TextBox_start)
        Me.Controls.Add(Me.Label_end)
        Me.Controls.Add(Me.TextBox_end)
        Me.Controls.Add(Me.Button_output)
        Me.Controls.Add(Me.Label_result)
        Me.Name = "Form1"
        Me.Text = "thw2adi"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label_hdb As System.Windows.Forms.Label
    Friend WithEvents Label_last As System.Windows.Forms.Label
    Friend WithEvents Label_start As System.Windows.Forms.Label
    Friend WithEvents TextBox_start As System.Windows.Forms.TextBox
    Friend WithEvents Label_end As System.Windows.Forms.Label
    Friend WithEvents TextBox_end As System.Windows.Forms.TextBox
    Friend WithEvents Button_output As System.Windows.Forms.Button
    Friend WithEvents Label_result As System.Windows.Forms.Label
End Class
