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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboCOM = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cboBAUD = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtSN = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtKey = New System.Windows.Forms.TextBox
        Me.optKeyB = New System.Windows.Forms.RadioButton
        Me.optKeyA = New System.Windows.Forms.RadioButton
        Me.Label5 = New System.Windows.Forms.Label
        Me.cboBlockNo = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtData = New System.Windows.Forms.TextBox
        Me.btnConnect = New System.Windows.Forms.Button
        Me.btnRequest = New System.Windows.Forms.Button
        Me.btnReadBlock = New System.Windows.Forms.Button
        Me.btnWriteBlock = New System.Windows.Forms.Button
        Me.btnHalt = New System.Windows.Forms.Button
        Me.lbl_Info = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label1.Location = New System.Drawing.Point(32, 56)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 19)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "COM端口:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label2.Location = New System.Drawing.Point(195, 9)
        Me.Label2.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(185, 19)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Mifare One读卡演示"
        '
        'cboCOM
        '
        Me.cboCOM.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cboCOM.FormattingEnabled = True
        Me.cboCOM.Location = New System.Drawing.Point(117, 48)
        Me.cboCOM.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.cboCOM.Name = "cboCOM"
        Me.cboCOM.Size = New System.Drawing.Size(180, 27)
        Me.cboCOM.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label3.Location = New System.Drawing.Point(309, 51)
        Me.Label3.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 19)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "波特率："
        '
        'cboBAUD
        '
        Me.cboBAUD.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cboBAUD.FormattingEnabled = True
        Me.cboBAUD.Location = New System.Drawing.Point(387, 48)
        Me.cboBAUD.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.cboBAUD.Name = "cboBAUD"
        Me.cboBAUD.Size = New System.Drawing.Size(180, 27)
        Me.cboBAUD.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label4.Location = New System.Drawing.Point(32, 95)
        Me.Label4.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(76, 19)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "序列号:"
        '
        'txtSN
        '
        Me.txtSN.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtSN.Location = New System.Drawing.Point(117, 92)
        Me.txtSN.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.txtSN.Name = "txtSN"
        Me.txtSN.Size = New System.Drawing.Size(180, 29)
        Me.txtSN.TabIndex = 7
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtKey)
        Me.GroupBox1.Controls.Add(Me.optKeyB)
        Me.GroupBox1.Controls.Add(Me.optKeyA)
        Me.GroupBox1.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(36, 146)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.GroupBox1.Size = New System.Drawing.Size(531, 87)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "KEY SETTING"
        '
        'txtKey
        '
        Me.txtKey.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtKey.Location = New System.Drawing.Point(196, 26)
        Me.txtKey.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.txtKey.MaxLength = 12
        Me.txtKey.Name = "txtKey"
        Me.txtKey.Size = New System.Drawing.Size(262, 29)
        Me.txtKey.TabIndex = 2
        Me.txtKey.Text = "FFFFFFFFFFFF"
        '
        'optKeyB
        '
        Me.optKeyB.AutoSize = True
        Me.optKeyB.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.optKeyB.Location = New System.Drawing.Point(107, 32)
        Me.optKeyB.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.optKeyB.Name = "optKeyB"
        Me.optKeyB.Size = New System.Drawing.Size(77, 23)
        Me.optKeyB.TabIndex = 1
        Me.optKeyB.TabStop = True
        Me.optKeyB.Text = "KEY B"
        Me.optKeyB.UseVisualStyleBackColor = True
        '
        'optKeyA
        '
        Me.optKeyA.AutoSize = True
        Me.optKeyA.Checked = True
        Me.optKeyA.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.optKeyA.Location = New System.Drawing.Point(21, 32)
        Me.optKeyA.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.optKeyA.Name = "optKeyA"
        Me.optKeyA.Size = New System.Drawing.Size(77, 23)
        Me.optKeyA.TabIndex = 0
        Me.optKeyA.TabStop = True
        Me.optKeyA.Text = "KEY A"
        Me.optKeyA.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label5.Location = New System.Drawing.Point(32, 255)
        Me.Label5.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(47, 19)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "块："
        '
        'cboBlockNo
        '
        Me.cboBlockNo.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.cboBlockNo.FormattingEnabled = True
        Me.cboBlockNo.Location = New System.Drawing.Point(91, 252)
        Me.cboBlockNo.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.cboBlockNo.Name = "cboBlockNo"
        Me.cboBlockNo.Size = New System.Drawing.Size(129, 27)
        Me.cboBlockNo.TabIndex = 10
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Label6.Location = New System.Drawing.Point(32, 295)
        Me.Label6.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(66, 19)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "数据："
        '
        'txtData
        '
        Me.txtData.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.txtData.Location = New System.Drawing.Point(91, 289)
        Me.txtData.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.txtData.Name = "txtData"
        Me.txtData.Size = New System.Drawing.Size(462, 29)
        Me.txtData.TabIndex = 12
        '
        'btnConnect
        '
        Me.btnConnect.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnConnect.Location = New System.Drawing.Point(423, 92)
        Me.btnConnect.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(144, 29)
        Me.btnConnect.TabIndex = 13
        Me.btnConnect.Text = "端口连接"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'btnRequest
        '
        Me.btnRequest.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnRequest.Location = New System.Drawing.Point(36, 340)
        Me.btnRequest.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.btnRequest.Name = "btnRequest"
        Me.btnRequest.Size = New System.Drawing.Size(98, 35)
        Me.btnRequest.TabIndex = 14
        Me.btnRequest.Text = "寻卡"
        Me.btnRequest.UseVisualStyleBackColor = True
        '
        'btnReadBlock
        '
        Me.btnReadBlock.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnReadBlock.Location = New System.Drawing.Point(175, 340)
        Me.btnReadBlock.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.btnReadBlock.Name = "btnReadBlock"
        Me.btnReadBlock.Size = New System.Drawing.Size(97, 35)
        Me.btnReadBlock.TabIndex = 15
        Me.btnReadBlock.Text = "读块"
        Me.btnReadBlock.UseVisualStyleBackColor = True
        '
        'btnWriteBlock
        '
        Me.btnWriteBlock.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnWriteBlock.Location = New System.Drawing.Point(297, 340)
        Me.btnWriteBlock.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.btnWriteBlock.Name = "btnWriteBlock"
        Me.btnWriteBlock.Size = New System.Drawing.Size(97, 35)
        Me.btnWriteBlock.TabIndex = 16
        Me.btnWriteBlock.Text = "写块"
        Me.btnWriteBlock.UseVisualStyleBackColor = True
        '
        'btnHalt
        '
        Me.btnHalt.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnHalt.Location = New System.Drawing.Point(431, 340)
        Me.btnHalt.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.btnHalt.Name = "btnHalt"
        Me.btnHalt.Size = New System.Drawing.Size(101, 35)
        Me.btnHalt.TabIndex = 17
        Me.btnHalt.Text = "卡休眠"
        Me.btnHalt.UseVisualStyleBackColor = True
        '
        'lbl_Info
        '
        Me.lbl_Info.AutoSize = True
        Me.lbl_Info.Location = New System.Drawing.Point(32, 401)
        Me.lbl_Info.Name = "lbl_Info"
        Me.lbl_Info.Size = New System.Drawing.Size(0, 21)
        Me.lbl_Info.TabIndex = 18
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(11.0!, 21.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(596, 449)
        Me.Controls.Add(Me.lbl_Info)
        Me.Controls.Add(Me.btnHalt)
        Me.Controls.Add(Me.btnWriteBlock)
        Me.Controls.Add(Me.btnReadBlock)
        Me.Controls.Add(Me.btnRequest)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.txtData)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cboBlockNo)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtSN)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cboBAUD)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cboCOM)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("宋体", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.Name = "Form1"
        Me.Text = "Mifare One读卡演示软件"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboCOM As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboBAUD As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtSN As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optKeyA As System.Windows.Forms.RadioButton
    Friend WithEvents optKeyB As System.Windows.Forms.RadioButton
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cboBlockNo As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtData As System.Windows.Forms.TextBox
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnRequest As System.Windows.Forms.Button
    Friend WithEvents btnReadBlock As System.Windows.Forms.Button
    Friend WithEvents btnWriteBlock As System.Windows.Forms.Button
    Friend WithEvents btnHalt As System.Windows.Forms.Button
    Friend WithEvents lbl_Info As System.Windows.Forms.Label

End Class
