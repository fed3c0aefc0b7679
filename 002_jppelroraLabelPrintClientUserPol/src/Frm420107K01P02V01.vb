Imports jp.pelrora.LabelPrintClient.Z01I01V01.Configuration

Namespace Global.jp.pelrora.LabelPrintClient.K01P02V01

    ''' <summary>
    ''' スタートメニュー（ログイン後に開く）。ログインした会員・パソコン・グループを表示する。
    ''' </summary>
    Public Class Frm420107K01P02V01
        Inherits Z01I01V01.Forms.BaseSubForm

        ''' <summary>
        ''' The constructor adds only this label, at a fixed position and size; its three text lines
        ''' are filled in InitializeForm.
        ''' </summary>
        Private ReadOnly lblLogin As New Z01I01V01.Controls.LabelEx With {.Location = New Point(12, 12), .Size = New Size(420, 80)}

        Public Sub New()
            Text = "ゆうパックプリントＲ スタートメニュー"
            ClientSize = New Size(444, 104)
            Controls.Add(lblLogin)
        End Sub

        ''' <summary>
        ''' The base initialization runs first. The label text is then built from SystemContext at
        ''' that moment, one CRLF-separated line per item; an empty value leaves just its caption on
        ''' the line.
        ''' </summary>
        Protected Overrides Sub InitializeForm()
            MyBase.InitializeForm()
            lblLogin.Value = "会員番号：" & SystemContext.ComMemberID & vbCrLf &
                             "パソコンID：" & SystemContext.ComPcID & vbCrLf &
                             "グループ：" & SystemContext.LoginGroupNM
        End Sub
    End Class
End Namespace
