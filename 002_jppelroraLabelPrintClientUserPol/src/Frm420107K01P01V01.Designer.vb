<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm420107K01P01V01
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm420107K01P01V01))
        Me.ctrHtml = New System.Windows.Forms.WebBrowser()
        Me.lblGroup = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx()
        Me.cmbGroup = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.DropDown()
        Me.lblPassword = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx()
        Me.txtPassword = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.EditText()
        Me.btnLogin = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton()
        Me.btnCancel = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.LabelEx1 = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx()
        CType(Me.lblGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnLogin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LabelEx1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ctrHtml
        '
        Me.ctrHtml.Location = New System.Drawing.Point(12, 123)
        Me.ctrHtml.Margin = New System.Windows.Forms.Padding(1)
        Me.ctrHtml.MinimumSize = New System.Drawing.Size(20, 20)
        Me.ctrHtml.Name = "ctrHtml"
        Me.ctrHtml.Size = New System.Drawing.Size(624, 241)
        Me.ctrHtml.TabIndex = 2
        '
        'lblGroup
        '
        Me.lblGroup.AutoSize = True
        Me.lblGroup.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.lblGroup.GuideText = Nothing
        Me.lblGroup.Location = New System.Drawing.Point(62, 68)
        Me.lblGroup.Name = "lblGroup"
        Me.lblGroup.Size = New System.Drawing.Size(43, 12)
        Me.lblGroup.TabIndex = 1
        Me.lblGroup.Text = "グループ"
        Me.lblGroup.Value = "グループ"
        Me.lblGroup.Visible = False
        '
        'cmbGroup
        '
        Me.cmbGroup.BackColor = System.Drawing.Color.White
        Me.cmbGroup.BgColor = System.Drawing.Color.White
        Me.cmbGroup.CanCustomilze = True
        Me.cmbGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGroup.DropDownWidth = 260
        Me.cmbGroup.FocusColor = System.Drawing.Color.LightBlue
        Me.cmbGroup.FormattingEnabled = True
        Me.cmbGroup.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.cmbGroup.GuideText = Nothing
        Me.cmbGroup.IsRequired = False
        Me.cmbGroup.KBN_NAME = Nothing
        Me.cmbGroup.Location = New System.Drawing.Point(111, 65)
        Me.cmbGroup.Name = "cmbGroup"
        Me.cmbGroup.Size = New System.Drawing.Size(202, 20)
        Me.cmbGroup.TabIndex = 0
        Me.cmbGroup.Value = ""
        Me.cmbGroup.Visible = False
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.lblPassword.GuideText = Nothing
        Me.lblPassword.Location = New System.Drawing.Point(54, 96)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(52, 12)
        Me.lblPassword.TabIndex = 1
        Me.lblPassword.Text = "パスワード"
        Me.lblPassword.Value = "パスワード"
        Me.lblPassword.Visible = False
        '
        'txtPassword
        '
        Me.txtPassword.AllowSpace = False
        Me.txtPassword.BackColor = System.Drawing.Color.White
        Me.txtPassword.BgColor = System.Drawing.Color.White
        Me.txtPassword.CanCustomilze = True
        Me.txtPassword.FocusColor = System.Drawing.Color.LightBlue
        Me.txtPassword.Format = Nothing
        Me.txtPassword.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.txtPassword.GuideText = Nothing
        Me.txtPassword.HighLightText = True
        Me.txtPassword.IsRequired = False
        Me.txtPassword.LinkLabelControl = Nothing
        Me.txtPassword.Location = New System.Drawing.Point(112, 93)
        Me.txtPassword.MaxLength = 30
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(181, 19)
        Me.txtPassword.TabIndex = 1
        Me.txtPassword.Value = ""
        Me.txtPassword.Visible = False
        '
        'btnLogin
        '
        Me.btnLogin.Assembly = ""
        Me.btnLogin.CanCustomilze = True
        Me.btnLogin.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.btnLogin.GuideText = Nothing
        Me.btnLogin.Location = New System.Drawing.Point(212, 432)
        Me.btnLogin.Method = ""
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Parameter = ""
        Me.btnLogin.Size = New System.Drawing.Size(90, 31)
        Me.btnLogin.TabIndex = 4
        Me.btnLogin.Text = "ログイン"
        Me.btnLogin.UseVisualStyleBackColor = True
        Me.btnLogin.Value = Nothing
        '
        'btnCancel
        '
        Me.btnCancel.Assembly = ""
        Me.btnCancel.CanCustomilze = True
        Me.btnCancel.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.btnCancel.GuideText = Nothing
        Me.btnCancel.Location = New System.Drawing.Point(343, 432)
        Me.btnCancel.Method = ""
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Parameter = ""
        Me.btnCancel.Size = New System.Drawing.Size(90, 31)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.Value = Nothing
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(494, 430)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(133, 35)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(12, 7)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(290, 48)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 6
        Me.PictureBox2.TabStop = False
        '
        'LabelEx1
        '
        Me.LabelEx1.AutoSize = True
        Me.LabelEx1.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.LabelEx1.GuideText = Nothing
        Me.LabelEx1.Location = New System.Drawing.Point(11, 382)
        Me.LabelEx1.Name = "LabelEx1"
        Me.LabelEx1.Size = New System.Drawing.Size(381, 24)
        Me.LabelEx1.TabIndex = 1
        Me.LabelEx1.Text = "※航空搭載可能なものか判断できない場合は、陸路輸送となるため、" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　 配達が1～4日程度遅れる場合が" &
    "あります。正確な品名記載をお願いします。"
        Me.LabelEx1.Value = "※航空搭載可能なものか判断できない場合は、陸路輸送となるため、" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "　 配達が1～4日程度遅れる場合が" &
    "あります。正確な品名記載をお願いします。"
        '
        'Frm420107K01P01V01
        '
        Me.AcceptButton = Me.btnLogin
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(646, 483)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnLogin)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.cmbGroup)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.LabelEx1)
        Me.Controls.Add(Me.lblGroup)
        Me.Controls.Add(Me.ctrHtml)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Frm420107K01P01V01"
        Me.Text = "ラベル印字クライアントソフト"
        CType(Me.lblGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPassword, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPassword, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnLogin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LabelEx1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ctrHtml As System.Windows.Forms.WebBrowser
    Friend WithEvents lblGroup As Z01I01V01.Controls.LabelEx
    Friend WithEvents cmbGroup As Z01I01V01.Controls.DropDown
    Friend WithEvents lblPassword As Z01I01V01.Controls.LabelEx
    Friend WithEvents txtPassword As Z01I01V01.Controls.EditText
    Friend WithEvents btnLogin As Z01I01V01.Controls.FunctionButton
    Friend WithEvents btnCancel As Z01I01V01.Controls.FunctionButton
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents LabelEx1 As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx
End Class
