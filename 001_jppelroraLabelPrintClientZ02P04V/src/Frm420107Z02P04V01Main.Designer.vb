<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm420107Z02P04V01Main
    Inherits jp.pelrora.LabelPrintClient.Z01I01V01.Forms.BaseSubForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm420107Z02P04V01Main))
        Me.txtMemberID = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.EditText()
        Me.LabelEx1 = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx()
        Me.btnNinsho = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton()
        Me.btnCancel = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton()
        Me.txtPCID = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.EditText()
        Me.txtPassword = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.EditText()
        Me.LabelEx2 = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx()
        Me.LabelEx3 = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx()
        Me.LabelEx4 = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        CType(Me.txtMemberID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LabelEx1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnNinsho, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPCID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LabelEx2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LabelEx3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LabelEx4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtMemberID
        '
        Me.txtMemberID.AllowSpace = False
        Me.txtMemberID.BackColor = System.Drawing.Color.White
        Me.txtMemberID.BgColor = System.Drawing.Color.White
        Me.txtMemberID.CanCustomilze = True
        Me.txtMemberID.FocusColor = System.Drawing.Color.LightBlue
        Me.txtMemberID.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtMemberID.Format = Nothing
        Me.txtMemberID.Group = Nothing
        Me.txtMemberID.GuideText = Nothing
        Me.txtMemberID.HighLightText = True
        Me.txtMemberID.IsRequired = False
        Me.txtMemberID.LinkLabelControl = Nothing
        Me.txtMemberID.Location = New System.Drawing.Point(162, 120)
        Me.txtMemberID.Name = "txtMemberID"
        Me.txtMemberID.Size = New System.Drawing.Size(414, 26)
        Me.txtMemberID.TabIndex = 0
        Me.txtMemberID.Value = ""
        '
        'LabelEx1
        '
        Me.LabelEx1.AutoSize = True
        Me.LabelEx1.Font = New System.Drawing.Font("MS UI Gothic", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelEx1.Group = Nothing
        Me.LabelEx1.GuideText = Nothing
        Me.LabelEx1.Location = New System.Drawing.Point(12, 70)
        Me.LabelEx1.Name = "LabelEx1"
        Me.LabelEx1.Size = New System.Drawing.Size(296, 27)
        Me.LabelEx1.TabIndex = 2
        Me.LabelEx1.Text = "ゆうプリR　会員認証処理"
        Me.LabelEx1.Value = "ゆうプリR　会員認証処理"
        '
        'btnNinsho
        '
        Me.btnNinsho.Assembly = ""
        Me.btnNinsho.CanCustomilze = True
        Me.btnNinsho.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnNinsho.Group = Nothing
        Me.btnNinsho.GuideText = Nothing
        Me.btnNinsho.Location = New System.Drawing.Point(417, 296)
        Me.btnNinsho.Method = ""
        Me.btnNinsho.Name = "btnNinsho"
        Me.btnNinsho.Parameter = ""
        Me.btnNinsho.Size = New System.Drawing.Size(124, 43)
        Me.btnNinsho.TabIndex = 3
        Me.btnNinsho.Text = "認証"
        Me.btnNinsho.UseVisualStyleBackColor = True
        Me.btnNinsho.Value = Nothing
        '
        'btnCancel
        '
        Me.btnCancel.Assembly = ""
        Me.btnCancel.CanCustomilze = True
        Me.btnCancel.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCancel.Group = Nothing
        Me.btnCancel.GuideText = Nothing
        Me.btnCancel.Location = New System.Drawing.Point(547, 296)
        Me.btnCancel.Method = ""
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Parameter = ""
        Me.btnCancel.Size = New System.Drawing.Size(109, 43)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.Value = Nothing
        '
        'txtPCID
        '
        Me.txtPCID.AllowSpace = False
        Me.txtPCID.BackColor = System.Drawing.Color.White
        Me.txtPCID.BgColor = System.Drawing.Color.White
        Me.txtPCID.CanCustomilze = True
        Me.txtPCID.FocusColor = System.Drawing.Color.LightBlue
        Me.txtPCID.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtPCID.Format = Nothing
        Me.txtPCID.Group = Nothing
        Me.txtPCID.GuideText = Nothing
        Me.txtPCID.HighLightText = True
        Me.txtPCID.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtPCID.IsRequired = False
        Me.txtPCID.LinkLabelControl = Nothing
        Me.txtPCID.Location = New System.Drawing.Point(162, 162)
        Me.txtPCID.Name = "txtPCID"
        Me.txtPCID.Size = New System.Drawing.Size(414, 26)
        Me.txtPCID.TabIndex = 1
        Me.txtPCID.Value = ""
        '
        'txtPassword
        '
        Me.txtPassword.AllowSpace = False
        Me.txtPassword.BackColor = System.Drawing.Color.White
        Me.txtPassword.BgColor = System.Drawing.Color.White
        Me.txtPassword.CanCustomilze = True
        Me.txtPassword.FocusColor = System.Drawing.Color.LightBlue
        Me.txtPassword.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtPassword.Format = Nothing
        Me.txtPassword.Group = Nothing
        Me.txtPassword.GuideText = Nothing
        Me.txtPassword.HighLightText = True
        Me.txtPassword.IsRequired = False
        Me.txtPassword.LinkLabelControl = Nothing
        Me.txtPassword.Location = New System.Drawing.Point(162, 205)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(414, 26)
        Me.txtPassword.TabIndex = 2
        Me.txtPassword.Value = ""
        '
        'LabelEx2
        '
        Me.LabelEx2.AutoSize = True
        Me.LabelEx2.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelEx2.Group = Nothing
        Me.LabelEx2.GuideText = Nothing
        Me.LabelEx2.Location = New System.Drawing.Point(55, 124)
        Me.LabelEx2.Name = "LabelEx2"
        Me.LabelEx2.Size = New System.Drawing.Size(85, 19)
        Me.LabelEx2.TabIndex = 5
        Me.LabelEx2.Text = "会員番号"
        Me.LabelEx2.Value = "会員番号"
        '
        'LabelEx3
        '
        Me.LabelEx3.AutoSize = True
        Me.LabelEx3.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelEx3.Group = Nothing
        Me.LabelEx3.GuideText = Nothing
        Me.LabelEx3.Location = New System.Drawing.Point(56, 166)
        Me.LabelEx3.Name = "LabelEx3"
        Me.LabelEx3.Size = New System.Drawing.Size(83, 19)
        Me.LabelEx3.TabIndex = 5
        Me.LabelEx3.Text = "パソコンID"
        Me.LabelEx3.Value = "パソコンID"
        '
        'LabelEx4
        '
        Me.LabelEx4.AutoSize = True
        Me.LabelEx4.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LabelEx4.Group = Nothing
        Me.LabelEx4.GuideText = Nothing
        Me.LabelEx4.Location = New System.Drawing.Point(45, 199)
        Me.LabelEx4.Name = "LabelEx4"
        Me.LabelEx4.Size = New System.Drawing.Size(104, 38)
        Me.LabelEx4.TabIndex = 5
        Me.LabelEx4.Text = "初回認証用" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "パスワード"
        Me.LabelEx4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LabelEx4.Value = "初回認証用" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "パスワード"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(145, 45)
        Me.PictureBox1.TabIndex = 16
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(414, 12)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(242, 45)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 15
        Me.PictureBox2.TabStop = False
        '
        'Frm420107Z02P04V01Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(668, 351)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.LabelEx4)
        Me.Controls.Add(Me.LabelEx3)
        Me.Controls.Add(Me.LabelEx2)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnNinsho)
        Me.Controls.Add(Me.LabelEx1)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtPCID)
        Me.Controls.Add(Me.txtMemberID)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Frm420107Z02P04V01Main"
        Me.Text = "ゆうプリR 会員認証処理"
        CType(Me.txtMemberID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LabelEx1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnNinsho, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPCID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPassword, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LabelEx2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LabelEx3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LabelEx4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtMemberID As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.EditText
    Friend WithEvents LabelEx1 As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx
    Friend WithEvents btnNinsho As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton
    Friend WithEvents btnCancel As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton
    Friend WithEvents txtPCID As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.EditText
    Friend WithEvents txtPassword As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.EditText
    Friend WithEvents LabelEx2 As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx
    Friend WithEvents LabelEx3 As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx
    Friend WithEvents LabelEx4 As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
End Class
