<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PolicyAgreementForm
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

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnStartMenu = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton()
        Me.lblTitle = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx()
        Me.lblAnnaibun = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx()
        Me.btnClose = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton()
        Me.btnPrintPdf = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton()
        Me.chkRiyoKiyakuDoui = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.CheckBoxEx()
        Me.txtHonbun = New System.Windows.Forms.RichTextBox()
        Me.lblRiyoKiyakuDoui = New jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx()
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog()
        CType(Me.btnStartMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAnnaibun, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnClose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.btnPrintPdf, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRiyoKiyakuDoui, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnStartMenu
        '
        Me.btnStartMenu.Assembly = ""
        Me.btnStartMenu.CanCustomilze = True
        Me.btnStartMenu.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.btnStartMenu.GuideText = Nothing
        Me.btnStartMenu.Location = New System.Drawing.Point(216, 416)
        Me.btnStartMenu.Method = ""
        Me.btnStartMenu.Name = "btnStartMenu"
        Me.btnStartMenu.Parameter = ""
        Me.btnStartMenu.Size = New System.Drawing.Size(178, 24)
        Me.btnStartMenu.TabIndex = 23
        Me.btnStartMenu.Text = "スタートメニューへ進む"
        Me.btnStartMenu.UseVisualStyleBackColor = True
        Me.btnStartMenu.Value = Nothing
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("MS UI Gothic", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblTitle.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.lblTitle.GuideText = Nothing
        Me.lblTitle.Location = New System.Drawing.Point(120, 24)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(399, 18)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "★☆★ゆうパックプリントＲご利用のお客様へ★☆★"
        Me.lblTitle.Value = "★☆★ゆうパックプリントＲご利用のお客様へ★☆★"
        '
        'lblAnnaibun
        '
        Me.lblAnnaibun.AutoSize = True
        Me.lblAnnaibun.Font = New System.Drawing.Font("MS UI Gothic", 11.0!)
        Me.lblAnnaibun.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.lblAnnaibun.GuideText = Nothing
        Me.lblAnnaibun.Location = New System.Drawing.Point(16, 56)
        Me.lblAnnaibun.Name = "lblAnnaibun"
        Me.lblAnnaibun.Size = New System.Drawing.Size(554, 45)
        Me.lblAnnaibun.TabIndex = 5
        Me.lblAnnaibun.Text = "ゆうパックプリントＲの利用規約が変更になりました。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ゆうパックプリントＲを継続してご利用される場合は、下記の更新された利用規約を必ずご確認" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "いただき、ご同意くださいますようお願い申し上げま" & _
            "す。"
        Me.lblAnnaibun.Value = "ゆうパックプリントＲの利用規約が変更になりました。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "ゆうパックプリントＲを継続してご利用される場合は、下記の更新された利用規約を必ずご確認" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "いただき、ご同意くださいますようお願い申し上げま" & _
            "す。"
        '
        'btnClose
        '
        Me.btnClose.Assembly = ""
        Me.btnClose.CanCustomilze = True
        Me.btnClose.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.btnClose.GuideText = Nothing
        Me.btnClose.Location = New System.Drawing.Point(216, 448)
        Me.btnClose.Method = ""
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Parameter = ""
        Me.btnClose.Size = New System.Drawing.Size(176, 24)
        Me.btnClose.TabIndex = 24
        Me.btnClose.Text = "閉じる"
        Me.btnClose.UseVisualStyleBackColor = True
        Me.btnClose.Value = Nothing
        '
        'btnPrintPdf
        '
        Me.btnPrintPdf.Assembly = ""
        Me.btnPrintPdf.CanCustomilze = True
        Me.btnPrintPdf.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.btnPrintPdf.GuideText = Nothing
        Me.btnPrintPdf.Location = New System.Drawing.Point(512, 382)
        Me.btnPrintPdf.Method = ""
        Me.btnPrintPdf.Name = "btnPrintPdf"
        Me.btnPrintPdf.Parameter = ""
        Me.btnPrintPdf.Size = New System.Drawing.Size(104, 24)
        Me.btnPrintPdf.TabIndex = 22
        Me.btnPrintPdf.Text = "規約をPDF出力"
        Me.btnPrintPdf.UseVisualStyleBackColor = True
        Me.btnPrintPdf.Value = Nothing
        '
        'chkRiyoKiyakuDoui
        '
        Me.chkRiyoKiyakuDoui.AutoSize = True
        Me.chkRiyoKiyakuDoui.CanCustomilze = True
        Me.chkRiyoKiyakuDoui.Font = New System.Drawing.Font("MS UI Gothic", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkRiyoKiyakuDoui.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.chkRiyoKiyakuDoui.GuideText = Nothing
        Me.chkRiyoKiyakuDoui.Location = New System.Drawing.Point(176, 384)
        Me.chkRiyoKiyakuDoui.Name = "chkRiyoKiyakuDoui"
        Me.chkRiyoKiyakuDoui.Size = New System.Drawing.Size(15, 14)
        Me.chkRiyoKiyakuDoui.TabIndex = 6
        Me.chkRiyoKiyakuDoui.TabStop = False
        Me.chkRiyoKiyakuDoui.Tag = "yubin_sbt"
        Me.chkRiyoKiyakuDoui.UseVisualStyleBackColor = True
        Me.chkRiyoKiyakuDoui.Value = False
        '
        'txtHonbun
        '
        Me.txtHonbun.Location = New System.Drawing.Point(16, 136)
        Me.txtHonbun.Name = "txtHonbun"
        Me.txtHonbun.Size = New System.Drawing.Size(616, 240)
        Me.txtHonbun.TabIndex = 21
        Me.txtHonbun.Text = ""
        '
        'lblRiyoKiyakuDoui
        '
        Me.lblRiyoKiyakuDoui.AutoSize = True
        Me.lblRiyoKiyakuDoui.Font = New System.Drawing.Font("MS UI Gothic", 11.0!)
        Me.lblRiyoKiyakuDoui.Group = CType(0, jp.pelrora.LabelPrintClient.Z01I01V01.Controls.GroupKey)
        Me.lblRiyoKiyakuDoui.GuideText = Nothing
        Me.lblRiyoKiyakuDoui.Location = New System.Drawing.Point(200, 384)
        Me.lblRiyoKiyakuDoui.Name = "lblRiyoKiyakuDoui"
        Me.lblRiyoKiyakuDoui.Size = New System.Drawing.Size(269, 15)
        Me.lblRiyoKiyakuDoui.TabIndex = 7
        Me.lblRiyoKiyakuDoui.Text = "利用規約に同意してゆうプリRを利用します。"
        Me.lblRiyoKiyakuDoui.Value = "利用規約に同意してゆうプリRを利用します。"
        '
        'PolicyAgreementForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(646, 483)
        Me.Controls.Add(Me.lblRiyoKiyakuDoui)
        Me.Controls.Add(Me.txtHonbun)
        Me.Controls.Add(Me.chkRiyoKiyakuDoui)
        Me.Controls.Add(Me.btnPrintPdf)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblAnnaibun)
        Me.Controls.Add(Me.btnStartMenu)
        Me.Controls.Add(Me.lblTitle)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Sub420107K01P01V01"
        Me.Text = "ゆうパックプリントR"
        CType(Me.btnStartMenu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAnnaibun, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnClose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.btnPrintPdf, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRiyoKiyakuDoui, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnStartMenu As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton
    Friend WithEvents lblTitle As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx
    Friend WithEvents lblAnnaibun As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx
    Friend WithEvents btnClose As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton
    Friend WithEvents btnPrintPdf As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.FunctionButton
    Friend WithEvents chkRiyoKiyakuDoui As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.CheckBoxEx
    Friend WithEvents txtHonbun As System.Windows.Forms.RichTextBox
    Friend WithEvents lblRiyoKiyakuDoui As jp.pelrora.LabelPrintClient.Z01I01V01.Controls.LabelEx
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
End Class
