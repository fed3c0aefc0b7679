Imports jp.pelrora.LabelPrintClient.Z01I01V01.Forms

''' <summary>
''' 処理中の待機画面（モーダル）。表示されると呼出元の ProcessWithWaitingForm（switch を渡されたときは
''' その版）を実行し、True なら OK、False なら Cancel で閉じる。取消ボタンは呼出元の
''' CancelWaitingForm を呼ぶ（処理は次の区切りで取消を見る）。
''' </summary>
Public Class WaitingForm
    Inherits Form

    Private ReadOnly _owner As BaseSubForm
    ''' <summary>
    ''' Nothing selects the one-argument ProcessWithWaitingForm, and any other value, including an
    ''' empty string, selects the overload that takes it.
    ''' </summary>
    Private ReadOnly _switch As String
    Private ReadOnly lblMessage As New Label With {.Location = New Point(12, 20), .Size = New Size(360, 40)}
    Private WithEvents btnCancel As New Button With {.Text = "取消", .Location = New Point(272, 70), .Size = New Size(100, 30)}

    Public Sub New(ByVal owner As BaseSubForm)
        Me.New(owner, Nothing)
    End Sub

    Public Sub New(ByVal owner As BaseSubForm, ByVal switch As String)
        _owner = owner
        _switch = switch
        Text = "処理中"
        ClientSize = New Size(384, 112)
        FormBorderStyle = FormBorderStyle.FixedDialog
        ' With no control box there is no close button, and the dialog ends when OnShown sets
        ' DialogResult.
        ControlBox = False
        StartPosition = FormStartPosition.CenterScreen
        lblMessage.Text = "処理中です。しばらくお待ちください。"
        Controls.Add(lblMessage)
        Controls.Add(btnCancel)
    End Sub

    Public Sub SetMessage(ByVal message As String)
        lblMessage.Text = message
        ' The work runs on the UI thread, so DoEvents is what repaints the label and lets a Cancel
        ' click be handled during it.
        Application.DoEvents()
    End Sub

    Public Sub SetCancelButtonEnabled(ByVal enabled As Boolean)
        btnCancel.Enabled = enabled
        Application.DoEvents()
    End Sub

    Public Sub HideFunctionButton()
        btnCancel.Visible = False
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' Lets the dialog paint before the owner's work blocks the UI thread.
        Application.DoEvents()
        Dim ok As Boolean
        If _switch Is Nothing Then
            ok = _owner.ProcessWithWaitingForm(Me)
        Else
            ok = _owner.ProcessWithWaitingForm(Me, _switch)
        End If
        ' Setting DialogResult on a form shown with ShowDialog closes it, so the dialog closes as
        ' soon as the work returns.
        DialogResult = If(ok, DialogResult.OK, DialogResult.Cancel)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' Only notifies the owner; the dialog stays open until ProcessWithWaitingForm returns.
        _owner.CancelWaitingForm(Me)
    End Sub
End Class
