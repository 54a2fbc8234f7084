<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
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

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rdoMan1 = New System.Windows.Forms.RadioButton()
        Me.rdoPC1 = New System.Windows.Forms.RadioButton()
        Me.rdoMan2 = New System.Windows.Forms.RadioButton()
        Me.rdoPC2 = New System.Windows.Forms.RadioButton()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.PanelL = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.rdo10 = New System.Windows.Forms.RadioButton()
        Me.rdo6 = New System.Windows.Forms.RadioButton()
        Me.rdo9 = New System.Windows.Forms.RadioButton()
        Me.rdo7 = New System.Windows.Forms.RadioButton()
        Me.rdo8 = New System.Windows.Forms.RadioButton()
        Me.PanelR = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rdo5 = New System.Windows.Forms.RadioButton()
        Me.rdo1 = New System.Windows.Forms.RadioButton()
        Me.rdo4 = New System.Windows.Forms.RadioButton()
        Me.rdo2 = New System.Windows.Forms.RadioButton()
        Me.rdo3 = New System.Windows.Forms.RadioButton()
        Me.btnReplay = New System.Windows.Forms.Button()
        Me.btnBackward = New System.Windows.Forms.Button()
        Me.btnForward = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.BtnRegret = New System.Windows.Forms.Button()
        Me.BoxPos = New System.Windows.Forms.ListBox()
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.DelBtn = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.PanelL.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.PanelR.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(25, 571)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(112, 38)
        Me.btnReset.TabIndex = 0
        Me.btnReset.Text = "清空棋盘"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft YaHei UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        Me.Label1.Location = New System.Drawing.Point(3, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 28)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "我方执黑"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft YaHei UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point)
        Me.Label2.Location = New System.Drawing.Point(959, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 28)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "敌方执白"
        '
        'rdoMan1
        '
        Me.rdoMan1.AutoSize = True
        Me.rdoMan1.Checked = True
        Me.rdoMan1.Location = New System.Drawing.Point(23, 13)
        Me.rdoMan1.Name = "rdoMan1"
        Me.rdoMan1.Size = New System.Drawing.Size(50, 21)
        Me.rdoMan1.TabIndex = 8
        Me.rdoMan1.TabStop = True
        Me.rdoMan1.Text = "人脑"
        Me.rdoMan1.UseVisualStyleBackColor = True
        '
        'rdoPC1
        '
        Me.rdoPC1.AutoSize = True
        Me.rdoPC1.Location = New System.Drawing.Point(23, 51)
        Me.rdoPC1.Name = "rdoPC1"
        Me.rdoPC1.Size = New System.Drawing.Size(50, 21)
        Me.rdoPC1.TabIndex = 9
        Me.rdoPC1.Text = "电脑"
        Me.rdoPC1.UseVisualStyleBackColor = True
        '
        'rdoMan2
        '
        Me.rdoMan2.AutoSize = True
        Me.rdoMan2.Location = New System.Drawing.Point(28, 13)
        Me.rdoMan2.Name = "rdoMan2"
        Me.rdoMan2.Size = New System.Drawing.Size(50, 21)
        Me.rdoMan2.TabIndex = 10
        Me.rdoMan2.Text = "人脑"
        Me.rdoMan2.UseVisualStyleBackColor = True
        '
        'rdoPC2
        '
        Me.rdoPC2.AutoSize = True
        Me.rdoPC2.Checked = True
        Me.rdoPC2.Location = New System.Drawing.Point(28, 51)
        Me.rdoPC2.Name = "rdoPC2"
        Me.rdoPC2.Size = New System.Drawing.Size(50, 21)
        Me.rdoPC2.TabIndex = 11
        Me.rdoPC2.TabStop = True
        Me.rdoPC2.Text = "电脑"
        Me.rdoPC2.UseVisualStyleBackColor = True
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(25, 532)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(112, 33)
        Me.btnStart.TabIndex = 17
        Me.btnStart.Text = "开始战斗"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'PanelL
        '
        Me.PanelL.Controls.Add(Me.GroupBox1)
        Me.PanelL.Controls.Add(Me.rdoMan1)
        Me.PanelL.Controls.Add(Me.rdoPC1)
        Me.PanelL.Location = New System.Drawing.Point(3, 50)
        Me.PanelL.Name = "PanelL"
        Me.PanelL.Size = New System.Drawing.Size(141, 282)
        Me.PanelL.TabIndex = 14
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdo10)
        Me.GroupBox1.Controls.Add(Me.rdo6)
        Me.GroupBox1.Controls.Add(Me.rdo9)
        Me.GroupBox1.Controls.Add(Me.rdo7)
        Me.GroupBox1.Controls.Add(Me.rdo8)
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.Location = New System.Drawing.Point(23, 78)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(96, 160)
        Me.GroupBox1.TabIndex = 21
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Level"
        '
        'rdo10
        '
        Me.rdo10.AutoSize = True
        Me.rdo10.Location = New System.Drawing.Point(6, 128)
        Me.rdo10.Name = "rdo10"
        Me.rdo10.Size = New System.Drawing.Size(62, 21)
        Me.rdo10.TabIndex = 25
        Me.rdo10.Text = "扫地僧"
        Me.rdo10.UseVisualStyleBackColor = True
        '
        'rdo6
        '
        Me.rdo6.AutoSize = True
        Me.rdo6.Checked = True
        Me.rdo6.Location = New System.Drawing.Point(6, 22)
        Me.rdo6.Name = "rdo6"
        Me.rdo6.Size = New System.Drawing.Size(50, 21)
        Me.rdo6.TabIndex = 21
        Me.rdo6.TabStop = True
        Me.rdo6.Text = "雪狐"
        Me.rdo6.UseVisualStyleBackColor = True
        '
        'rdo9
        '
        Me.rdo9.AutoSize = True
        Me.rdo9.Location = New System.Drawing.Point(6, 101)
        Me.rdo9.Name = "rdo9"
        Me.rdo9.Size = New System.Drawing.Size(50, 21)
        Me.rdo9.TabIndex = 23
        Me.rdo9.Text = "乔峰"
        Me.rdo9.UseVisualStyleBackColor = True
        '
        'rdo7
        '
        Me.rdo7.AutoSize = True
        Me.rdo7.Location = New System.Drawing.Point(6, 49)
        Me.rdo7.Name = "rdo7"
        Me.rdo7.Size = New System.Drawing.Size(62, 21)
        Me.rdo7.TabIndex = 24
        Me.rdo7.Text = "木婉清"
        Me.rdo7.UseVisualStyleBackColor = True
        '
        'rdo8
        '
        Me.rdo8.AutoSize = True
        Me.rdo8.Location = New System.Drawing.Point(6, 76)
        Me.rdo8.Name = "rdo8"
        Me.rdo8.Size = New System.Drawing.Size(50, 21)
        Me.rdo8.TabIndex = 22
        Me.rdo8.Text = "虚竹"
        Me.rdo8.UseVisualStyleBackColor = True
        '
        'PanelR
        '
        Me.PanelR.Controls.Add(Me.GroupBox2)
        Me.PanelR.Controls.Add(Me.rdoMan2)
        Me.PanelR.Controls.Add(Me.rdoPC2)
        Me.PanelR.Location = New System.Drawing.Point(959, 50)
        Me.PanelR.Name = "PanelR"
        Me.PanelR.Size = New System.Drawing.Size(144, 282)
        Me.PanelR.TabIndex = 15
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rdo5)
        Me.GroupBox2.Controls.Add(Me.rdo1)
        Me.GroupBox2.Controls.Add(Me.rdo4)
        Me.GroupBox2.Controls.Add(Me.rdo2)
        Me.GroupBox2.Controls.Add(Me.rdo3)
        Me.GroupBox2.Location = New System.Drawing.Point(18, 78)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(94, 160)
        Me.GroupBox2.TabIndex = 22
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Level"
        '
        'rdo5
        '
        Me.rdo5.AutoSize = True
        Me.rdo5.Location = New System.Drawing.Point(6, 128)
        Me.rdo5.Name = "rdo5"
        Me.rdo5.Size = New System.Drawing.Size(62, 21)
        Me.rdo5.TabIndex = 25
        Me.rdo5.Text = "慕容博"
        Me.rdo5.UseVisualStyleBackColor = True
        '
        'rdo1
        '
        Me.rdo1.AutoSize = True
        Me.rdo1.Checked = True
        Me.rdo1.Location = New System.Drawing.Point(6, 22)
        Me.rdo1.Name = "rdo1"
        Me.rdo1.Size = New System.Drawing.Size(62, 21)
        Me.rdo1.TabIndex = 21
        Me.rdo1.TabStop = True
        Me.rdo1.Text = "裘千仞"
        Me.rdo1.UseVisualStyleBackColor = True
        '
        'rdo4
        '
        Me.rdo4.AutoSize = True
        Me.rdo4.Location = New System.Drawing.Point(6, 101)
        Me.rdo4.Name = "rdo4"
        Me.rdo4.Size = New System.Drawing.Size(62, 21)
        Me.rdo4.TabIndex = 23
        Me.rdo4.Text = "游坦之"
        Me.rdo4.UseVisualStyleBackColor = True
        '
        'rdo2
        '
        Me.rdo2.AutoSize = True
        Me.rdo2.Location = New System.Drawing.Point(6, 49)
        Me.rdo2.Name = "rdo2"
        Me.rdo2.Size = New System.Drawing.Size(74, 21)
        Me.rdo2.TabIndex = 24
        Me.rdo2.Text = "南海鳄神"
        Me.rdo2.UseVisualStyleBackColor = True
        '
        'rdo3
        '
        Me.rdo3.AutoSize = True
        Me.rdo3.Location = New System.Drawing.Point(6, 76)
        Me.rdo3.Name = "rdo3"
        Me.rdo3.Size = New System.Drawing.Size(62, 21)
        Me.rdo3.TabIndex = 22
        Me.rdo3.Text = "丁春秋"
        Me.rdo3.UseVisualStyleBackColor = True
        '
        'btnReplay
        '
        Me.btnReplay.Location = New System.Drawing.Point(959, 338)
        Me.btnReplay.Name = "btnReplay"
        Me.btnReplay.Size = New System.Drawing.Size(53, 24)
        Me.btnReplay.TabIndex = 20
        Me.btnReplay.Text = "复盘=====》"
        Me.btnReplay.UseVisualStyleBackColor = True
        '
        'btnBackward
        '
        Me.btnBackward.Location = New System.Drawing.Point(959, 467)
        Me.btnBackward.Name = "btnBackward"
        Me.btnBackward.Size = New System.Drawing.Size(53, 26)
        Me.btnBackward.TabIndex = 21
        Me.btnBackward.Text = "<-----"
        Me.btnBackward.UseVisualStyleBackColor = True
        '
        'btnForward
        '
        Me.btnForward.Location = New System.Drawing.Point(959, 499)
        Me.btnForward.Name = "btnForward"
        Me.btnForward.Size = New System.Drawing.Size(55, 26)
        Me.btnForward.TabIndex = 22
        Me.btnForward.Text = "----->"
        Me.btnForward.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(959, 403)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(53, 27)
        Me.Button1.TabIndex = 23
        Me.Button1.Text = "荐棋"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'BtnRegret
        '
        Me.BtnRegret.Location = New System.Drawing.Point(959, 368)
        Me.BtnRegret.Name = "BtnRegret"
        Me.BtnRegret.Size = New System.Drawing.Size(53, 29)
        Me.BtnRegret.TabIndex = 25
        Me.BtnRegret.Text = "悔棋"
        Me.BtnRegret.UseVisualStyleBackColor = True
        '
        'BoxPos
        '
        Me.BoxPos.FormattingEnabled = True
        Me.BoxPos.ItemHeight = 17
        Me.BoxPos.Location = New System.Drawing.Point(1107, 50)
        Me.BoxPos.Name = "BoxPos"
        Me.BoxPos.Size = New System.Drawing.Size(146, 429)
        Me.BoxPos.TabIndex = 26
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(959, 436)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(53, 25)
        Me.SaveButton.TabIndex = 27
        Me.SaveButton.Text = "保存"
        Me.SaveButton.UseVisualStyleBackColor = True
        '
        'DelBtn
        '
        Me.DelBtn.Location = New System.Drawing.Point(1146, 485)
        Me.DelBtn.Name = "DelBtn"
        Me.DelBtn.Size = New System.Drawing.Size(64, 25)
        Me.DelBtn.TabIndex = 28
        Me.DelBtn.Text = "删除记录"
        Me.DelBtn.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 10000
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1259, 820)
        Me.Controls.Add(Me.DelBtn)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.BoxPos)
        Me.Controls.Add(Me.BtnRegret)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btnForward)
        Me.Controls.Add(Me.btnBackward)
        Me.Controls.Add(Me.btnReplay)
        Me.Controls.Add(Me.PanelR)
        Me.Controls.Add(Me.PanelL)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnReset)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "五子棋大战For 52PoJIe"
        Me.PanelL.ResumeLayout(False)
        Me.PanelL.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PanelR.ResumeLayout(False)
        Me.PanelR.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnReset As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents rdoMan1 As RadioButton
    Friend WithEvents rdoPC1 As RadioButton
    Friend WithEvents rdoMan2 As RadioButton
    Friend WithEvents rdoPC2 As RadioButton
    Friend WithEvents btnStart As Button
    Friend WithEvents PanelL As Panel
    Friend WithEvents PanelR As Panel
    Friend WithEvents btnReplay As Button
    Friend WithEvents rdo1 As RadioButton
    Friend WithEvents rdo3 As RadioButton
    Friend WithEvents rdo5 As RadioButton
    Friend WithEvents rdo2 As RadioButton
    Friend WithEvents rdo4 As RadioButton
    Friend WithEvents rdo10 As RadioButton
    Friend WithEvents rdo7 As RadioButton
    Friend WithEvents rdo9 As RadioButton
    Friend WithEvents rdo8 As RadioButton
    Friend WithEvents rdo6 As RadioButton
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents btnBackward As Button
    Friend WithEvents btnForward As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents BtnRegret As Button
    Friend WithEvents BoxPos As ListBox
    Friend WithEvents SaveButton As Button
    Friend WithEvents DelBtn As Button
    Friend WithEvents Timer1 As Timer
    Friend WithEvents HelpProvider1 As HelpProvider
End Class
