<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateGearForm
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

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateGearForm))
        Me.TextBox_extrude = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New TeldaNor.LabelEx()
        Me.Label8 = New TeldaNor.LabelEx()
        Me.Label7 = New TeldaNor.LabelEx()
        Me.Label6 = New TeldaNor.LabelEx()
        Me.Label1 = New TeldaNor.LabelEx()
        Me.TextBox_z = New System.Windows.Forms.TextBox()
        Me.ComboBox_m = New System.Windows.Forms.ComboBox()
        Me.TextBox_a = New System.Windows.Forms.TextBox()
        Me.TextBox_Base = New TeldaNor.LabelEx()
        Me.TextBox_pitch = New TeldaNor.LabelEx()
        Me.Label10 = New TeldaNor.LabelEx()
        Me.Label9 = New TeldaNor.LabelEx()
        Me.Label5 = New TeldaNor.LabelEx()
        Me.Label2 = New TeldaNor.LabelEx()
        Me.Label4 = New TeldaNor.LabelEx()
        Me.CheckBox_extrude = New TeldaNor.CheckBoxEx()
        Me.Button2 = New TeldaNor.ButtonEx()
        Me.Button1 = New TeldaNor.ButtonEx()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBox_extrude
        '
        Me.TextBox_extrude.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox_extrude.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox_extrude.Location = New System.Drawing.Point(457, 199)
        Me.TextBox_extrude.Name = "TextBox_extrude"
        Me.TextBox_extrude.Size = New System.Drawing.Size(71, 25)
        Me.TextBox_extrude.TabIndex = 2
        Me.TextBox_extrude.Text = "20"
        Me.TextBox_extrude.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(292, 222)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.TextBox_z)
        Me.GroupBox1.Controls.Add(Me.ComboBox_m)
        Me.GroupBox1.Controls.Add(Me.TextBox_a)
        Me.GroupBox1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(311, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(261, 118)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "パラメータ"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.SystemColors.Control
        Me.Label12.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label12.Location = New System.Drawing.Point(223, 22)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(30, 17)
        Me.Label12.TabIndex = 85
        Me.Label12.Text = "mm"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.SystemColors.Control
        Me.Label8.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.Location = New System.Drawing.Point(16, 83)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(48, 17)
        Me.Label8.TabIndex = 84
        Me.Label8.Text = "歯数(z)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.Location = New System.Drawing.Point(16, 52)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(63, 17)
        Me.Label7.TabIndex = 83
        Me.Label7.Text = "圧力角(α)"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.Location = New System.Drawing.Point(16, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(75, 17)
        Me.Label6.TabIndex = 82
        Me.Label6.Text = "モジュール(m)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(223, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 17)
        Me.Label1.TabIndex = 81
        Me.Label1.Text = "deg"
        '
        'TextBox_z
        '
        Me.TextBox_z.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox_z.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox_z.Location = New System.Drawing.Point(123, 81)
        Me.TextBox_z.Name = "TextBox_z"
        Me.TextBox_z.Size = New System.Drawing.Size(94, 25)
        Me.TextBox_z.TabIndex = 2
        Me.TextBox_z.Text = "20"
        Me.TextBox_z.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ComboBox_m
        '
        Me.ComboBox_m.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_m.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ComboBox_m.FormattingEnabled = True
        Me.ComboBox_m.Items.AddRange(New Object() {"0.1", "0.2", "0.3", "0.4", "0.5", "0.6", "0.8", "1", "1.25", "1.5", "2", "2.5", "3", "4", "5", "6", "8", "10", "12", "16", "20", "25", "32", "40", "50"})
        Me.ComboBox_m.Location = New System.Drawing.Point(123, 19)
        Me.ComboBox_m.Name = "ComboBox_m"
        Me.ComboBox_m.Size = New System.Drawing.Size(94, 25)
        Me.ComboBox_m.TabIndex = 0
        '
        'TextBox_a
        '
        Me.TextBox_a.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox_a.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox_a.Location = New System.Drawing.Point(123, 50)
        Me.TextBox_a.Name = "TextBox_a"
        Me.TextBox_a.Size = New System.Drawing.Size(94, 25)
        Me.TextBox_a.TabIndex = 1
        Me.TextBox_a.Text = "20"
        Me.TextBox_a.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBox_Base
        '
        Me.TextBox_Base.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox_Base.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox_Base.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.TextBox_Base.Location = New System.Drawing.Point(438, 169)
        Me.TextBox_Base.Name = "TextBox_Base"
        Me.TextBox_Base.Size = New System.Drawing.Size(91, 17)
        Me.TextBox_Base.TabIndex = 82
        Me.TextBox_Base.Text = "18.223854"
        Me.TextBox_Base.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox_pitch
        '
        Me.TextBox_pitch.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox_pitch.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TextBox_pitch.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.TextBox_pitch.Location = New System.Drawing.Point(438, 138)
        Me.TextBox_pitch.Name = "TextBox_pitch"
        Me.TextBox_pitch.Size = New System.Drawing.Size(91, 17)
        Me.TextBox_pitch.TabIndex = 81
        Me.TextBox_pitch.Text = "20"
        Me.TextBox_pitch.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.SystemColors.Control
        Me.Label10.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label10.Location = New System.Drawing.Point(331, 169)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(97, 17)
        Me.Label10.TabIndex = 79
        Me.Label10.Text = "基礎円直径(db)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.SystemColors.Control
        Me.Label9.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label9.Location = New System.Drawing.Point(331, 138)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(91, 17)
        Me.Label9.TabIndex = 78
        Me.Label9.Text = "ピッチ円直径(d)"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label5.Location = New System.Drawing.Point(535, 169)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(30, 17)
        Me.Label5.TabIndex = 74
        Me.Label5.Text = "mm"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.Label2.Location = New System.Drawing.Point(535, 138)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(30, 17)
        Me.Label2.TabIndex = 73
        Me.Label2.Text = "mm"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(534, 201)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(30, 17)
        Me.Label4.TabIndex = 71
        Me.Label4.Text = "mm"
        '
        'CheckBox_extrude
        '
        Me.CheckBox_extrude.AutoSize = True
        Me.CheckBox_extrude.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CheckBox_extrude.Location = New System.Drawing.Point(376, 200)
        Me.CheckBox_extrude.Name = "CheckBox_extrude"
        Me.CheckBox_extrude.Size = New System.Drawing.Size(71, 21)
        Me.CheckBox_extrude.TabIndex = 1
        Me.CheckBox_extrude.Text = "押し出し"
        Me.CheckBox_extrude.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button2.Location = New System.Drawing.Point(360, 239)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(100, 30)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "実行"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button1.Location = New System.Drawing.Point(472, 239)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 30)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "閉じる"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'CreateGearForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(588, 281)
        Me.Controls.Add(Me.TextBox_Base)
        Me.Controls.Add(Me.TextBox_pitch)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBox_extrude)
        Me.Controls.Add(Me.CheckBox_extrude)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CreateGearForm"
        Me.ShowIcon = False
        Me.Text = "標準平歯車作成ツール"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox_extrude As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox_z As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox_m As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox_a As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As TeldaNor.ButtonEx
    Friend WithEvents Button1 As TeldaNor.ButtonEx
    Friend WithEvents CheckBox_extrude As TeldaNor.CheckBoxEx
    Friend WithEvents Label4 As TeldaNor.LabelEx
    Friend WithEvents Label2 As TeldaNor.LabelEx
    Friend WithEvents Label5 As TeldaNor.LabelEx
    Friend WithEvents Label9 As TeldaNor.LabelEx
    Friend WithEvents Label10 As TeldaNor.LabelEx
    Friend WithEvents Label8 As TeldaNor.LabelEx
    Friend WithEvents Label7 As TeldaNor.LabelEx
    Friend WithEvents Label6 As TeldaNor.LabelEx
    Friend WithEvents Label1 As TeldaNor.LabelEx
    Friend WithEvents TextBox_pitch As TeldaNor.LabelEx
    Friend WithEvents TextBox_Base As TeldaNor.LabelEx
    Friend WithEvents Label12 As TeldaNor.LabelEx
End Class
