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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FileListBox = New System.Windows.Forms.CheckedListBox()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.StartButton = New System.Windows.Forms.Button()
        Me.ClearButton = New System.Windows.Forms.Button()
        Me.Converter = New System.ComponentModel.BackgroundWorker()
        Me.OptionsPanel = New System.Windows.Forms.Panel()
        Me.TraditionalRadio = New System.Windows.Forms.RadioButton()
        Me.SimplifiedRadio = New System.Windows.Forms.RadioButton()
        Me.NoChangeRadio = New System.Windows.Forms.RadioButton()
        Me.OptionsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'FileListBox
        '
        Me.FileListBox.AllowDrop = True
        Me.FileListBox.FormattingEnabled = True
        Me.FileListBox.HorizontalScrollbar = True
        Me.FileListBox.Location = New System.Drawing.Point(12, 12)
        Me.FileListBox.Name = "FileListBox"
        Me.FileListBox.Size = New System.Drawing.Size(480, 276)
        Me.FileListBox.TabIndex = 0
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(12, 354)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(480, 13)
        Me.ProgressBar.TabIndex = 1
        '
        'StartButton
        '
        Me.StartButton.Location = New System.Drawing.Point(12, 318)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(100, 30)
        Me.StartButton.TabIndex = 2
        Me.StartButton.Text = "変換"
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'ClearButton
        '
        Me.ClearButton.Location = New System.Drawing.Point(392, 294)
        Me.ClearButton.Name = "ClearButton"
        Me.ClearButton.Size = New System.Drawing.Size(100, 30)
        Me.ClearButton.TabIndex = 3
        Me.ClearButton.Text = "リスト初期化"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'Converter
        '
        Me.Converter.WorkerReportsProgress = True
        Me.Converter.WorkerSupportsCancellation = True
        '
        'OptionsPanel
        '
        Me.OptionsPanel.Controls.Add(Me.TraditionalRadio)
        Me.OptionsPanel.Controls.Add(Me.SimplifiedRadio)
        Me.OptionsPanel.Controls.Add(Me.NoChangeRadio)
        Me.OptionsPanel.Location = New System.Drawing.Point(134, 294)
        Me.OptionsPanel.Name = "OptionsPanel"
        Me.OptionsPanel.Size = New System.Drawing.Size(230, 54)
        Me.OptionsPanel.TabIndex = 4
        '
        'TraditionalRadio
        '
        Me.TraditionalRadio.AutoSize = True
        Me.TraditionalRadio.Location = New System.Drawing.Point(0, 31)
        Me.TraditionalRadio.Name = "TraditionalRadio"
        Me.TraditionalRadio.Size = New System.Drawing.Size(155, 16)
        Me.TraditionalRadio.TabIndex = 2
        Me.TraditionalRadio.TabStop = True
        Me.TraditionalRadio.Text = "UnicodeChineseTradList"
        Me.TraditionalRadio.UseVisualStyleBackColor = True
        '
        'SimplifiedRadio
        '
        Me.SimplifiedRadio.AutoSize = True
        Me.SimplifiedRadio.Location = New System.Drawing.Point(0, 3)
        Me.SimplifiedRadio.Name = "SimplifiedRadio"
        Me.SimplifiedRadio.Size = New System.Drawing.Size(155, 16)
        Me.SimplifiedRadio.TabIndex = 1
        Me.SimplifiedRadio.Text = "UnicodeChineseSimpleList"
        Me.SimplifiedRadio.UseVisualStyleBackColor = True
        '
        'NoChangeRadio
        '
        Me.NoChangeRadio.AutoSize = True
        Me.NoChangeRadio.Checked = True
        Me.NoChangeRadio.Location = New System.Drawing.Point(168, 3)
        Me.NoChangeRadio.Name = "NoChangeRadio"
        Me.NoChangeRadio.Size = New System.Drawing.Size(59, 16)
        Me.NoChangeRadio.TabIndex = 0
        Me.NoChangeRadio.TabStop = True
        Me.NoChangeRadio.Text = "Auto"
        Me.NoChangeRadio.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(504, 372)
        Me.Controls.Add(Me.OptionsPanel)
        Me.Controls.Add(Me.ClearButton)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.FileListBox)
        Me.DoubleBuffered = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(520, 410)
        Me.MinimumSize = New System.Drawing.Size(520, 410)
        Me.Name = "Form1"
        Me.Text = "Unicode表記 JIS漢字 → 簡体、繁体"
        Me.OptionsPanel.ResumeLayout(False)
        Me.OptionsPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FileListBox As System.Windows.Forms.CheckedListBox
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents Converter As System.ComponentModel.BackgroundWorker
    Friend WithEvents OptionsPanel As System.Windows.Forms.Panel
    Friend WithEvents TraditionalRadio As System.Windows.Forms.RadioButton
    Friend WithEvents SimplifiedRadio As System.Windows.Forms.RadioButton
    Friend WithEvents NoChangeRadio As System.Windows.Forms.RadioButton

End Class
