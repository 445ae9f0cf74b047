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

    'Windows フォーム デザイナーに必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーのために必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstTest = New System.Windows.Forms.ListBox()
        Me.COMMENT = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnSyori = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRetry = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnReport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnFtpTest = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnUpload = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnDownload = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnGetOsVersion = New System.Windows.Forms.ToolStripMenuItem()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnReport = New System.Windows.Forms.Button()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstTest
        '
        Me.lstTest.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lstTest.FormattingEnabled = True
        Me.lstTest.HorizontalScrollbar = True
        Me.lstTest.ItemHeight = 16
        Me.lstTest.Location = New System.Drawing.Point(12, 29)
        Me.lstTest.Name = "lstTest"
        Me.lstTest.Size = New System.Drawing.Size(661, 228)
        Me.lstTest.TabIndex = 0
        '
        'COMMENT
        '
        Me.COMMENT.AutoSize = True
        Me.COMMENT.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.COMMENT.Location = New System.Drawing.Point(152, 274)
        Me.COMMENT.Name = "COMMENT"
        Me.COMMENT.Size = New System.Drawing.Size(0, 15)
        Me.COMMENT.TabIndex = 2
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnSyori, Me.mnFtpTest, Me.mnGetOsVersion})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(6, 2, 0, 0)
        Me.MenuStrip1.Size = New System.Drawing.Size(685, 24)
        Me.MenuStrip1.TabIndex = 5
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnSyori
        '
        Me.mnSyori.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRetry, Me.mnReport})
        Me.mnSyori.Name = "mnSyori"
        Me.mnSyori.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.mnSyori.Size = New System.Drawing.Size(80, 22)
        Me.mnSyori.Text = "処　理　　"
        '
        'mnuRetry
        '
        Me.mnuRetry.Name = "mnuRetry"
        Me.mnuRetry.Size = New System.Drawing.Size(176, 22)
        Me.mnuRetry.Text = "再テスト"
        '
        'mnReport
        '
        Me.mnReport.Name = "mnReport"
        Me.mnReport.Size = New System.Drawing.Size(176, 22)
        Me.mnReport.Text = "検証結果のUpload"
        '
        'mnFtpTest
        '
        Me.mnFtpTest.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnUpload, Me.mnDownload})
        Me.mnFtpTest.Name = "mnFtpTest"
        Me.mnFtpTest.Size = New System.Drawing.Size(183, 22)
        Me.mnFtpTest.Text = "Ftp通信テスト準備・結果確認"
        '
        'mnUpload
        '
        Me.mnUpload.Name = "mnUpload"
        Me.mnUpload.Size = New System.Drawing.Size(311, 22)
        Me.mnUpload.Text = "Ftp通信 ダウンロードテストFile の Upload"
        '
        'mnDownload
        '
        Me.mnDownload.Name = "mnDownload"
        Me.mnDownload.Size = New System.Drawing.Size(311, 22)
        Me.mnDownload.Text = "検証結果 の Download"
        '
        'mnGetOsVersion
        '
        Me.mnGetOsVersion.Name = "mnGetOsVersion"
        Me.mnGetOsVersion.Size = New System.Drawing.Size(145, 22)
        Me.mnGetOsVersion.Text = "OSバージョン情報表示"
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button1.Location = New System.Drawing.Point(14, 263)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(109, 35)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "終了"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnReport
        '
        Me.btnReport.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnReport.Location = New System.Drawing.Point(422, 263)
        Me.btnReport.Name = "btnReport"
        Me.btnReport.Size = New System.Drawing.Size(165, 35)
        Me.btnReport.TabIndex = 6
        Me.btnReport.Text = "検証結果のUpload"
        Me.btnReport.UseVisualStyleBackColor = True
        Me.btnReport.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(685, 308)
        Me.Controls.Add(Me.btnReport)
        Me.Controls.Add(Me.COMMENT)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lstTest)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(680, 340)
        Me.Name = "Form1"
        Me.Text = "オカケンメイト　導入環境検証"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstTest As System.Windows.Forms.ListBox
    Friend WithEvents COMMENT As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnFtpTest As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnUpload As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnDownload As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnSyori As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents mnuRetry As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnReport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnReport As System.Windows.Forms.Button
    Friend WithEvents mnGetOsVersion As System.Windows.Forms.ToolStripMenuItem

End Class
