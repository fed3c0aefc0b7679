' Shows a terms-of-use agreement screen and records the user's agreement before moving on.
' Initialize loads a message and the terms text from Shift_JIS text files under the startup
' folder, and disables the proceed button. Ticking the agreement check box enables that button.
' Clicking it hides this form, updates the agreement records through T070VerInf using the stored
' "AC" row, and opens the next form modally. A bundled PDF of the terms can be saved to a path the
' user picks, and closing the form ends the whole process.
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Utility
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Configuration
Imports jp.pelrora.LabelPrintClient.Z01I01V01.PluginServices
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Entity

Public Class PolicyAgreementForm

    Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
    Protected Overrides Sub Initialize()

        ' 派生元の処理を実行
        MyBase.Initialize()

        Try
            Dim rtn As String

            Dim userPolicymessage As String = String.Empty
            Dim userPolicy As String = String.Empty

            rtn = String.Empty
            ' If either file is absent, the label or text box keeps its designer text and no error
            ' is raised.
            userPolicymessage = Application.StartupPath + "\userpolicy\text\message.txt"
            userPolicy = Application.StartupPath + "\userpolicy\text\userpolicy.txt"

            'メッセージを取得
            If System.IO.File.Exists(userPolicymessage) Then
                ' The files must be Shift_JIS; text in another encoding would show garbled
                ' Japanese.
                rtn = My.Computer.FileSystem.ReadAllText(userPolicymessage, System.Text.Encoding.GetEncoding("shift_jis"))
                'メッセージ挿入
                Me.lblAnnaibun.Text = rtn
            End If

            'txtファイルから規約を読み込む
            If System.IO.File.Exists(userPolicy) Then
                rtn = My.Computer.FileSystem.ReadAllText(userPolicy, System.Text.Encoding.GetEncoding("shift_jis"))
                '規約を挿入
                Me.txtHonbun.Text = rtn
            End If

            '本文は読み取り専用にする(編集わしない)
            Me.txtHonbun.ReadOnly = True

            'スタートメニューへ進む ボタンを制御
            Me.btnStartMenu.Enabled = False

            ' The close button gets initial focus because the proceed button starts disabled.
            Me.ActiveControl = Me.btnClose

        Catch ex As Exception
            ' A failure is logged and the form still opens with whatever was loaded before the
            ' error.
            WriteErrLog.WriteErrLog(ex, False)
        End Try

    End Sub

    Protected Overrides Sub InitializeForm()

        ' 派生元の処理を実行
        MyBase.InitializeForm()

    End Sub

    Private Sub btnStartMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartMenu.Click

        Try
            ' The form is hidden first so that only the next dialog is visible; the Catch block
            ' shows it again on failure.
            Me.Hide()

            Dim row As DataRow
            ' The row is keyed by member ID, PC ID, the "AC" code and the agreement-date label.
            row = T070VerInf.FindByPrimaryKey(SystemContext.ComMemberID, SystemContext.ComPcID, "AC", "利用規約同意年月日")

            Dim updateDate As String = String.Empty
            Dim hyoujiCtrlArray = New String() {"AC"}

            ' With no row, or a null download_ver, updateDate stays empty and that empty value is
            ' passed to UpdateVer.
            If row IsNot Nothing Then
                updateDate = Core.ReplaceNullValueAsString(row("download_ver"), String.Empty)
            End If

            'データアクセス
            Dim dataAc As Byd.Connection.DataAccess

            '利用規約に同意したのでダウンロード日を更新
            dataAc = Byd.Connection.DataAccess.GetInstance()

            'バージョンを更新
            T070VerInf.UpdateVer(dataAc, updateDate, hyoujiCtrlArray, String.Empty, 1)
            '利用規約に同意した最終確認日を更新
            T070VerInf.UpdateBeforeCheckDate(dataAc, "AC", String.Empty, "利用規約同意年月日")

            'ログイン
            Dim frm As New K01P02V01.Frm420107K01P02V01
            ' ShowDialog blocks, and on success this form stays hidden after the dialog returns.
            frm.ShowDialog()

        Catch ex As Exception
            ' The error is shown and this screen comes back, so that it can be tried again or closed.
            WriteErrLog.WriteErrLog(ex, True)
            Me.Show()
        End Try

    End Sub

    Private Sub btnPrintPdf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrintPdf.Click

        Try
            Dim sourceFilePath As String = ""
            Dim destFilePath As String = ""

            Dim path As String = "userpolicy.pdf"

            Me.SaveFileDialog.InitialDirectory = _
            Environment.GetFolderPath( _
                Environment.SpecialFolder.Personal)
            ' The name "userpolicy.pdf" becomes "userpolicy"; the filter supplies the .pdf
            ' extension.
            Me.SaveFileDialog.FileName = path.Substring(0, path.LastIndexOf("."))
            Me.SaveFileDialog.Filter = "PDF形式(*.pdf)|*.pdf"

            'ダイアログを表示する
            If Me.SaveFileDialog.ShowDialog() = _
                Windows.Forms.DialogResult.OK Then

                '現在選択しているファイルのパスを取得する
                destFilePath = Me.SaveFileDialog.FileName

                sourceFilePath = Application.StartupPath + "\userpolicy\pdf\userpolicy.pdf"

                ' Passing True overwrites an existing file at the chosen path.
                System.IO.File.Copy(sourceFilePath, destFilePath, True)
            End If
        Catch ex As Exception
            WriteErrLog.WriteErrLog(ex, False)
        End Try

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Me.Close()
        'プロセスを終了する
        System.Environment.Exit(System.Environment.ExitCode)

    End Sub

    ''' <summary>
    ''' Unticking disables the proceed button again, so proceeding needs the box ticked at click
    ''' time.
    ''' </summary>
    Private Sub chkRiyoKiyakuDoui_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRiyoKiyakuDoui.CheckedChanged
        Try
            '規約に同意に☑をした
            If chkRiyoKiyakuDoui.Checked = True Then

                Me.lblRiyoKiyakuDoui.Enabled = True
                Me.btnStartMenu.Enabled = True
            Else

                Me.lblRiyoKiyakuDoui.Enabled = False
                Me.btnStartMenu.Enabled = False
            End If

        Catch ex As Exception
            WriteErrLog.WriteErrLog(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Kill ends the process at once on every close path, including the close button.
    ''' </summary>
    Private Sub PolicyAgreementForm_Closing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '画面を閉じたらプロセスを終了
        System.Diagnostics.Process.GetCurrentProcess().Kill()
    End Sub

End Class
