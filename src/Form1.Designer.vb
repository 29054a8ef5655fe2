<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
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

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.ButtonRead = New System.Windows.Forms.Button()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.TrackBarPitch = New System.Windows.Forms.TrackBar()
        Me.TrackBarRate = New System.Windows.Forms.TrackBar()
        Me.LabelPitch = New System.Windows.Forms.Label()
        Me.LabelRate = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.LabelStatus = New System.Windows.Forms.Label()
        CType(Me.TrackBarPitch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBarRate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(12, 160)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(398, 149)
        Me.TextBox1.TabIndex = 0
        '
        'ButtonRead
        '
        Me.ButtonRead.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ButtonRead.Location = New System.Drawing.Point(416, 261)
        Me.ButtonRead.Name = "ButtonRead"
        Me.ButtonRead.Size = New System.Drawing.Size(107, 48)
        Me.ButtonRead.TabIndex = 2
        Me.ButtonRead.Text = "読み上げ"
        Me.ButtonRead.UseVisualStyleBackColor = True
        '
        'ButtonSave
        '
        Me.ButtonSave.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ButtonSave.Location = New System.Drawing.Point(613, 261)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(125, 48)
        Me.ButtonSave.TabIndex = 3
        Me.ButtonSave.Text = "音声保存"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'TrackBarPitch
        '
        Me.TrackBarPitch.LargeChange = 1
        Me.TrackBarPitch.Location = New System.Drawing.Point(141, 26)
        Me.TrackBarPitch.Name = "TrackBarPitch"
        Me.TrackBarPitch.Size = New System.Drawing.Size(257, 45)
        Me.TrackBarPitch.TabIndex = 4
        '
        'TrackBarRate
        '
        Me.TrackBarRate.LargeChange = 1
        Me.TrackBarRate.Location = New System.Drawing.Point(141, 91)
        Me.TrackBarRate.Name = "TrackBarRate"
        Me.TrackBarRate.Size = New System.Drawing.Size(257, 45)
        Me.TrackBarRate.TabIndex = 5
        '
        'LabelPitch
        '
        Me.LabelPitch.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelPitch.Location = New System.Drawing.Point(15, 26)
        Me.LabelPitch.Name = "LabelPitch"
        Me.LabelPitch.Size = New System.Drawing.Size(120, 24)
        Me.LabelPitch.TabIndex = 6
        Me.LabelPitch.Text = "ピッチ"
        '
        'LabelRate
        '
        Me.LabelRate.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelRate.Location = New System.Drawing.Point(15, 91)
        Me.LabelRate.Name = "LabelRate"
        Me.LabelRate.Size = New System.Drawing.Size(120, 24)
        Me.LabelRate.TabIndex = 7
        Me.LabelRate.Text = "テンポ"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Button2)
        Me.GroupBox1.Controls.Add(Me.Button1)
        Me.GroupBox1.Controls.Add(Me.Panel1)
        Me.GroupBox1.Controls.Add(Me.LabelRate)
        Me.GroupBox1.Controls.Add(Me.LabelPitch)
        Me.GroupBox1.Controls.Add(Me.TrackBarRate)
        Me.GroupBox1.Controls.Add(Me.TrackBarPitch)
        Me.GroupBox1.Cursor = System.Windows.Forms.Cursors.Default
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(587, 142)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "音声設定"
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button2.Location = New System.Drawing.Point(447, 84)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(105, 38)
        Me.Button2.TabIndex = 10
        Me.Button2.Text = "設定読込"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button1.Location = New System.Drawing.Point(447, 26)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(105, 35)
        Me.Button1.TabIndex = 9
        Me.Button1.Text = "設定保存"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Panel1.Location = New System.Drawing.Point(7, 77)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(391, 2)
        Me.Panel1.TabIndex = 8
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button3.Location = New System.Drawing.Point(529, 261)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(55, 48)
        Me.Button3.TabIndex = 9
        Me.Button3.Text = "停止"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button4.Location = New System.Drawing.Point(613, 106)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(125, 48)
        Me.Button4.TabIndex = 10
        Me.Button4.Text = "一括音声化"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'LabelStatus
        '
        Me.LabelStatus.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.LabelStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelStatus.Font = New System.Drawing.Font("メイリオ", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelStatus.ForeColor = System.Drawing.Color.White
        Me.LabelStatus.Location = New System.Drawing.Point(416, 163)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(322, 64)
        Me.LabelStatus.TabIndex = 11
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(750, 316)
        Me.Controls.Add(Me.LabelStatus)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonRead)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "判太よみあげん"
        CType(Me.TrackBarPitch, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBarRate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents ButtonRead As Button
    Friend WithEvents ButtonSave As Button
    Friend WithEvents TrackBarPitch As TrackBar
    Friend WithEvents TrackBarRate As TrackBar
    Friend WithEvents LabelPitch As Label
    Friend WithEvents LabelRate As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Button2 As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents LabelStatus As Label
End Class
