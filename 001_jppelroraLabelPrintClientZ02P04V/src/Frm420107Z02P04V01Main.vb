Imports Byd
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Controls
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Forms
Imports jp.pelrora.LabelPrintClient.Z01I01V01
Imports System.IO
Imports System.Text
Imports Byd.Connection
Imports System.Security.Cryptography
Imports Microsoft.Win32

Public Class Frm420107Z02P04V01Main
    Inherits BaseSubForm

    ''' <summary>
    ''' Selected by the first two characters of the first-time password in btnNinsho_Click ("ro"
    ''' gives online, "rf" gives offline), and passed as InstallLMode to every center request in
    ''' NinshoExec.
    ''' </summary>
    Private Const c_MODE_ONLINE As Integer = 0 'オンライン
    Private Const c_MODE_OFFLINE As Integer = 1 'オフライン

    ''' <summary>
    ''' Success code that CheckShori expects in errData("ReturnCD"); SetupLocalTableB also writes it
    ''' there on success.
    ''' </summary>
    Private Const RETURN_VALUE_OK As String = "0000"
    Private Const ELLAPSED_TIME As Integer = 3000
    Private Const LOOP_COUNT As Integer = 30

    ''' <summary>
    ''' Decides which NinshoExec steps run: offline adds the drive import and the tracking-number
    ''' loop, and sends no master-version table.
    ''' </summary>
    Private LineMode As Integer = c_MODE_ONLINE '0:オンライン 1:オフライン
    ''' <summary>
    ''' Set by CancelWaitingForm and read by CheckShori. Nothing in this class clears it, so once
    ''' set every later CheckShori call returns False.
    ''' </summary>
    Private isCancel As Boolean = False
    ''' <summary>
    ''' Filled by CheckShori from errData("ErrorInfo"), and shown in the message boxes NinshoExec
    ''' raises after a failed step.
    ''' </summary>
    Private ErrMessage As String = String.Empty
    ''' <summary>
    ''' Result code and message that SetupLocalTableB writes back into errData in its Finally block,
    ''' so CheckShori can judge each table.
    ''' </summary>
    Private _ReturnCD As String = RETURN_VALUE_OK
    Private _ErrorInfo As String = String.Empty
    ''' <summary>
    ''' True once the Access database link has been rebuilt, so the Authenticate button skips
    ''' rebuilding it again.
    ''' </summary>
    Private _DbLinkOk As Boolean
    ''' <summary>
    ''' Tells ProcessWithWaitingForm which job to run. It must be set before each WaitingForm is
    ''' shown.
    ''' </summary>
    Private Enum WaitDialogMode
        Unknown
        RebuildLinkProcess
        NinshoProcess
    End Enum
    Private dialogMode As WaitDialogMode
    ''' <summary>
    ''' Entry point. If SystemContext.Initialize fails, the process ends with the current exit code
    ''' and no form is created.
    ''' </summary>
    Public Shared Sub Main()
        If Not Configuration.SystemContext.Initialize Then
            System.Environment.Exit(System.Environment.ExitCode)
        End If
        System.Windows.Forms.Application.EnableVisualStyles()
        Dim myForm As New Frm420107Z02P04V01Main()
        System.Windows.Forms.Application.Run(myForm)
    End Sub

    ''' <summary>
    ''' Starting with dialogMode as Unknown makes ProcessWithWaitingForm return False if a wait
    ''' dialog is shown before a mode is chosen.
    ''' </summary>
    Public Sub New()
        ' この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        _DbLinkOk = False
        dialogMode = WaitDialogMode.Unknown
    End Sub

    ''' <summary>
    ''' Registers the input controls with the base form and presets retResult to "-1". Only a
    ''' completed authentication changes it to "0". Then it prepares the database before the user
    ''' can act.
    ''' </summary>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        m_Controls.Add(txtMemberID)
        m_Controls.Add(txtPCID)
        m_Controls.Add(txtPassword)
        m_Controls.Add(btnNinsho)
        m_Controls.Add(btnCancel)
        '親の戻り値を−１に
        Me.retResult = "-1"

        ' For Access, the link rebuild (SetDbLink) runs at once through a wait dialog. If that
        ' dialog does not return OK, the whole process ends with exit code 1.
        If Configuration.SystemContext.SysInfo.SQLType = Utility.Consts.SQLTYPE.ACCESS Then
            dialogMode = WaitDialogMode.RebuildLinkProcess
            Dim dgresult As System.Windows.Forms.DialogResult
            Dim frm As New WaitingForm(Me)
            frm.HideFunctionButton()
            dgresult = frm.ShowDialog()
            If dgresult = DialogResult.OK Then
                _DbLinkOk = True
            Else
                _DbLinkOk = False
                Environment.Exit(1)
            End If
        Else
            ' For other SQL types, the T070SigStgMst row with key ("22","1") supplies a folder
            ' (CONSTANT01) and a file name (CONSTANT02) on the application drive. If there is no
            ' such row, nothing is copied.
            Dim drowSigStgMst As DataRow = Z01I01V01.Entity.T070SigStgMst.FindByPrimaryKey("22", "1")
            Dim sPath As String = String.Empty
            If Not drowSigStgMst Is Nothing Then
                sPath = Configuration.SystemContext.SysInfo.ApplicationDrive & "\" & _
                            DBHelper.GetString(drowSigStgMst.Item("CONSTANT01")) & "\" & _
                            DBHelper.GetString(drowSigStgMst.Item("CONSTANT02"))
                ' If the file under ApplicationDrive\CONSTANT01\CONSTANT02 is missing, the whole
                ' CONSTANT01 folder next to the executable is copied onto the application drive,
                ' overwriting files that are already there.
                If (Not System.IO.File.Exists(sPath)) Then
                    My.Computer.FileSystem.CopyDirectory(System.Windows.Forms.Application.StartupPath & "\" & _
                                                         DBHelper.GetString(drowSigStgMst.Item("CONSTANT01")), _
                                                         Configuration.SystemContext.SysInfo.ApplicationDrive & "\" & _
                                                         DBHelper.GetString(drowSigStgMst.Item("CONSTANT01")), True)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True at once unless the SQL type is Access. For Access it runs RTBTOOL.exe from the
    ''' application folder with argument "100" and treats exit code 0 as success.
    ''' </summary>
    Private Function SetDbLink() As Boolean
        Dim RetResult As Boolean = True
        If Configuration.SystemContext.SysInfo.SQLType = Utility.Consts.SQLTYPE.ACCESS Then
            Dim RTBTOOLPath As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "RTBTOOL.exe")
            Dim p As System.Diagnostics.Process = Nothing
            Try
                p = New System.Diagnostics.Process
                p.StartInfo.FileName = RTBTOOLPath
                p.StartInfo.Arguments = "100"
                If p.Start Then
                    ' Polls in 100 ms steps until the tool exits. ExitCode can only be read after
                    ' that.
                    While Not p.HasExited
                        p.WaitForExit(100)
                    End While
                    ' A nonzero exit code, or a failure to start the tool, is turned into an
                    ' exception. The shared Catch then logs it, shows one error box and returns
                    ' False.
                    If p.ExitCode <> 0 Then
                        Throw New ApplicationException( _
                            String.Format("{0} がエラーを通知しました。 ExitCode: {1}", RTBTOOLPath, p.ExitCode))
                    End If
                Else
                    Throw New ApplicationException( _
                        String.Format("{0} の起動に失敗しました。", RTBTOOLPath))
                End If
            Catch ex As Exception
                Z01I01V01.Utility.WriteErrLog.WriteErrLog(ex, False)
                Dim errMsg As String = String.Empty
                errMsg = errMsg & "データベースのリンクに失敗しました。"
                ' Logs twice: first the real cause, then the fixed message shown to the user.
                Z01I01V01.Utility.WriteErrLog.WriteErrLog(New Exception(errMsg), False)
                MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                RetResult = False
            Finally
                ' The process object is closed and disposed on every path, including failure.
                If Not p Is Nothing Then
                    p.Close()
                    p.Dispose()
                    p = Nothing
                End If
            End Try
        End If
        Return RetResult
    End Function

    ''' <summary>
    ''' Searches HKLM for an Access InstallRoot "Path", tries each Office version key in turn, and
    ''' returns that folder combined with sEXE. It returns an empty string unless the file exists
    ''' and its major file version is 12 or 14.
    ''' </summary>
    Private Shared Function GetOfficeAppPath(ByVal sEXE As String) As String
        Dim sAPP As String = String.Empty
        Try
            Dim regRoot As RegistryKey = Registry.LocalMachine
            Dim regApp As RegistryKey = Nothing
            Dim arrAppVer() As String = {"14.0", "12.0", "11.0", "10.0"}
            ' The Wow6432Node branch is searched before the plain SOFTWARE branch. Example: if
            ' only SOFTWARE\Microsoft\Office\12.0\Access\InstallRoot exists, all four Wow6432Node
            ' paths miss, then 14.0 misses and 12.0 matches.
            Dim arrBit() As String = {"Wow6432Node", String.Empty}
            Dim iVerRow As Integer
            Dim iBitRow As Integer
            Dim regpath As String
            Dim found As Boolean = False
            For iBitRow = 0 To arrBit.Length - 1
                For iVerRow = 0 To 3
                    regpath = "SOFTWARE" & _
                            IIf(arrBit(iBitRow) <> String.Empty, "\" & arrBit(iBitRow), String.Empty) & _
                            "\Microsoft" & _
                            "\Office" & _
                            "\" & arrAppVer(iVerRow) & _
                            "\Access" & _
                            "\InstallRoot"
                    regApp = regRoot.OpenSubKey(regpath)
                    If regApp IsNot Nothing Then
                        ' If the key has no "Path" value, Path.Combine gets Nothing and throws.
                        ' The Catch below then logs it and returns an empty string.
                        sAPP = regApp.GetValue("Path")
                        sAPP = System.IO.Path.Combine(sAPP, sEXE)
                        If File.Exists(sAPP) Then
                            Dim info As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(sAPP)
                            If info.FileMajorPart = 12 Or _
                               info.FileMajorPart = 14 Then
                                found = True
                            End If
                        End If
                        regApp.Close()
                    End If
                    ' Both loops stop at the first accepted path. Keys that exist but hold the
                    ' wrong file version are skipped, and the search goes on.
                    If found Then Exit For
                Next
                If found Then Exit For
            Next
            If Not found Then
                sAPP = String.Empty
            End If
        Catch ex As Exception
            Z01I01V01.Utility.WriteErrLog.WriteErrLog(ex, False)
            sAPP = String.Empty
        End Try
        Return sAPP.Trim
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs the first-time authentication: it rebuilds the Access link if needed, checks the inputs
    ''' and the password, asks for confirmation, then runs NinshoExec inside a wait dialog.
    ''' </summary>
    Private Sub btnNinsho_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNinsho.Click
        ' This covers the case where the link rebuild has not succeeded yet. Cancelling or failing
        ' here leaves the form open so the user can try again.
        If Not _DbLinkOk AndAlso _
            Configuration.SystemContext.SysInfo.SQLType = Utility.Consts.SQLTYPE.ACCESS Then
            dialogMode = WaitDialogMode.RebuildLinkProcess
            Dim dgLinkResult As System.Windows.Forms.DialogResult
            Dim frm As New WaitingForm(Me)
            frm.HideFunctionButton()
            dgLinkResult = frm.ShowDialog()
            If dgLinkResult <> DialogResult.OK Then
                Exit Sub
            End If
            _DbLinkOk = True
        End If

        '入力チェック
        If txtMemberID.Text.Trim = String.Empty Then
            MessageBox.Show("会員番号を入力してください。", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtMemberID.SetFocus()
            Exit Sub
        End If
        If txtPCID.Text.Trim = String.Empty Then
            MessageBox.Show("PCIDを入力してください。", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtPCID.SetFocus()
            Exit Sub
        End If

        If txtPassword.Text.Trim = String.Empty Then
            MessageBox.Show("初回認証用のパスワードを入力してください。", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtPassword.SetFocus()
            Exit Sub
        End If

        '会員番号からパスワード作成
        'MD5生成
        Dim sCardNo As String = txtMemberID.Text.Trim
        Dim sMd5Buff As String = String.Empty
        Dim sOnlineMode As String = String.Empty
        Dim sTitleMsg As String = String.Empty
        Dim sMsg As String = String.Empty
        Dim dgResult As DialogResult

        ' The expected password is built from the MD5 hex of the trimmed member number written
        ' four times in a row. For member "123", "123123123123" is hashed.
        sMd5Buff = GetHashValue(sCardNo & sCardNo & sCardNo & sCardNo)
        ' A valid password is exactly 10 characters: a 2-character mode prefix plus the first 8
        ' hex characters of that hash. The length is checked on the untrimmed text.
        If sMd5Buff.Length < 8 Or txtPassword.Text.Length <> 10 Then
            MessageBox.Show("初回認証用のパスワードが正しくありません。", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtPassword.SetFocus()
            Exit Sub
        End If

        Dim sModeName As String = txtPassword.Text.Substring(0, 2)
        Select Case sModeName
            Case "ro"
                LineMode = c_MODE_ONLINE
            Case "rf"
                LineMode = c_MODE_OFFLINE
            Case Else
                MessageBox.Show("初回認証用のパスワードが正しくありません。", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtPassword.SetFocus()
                Exit Sub
        End Select

        ' Example: for a 10-character entry "ro" followed by 8 hex digits, Substring(2) gives
        ' those 8 digits. They must match the first 8 characters of sMd5Buff exactly, and hex is
        ' lower case, so upper-case digits fail.
        If txtPassword.Text.Substring(2) <> sMd5Buff.Substring(0, 8) Then
            MessageBox.Show("初回認証用のパスワードが正しくありません。", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtPassword.SetFocus()
            Exit Sub
        End If

        If LineMode = c_MODE_ONLINE Then
            sOnlineMode = "オンライン"
            sTitleMsg = "受信/取込処理"
        Else
            sOnlineMode = "オフライン"
            sTitleMsg = "取込処理"
            ' Offline mode first opens the master import sub-form. If the user cancels it,
            ' authentication stops before any confirmation prompt.
            If My.Forms.MasterImportSubForm.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If

        sMsg = String.Empty
        sMsg = sMsg & "ゆうプリRの認証を行います。" & Chr(13) & Chr(10)
        sMsg = sMsg & "認証後、最新マスタの" & sTitleMsg & "が続行されますが宜しいですか？"
        dgResult = MessageBox.Show(sMsg, sOnlineMode & "認証確認", MessageBoxButtons.OKCancel)

        If dgResult = System.Windows.Forms.DialogResult.Cancel Then
            MessageBox.Show("認証処理を中断します。", "認証処理中止", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' NinshoProcess makes the wait dialog run NinshoExec. The Finally clears USBDrive and
        ' CenterIFMode (set to "USB" by the offline import) whether the dialog ends normally or
        ' throws.
        Try
            dialogMode = WaitDialogMode.NinshoProcess
            dgResult = (New WaitingForm(Me)).ShowDialog()
        Finally
            Configuration.SystemContext.USBDrive = String.Empty
            Configuration.SystemContext.CenterIFMode = String.Empty
        End Try

        ' Only an OK result writes the parameter file, sets retResult to "0" and closes the form.
        ' Any other result leaves the form open.
        If dgResult = System.Windows.Forms.DialogResult.OK Then
            SetParamFile()
            sMsg = String.Empty
            sMsg = sMsg & "マスタの" & sTitleMsg & "が完了しました。" & Chr(13) & Chr(10)
            sMsg = sMsg & "続いてゆうプリRのログインユーザーを作成してください。"
            MessageBox.Show(sMsg, "ゆうプリR初期設定", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.retResult = "0"
            Me.Close()
        Else
            MsgBox("認証処理を中断します。", MsgBoxStyle.Critical, "認証処理中止")
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Only raises the flag. Work in progress stops at the next CheckShori call in NinshoExec.
    ''' </summary>
    Public Overrides Sub CancelWaitingForm(ByVal argWaitingForm As Z01I01V01.WaitingForm)
        '取消
        isCancel = True
    End Sub

    ''' <summary>
    ''' Runs the job picked by dialogMode and returns its success. An Unknown mode returns False.
    ''' </summary>
    Public Overrides Function ProcessWithWaitingForm(ByVal argWaitingForm As Z01I01V01.WaitingForm) As Boolean
        '返り値で遷移先を指定
        ProcessWithWaitingForm = True
        Select Case dialogMode
            Case WaitDialogMode.RebuildLinkProcess
                ' Clearing the form's CancelButton means the Esc key cannot cancel the wait dialog
                ' while the link is being rebuilt.
                argWaitingForm.CancelButton = Nothing
                argWaitingForm.SetMessage("初期化処理を行っています")
                ProcessWithWaitingForm = SetDbLink()
            Case WaitDialogMode.NinshoProcess
                ProcessWithWaitingForm = NinshoExec(argWaitingForm)
            Case Else
                ProcessWithWaitingForm = False
        End Select
    End Function

    ''' <summary>
    ''' Runs the authentication steps in a fixed order. It stops and returns False at the first step
    ''' whose errData result CheckShori rejects, or once a cancel has been requested.
    ''' </summary>
    Private Function NinshoExec(ByVal argWaitingForm As Z01I01V01.WaitingForm) As Boolean
        Dim errData As New Hashtable
        Dim payFileName As String = String.Empty
        Dim blnResult As Boolean = True

        ' The member and PC IDs go into SystemContext first, because SetupLocalTableB,
        ' UpdateVersion and SetParamFile read them from there.
        Z01I01V01.Configuration.SystemContext.ComMemberID = txtMemberID.Text.Trim()
        Z01I01V01.Configuration.SystemContext.ComPcID = txtPCID.Text.Trim()
        If Configuration.SystemContext.SysInfo.SQLType = Utility.Consts.SQLTYPE.ACCESS Then
            ' For Access, upMaster_org is copied into upMaster. The copy does not overwrite, so it
            ' fails if upMaster already holds files. A failed copy only skips the trace entry, and
            ' linking still runs.
            If AllCopyCsv() Then
                Utility.WriteTraceLog.WriteTraceLog("upMaster_org⇒upMasterフォルダコピー成功", "All")
            End If
            '既存リンクの有無をチェック
            argWaitingForm.SetMessage("リンクテーブル処理中．．")
            Utility.WriteTraceLog.WriteTraceLog("リンクテーブル１実行", "Start")
            Dim upMaster As DirectoryInfo = _
                       New DirectoryInfo(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "upMaster"))
            'リンクテーブルの作成
            If EnsureLinkedCsv() Then
                'CSVファイルを物理削除
                For Each fl As System.IO.FileInfo In upMaster.GetFiles("*")
                    Utility.Core.DeleteFile(fl)
                Next fl
                Utility.WriteTraceLog.WriteTraceLog("リンクテーブル１成功", "End")
            End If
        End If

        'PC判別コード送信データ作成 00
        argWaitingForm.SetMessage("PC判別コード送信データ作成中．．．")
        Dim objA1 As New CenterInterface.PCHanbetsuCDNewReq
        objA1.InstallLMode = LineMode
        If LineMode = c_MODE_OFFLINE Then
            objA1.ExecMode = "RequestOnly"
        End If
        ' The PC identification request gets the full 10-character password. In offline mode it
        ' runs as "RequestOnly".
        blnResult = objA1.Request(txtPassword.Text, payFileName, errData)
        If Not CheckShori(errData) Then
            MessageBox.Show(ErrMessage, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        'ローカルマスタセットアップ処理
        argWaitingForm.SetMessage("ローカルマスタセットアップ処理中．．．")
        ' Must run after the request above and before the master download. It copies the
        ' zero-keyed template rows to the member and PC IDs set at the top of this method.
        blnResult = SetupLocalTable(errData)
        If Not CheckShori(errData) Then
            MessageBox.Show(ErrMessage, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        If LineMode = c_MODE_OFFLINE Then
            'ドライブからデータの取り込み処理 01
            argWaitingForm.SetMessage("ドライブからデータを取り込み中．．．")
            ' Switches the center interface to USB mode for the drive import. btnNinsho_Click
            ' clears this mode after the wait dialog.
            Configuration.SystemContext.CenterIFMode = "USB"
            Dim dtReqUsb As New DataTable
            dtReqUsb.Columns.Add("UserID", Type.GetType("System.String"))
            Dim row As DataRow = dtReqUsb.NewRow()
            row("UserID") = Z01I01V01.Configuration.SystemContext.LoginUserID
            dtReqUsb.Rows.Add(row)
            Dim objA7 As New CenterInterface.UsbImport
            objA7.InstallLMode = LineMode
            blnResult = objA7.Receive(dtReqUsb, errData)
            If Not CheckShori(errData) Then
                MessageBox.Show(ErrMessage, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
        End If

        '共通／個別マスタダウンロード要求  02
        argWaitingForm.SetMessage("共通／個別マスタダウンロード処理中．．．")
        Dim dtResData As New DataTable
        Dim objA2 As New CenterInterface.MasterReq
        objA2.InstallLMode = LineMode
        Dim dtReqData As DataTable = Nothing
        ' Online requests send one row per master version from T070VerInf for categories "01" and
        ' "02". If there are no such rows, dtReqData stays Nothing and is passed that way.
        If LineMode = c_MODE_ONLINE Then
            Dim MstVer As DataTable = Z01I01V01.Entity.T070VerInf.GetMasterVer(New String() {"01", "02"}, String.Empty)
            For Each oldRow As DataRow In MstVer.Rows
                If dtReqData Is Nothing Then
                    dtReqData = New DataTable
                    dtReqData.Columns.Add("MasterCategory", Type.GetType("System.String"))
                    dtReqData.Columns.Add("MasterVersion", Type.GetType("System.String"))
                    dtReqData.Columns.Add("BeforeCheckDate", Type.GetType("System.String"))
                End If
                Dim rowData As DataRow = dtReqData.NewRow
                rowData("MasterCategory") = DBHelper.GetString(oldRow("table_name"))
                rowData("MasterVersion") = DBHelper.GetString(oldRow("update_ver"))
                rowData("BeforeCheckDate") = DBHelper.GetString(oldRow("before_check_date"))
                dtReqData.Rows.Add(rowData)
            Next
        Else
            objA2.ExecMode = "ResponseOnly"
        End If
        blnResult = objA2.Request(dtReqData, dtResData, payFileName, errData)
        ' From here on a failed step returns False without a message box of its own.
        ' btnNinsho_Click then reports the interruption once the dialog does not return OK.
        If Not CheckShori(errData) Then
            Return False
        End If
        'DB接続の初期化処理
        Dim dao As DataAccess = DataAccess.GetInstance
        'マスタ更新要求
        argWaitingForm.SetMessage("共通／個別マスタ更新処理中．．．")
        blnResult = objA2.Update(Nothing, errData)
        If Not CheckShori(errData) Then
            Return False
        End If

        If LineMode = c_MODE_OFFLINE Then
            '追跡番号枠取得  62
            argWaitingForm.SetMessage("追跡番号枠取得処理中．．．")
            Dim objA17 As New CenterInterface.TsuisekiNoNewReq
            objA17.InstallLMode = LineMode
            ' Repeats the tracking-number request in "ResponseOnly" mode. It ends only when a call
            ' leaves the result table as Nothing, or when CheckShori fails.
            Do
                Dim dtResTsuishoki As New DataTable
                objA17.ExecMode = "ResponseOnly"
                blnResult = objA17.KamotsuRequest(Nothing, dtResTsuishoki, payFileName, errData)
                If Not CheckShori(errData) Then
                    Return False
                End If
                If dtResTsuishoki Is Nothing Then
                    Exit Do
                End If
            Loop
        End If
        'バージョン番号更新処理
        UpdateVersion()
        Return True
    End Function

    ''' <summary>
    ''' Replaces the file "yprins" in the application folder with one line "memberID,pcID" written
    ''' as UTF-8 without a BOM. Example: member "12345678" and PC "1234" give "12345678,1234".
    ''' </summary>
    Private Sub SetParamFile()
        Dim sPath As String = My.Application.Info.DirectoryPath
        Dim sFile As String = "yprins"
        Dim strText As String = String.Empty

        If System.IO.File.Exists(System.IO.Path.Combine(sPath, sFile)) Then
            System.IO.File.Delete(System.IO.Path.Combine(sPath, sFile))
        End If

        strText = strText & Z01I01V01.Configuration.SystemContext.ComMemberID & ","

        strText = strText & Z01I01V01.Configuration.SystemContext.ComPcID

        Dim enc As New System.Text.UTF8Encoding(False)
        Dim sw As StreamWriter = New StreamWriter(System.IO.Path.Combine(sPath, sFile), False, enc)

        sw.WriteLine(strText)
        sw.Close()

    End Sub

    ''' <summary>
    ''' Returns False if errData("ReturnCD") is not "0000", and copies errData("ErrorInfo") into
    ''' ErrMessage. It also returns False whenever a cancel has been requested, even if the step
    ''' succeeded. errData must hold both keys.
    ''' </summary>
    Private Function CheckShori(ByVal errData As Hashtable) As Boolean
        Dim ret As Boolean = True
        If errData("ReturnCD") <> RETURN_VALUE_OK Then
            ErrMessage = errData("ErrorInfo").ToString
            ret = False
        End If
        If isCancel Then ret = False
        Return ret
    End Function

    ''' <summary>
    ''' Returns True only if T070MemberDic has at least one row. Any exception, such as a missing
    ''' table, yields False.
    ''' </summary>
    Private Function CheckInstall() As Boolean
        Dim sb As New StringBuilder
        Dim pq As PreparedQuery = Nothing
        Dim ret As Boolean = False
        Dim dtCnt As New DataTable
        Try
            sb.Append("SELECT COUNT(1) FROM T070MemberDic")
            pq = DataAccess.GetInstance.CreatePreparedQuery(sb.ToString())
            pq.Fill(dtCnt)
            If (Utility.Core.ReplaceNullValueAsLong(dtCnt.Rows(0).Item(0), 0) > 0) Then
                ret = True
            End If
        Catch ex As Exception
        Finally
            If pq IsNot Nothing Then pq.Dispose()
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Processes T070VerInf, T070Numbering and T070MenuSetting in that order and stops at the first
    ''' failure. errData then holds the result of the last table tried.
    ''' </summary>
    Private Function SetupLocalTable(ByVal errData As Hashtable) As Boolean

        Dim ret As Boolean = True
        Dim aryTable() As String = New String() {"T070VerInf", "T070Numbering", "T070MenuSetting"}
        For Each table As String In aryTable
            ret = SetupLocalTableB(table, errData)
            If Not ret Then Exit For
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Re-keys one table's template rows (member '00000000', PC '0000') to the current member and
    ''' PC IDs. It first deletes rows already held by those IDs, then inserts copies, then deletes
    ''' the templates. If there are no templates, nothing changes and it still reports success.
    ''' </summary>
    Private Function SetupLocalTableB(ByVal Table As String, ByVal errData As Hashtable) As Boolean
        Dim sbSelect As New StringBuilder
        Dim sbDelete01 As New StringBuilder
        Dim sbDelete02 As New StringBuilder
        Dim sbInsert As New StringBuilder
        Dim pq As PreparedQuery = Nothing
        Dim ret As Boolean = False
        Dim dt As New DataTable

        Try
            sbSelect.Append(" SELECT * FROM " & Table)
            sbSelect.Append(" WHERE com_member_id = '00000000'")
            sbSelect.Append(" AND   com_pc_id     = '0000'")

            pq = DataAccess.GetInstance.CreatePreparedQuery(sbSelect.ToString())
            pq.Fill(dt)

            If dt.Rows.Count > 0 Then
                sbDelete01.Append(" DELETE FROM " & Table)
                ' Removing the current IDs' rows first keeps the copied rows from duplicating
                ' existing ones when authentication is repeated.
                sbDelete01.Append(" WHERE com_member_id = " & Utility.SqlHelper.GetSqlCharForString(Configuration.SystemContext.ComMemberID))
                sbDelete01.Append(" AND   com_pc_id     = " & Utility.SqlHelper.GetSqlCharForString(Configuration.SystemContext.ComPcID))

                pq.Dispose()
                pq = DataAccess.GetInstance.CreatePreparedQuery(sbDelete01.ToString())
                pq.ExecuteNoQuery()

                Dim edit As Boolean = False
                sbInsert.Append(" INSERT INTO " & Table & " (")
                edit = False
                Dim colText As String = String.Empty
                ' The column list comes from the SELECT result, so the INSERT matches the table's
                ' actual columns without naming them by hand.
                For Each col As DataColumn In dt.Columns
                    If edit Then
                        colText = colText & ","
                    End If
                    colText = colText & col.ColumnName
                    edit = True
                Next
                sbInsert.Append(colText)
                sbInsert.Append(" ) SELECT ")
                edit = False
                colText = String.Empty
                For Each col As DataColumn In dt.Columns
                    If edit Then
                        colText = colText & ","
                    End If
                    ' Only the two key columns are replaced with literal values. Every other
                    ' column is copied as it is. Example: columns (com_member_id, com_pc_id, ver)
                    ' give SELECT <member literal>,<pc literal>,ver.
                    If col.ColumnName = "com_member_id" Then
                        colText = colText & Utility.SqlHelper.GetSqlCharForString(Configuration.SystemContext.ComMemberID)
                    ElseIf col.ColumnName = "com_pc_id" Then
                        colText = colText & Utility.SqlHelper.GetSqlCharForString(Configuration.SystemContext.ComPcID)
                    Else
                        colText = colText & col.ColumnName
                    End If
                    edit = True
                Next
                sbInsert.Append(colText)
                sbInsert.Append(" FROM " & Table)
                sbInsert.Append(" WHERE com_member_id = '00000000'")
                sbInsert.Append(" AND   com_pc_id     = '0000'")
                pq.Dispose()
                pq = DataAccess.GetInstance.CreatePreparedQuery(sbInsert.ToString())
                pq.ExecuteNoQuery()

                ' The templates are deleted last. A later run therefore finds none and leaves the
                ' re-keyed rows as they are.
                sbDelete02.Append(" DELETE FROM " & Table)
                sbDelete02.Append(" WHERE com_member_id = '00000000'")
                sbDelete02.Append(" AND   com_pc_id     = '0000'")
                pq.Dispose()
                pq = DataAccess.GetInstance.CreatePreparedQuery(sbDelete02.ToString())
                pq.ExecuteNoQuery()
            End If
            _ReturnCD = RETURN_VALUE_OK
            _ErrorInfo = String.Empty
            ret = True
        Catch ex As Exception
            _ReturnCD = "-1"
            _ErrorInfo = ex.Message
        Finally
            ' errData is always cleared and refilled, whether the table succeeded or threw, so
            ' CheckShori sees only this table's outcome.
            errData.Clear()
            errData.Add("ReturnCD", _ReturnCD)
            errData.Add("ErrorInfo", _ErrorInfo)
            If Not pq Is Nothing Then
                pq.Dispose()
            End If
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Returns the MD5 hash of the UTF-8 bytes of strBuff as lower-case hex, two characters per
    ''' byte, giving 32 characters.
    ''' </summary>
    Private Function GetHashValue(ByVal strBuff As String) As String
        Dim bCurrentByte As Byte
        Dim bHashMD5Value() As Byte
        Dim strHashMD5Value As String

        strHashMD5Value = String.Empty

        Dim objEncoding As Encoding = Encoding.UTF8
        Dim bSrcBuff() As Byte = objEncoding.GetBytes(strBuff)

        Dim objMD5Provider As New MD5CryptoServiceProvider()
        bHashMD5Value = objMD5Provider.ComputeHash(bSrcBuff)
        Dim objSB As New StringBuilder
        For Each bCurrentByte In bHashMD5Value
            objSB.Append(bCurrentByte.ToString("x2"))
        Next
        strHashMD5Value = objSB.ToString()
        Return strHashMD5Value

    End Function

    ''' <summary>
    ''' Stamps before_check_date for the current member and PC IDs with the local time as a 14-digit
    ''' yyyyMMddHHmmss string. Only an ApplicationException is logged here before it is rethrown.
    ''' </summary>
    Private Sub UpdateVersion()
        Dim sb As New StringBuilder
        Dim pq As PreparedQuery = Nothing

        sb.AppendLine(" UPDATE T070VerInf SET")
        sb.AppendLine(" before_check_date = " & Utility.SqlHelper.GetSqlCharForString(Now.ToString("yyyyMMddHHmmss")))
        sb.AppendLine(" WHERE com_member_id = " & Utility.SqlHelper.GetSqlCharForString(Z01I01V01.Configuration.SystemContext.ComMemberID))
        sb.AppendLine(" AND   com_pc_id = " & Utility.SqlHelper.GetSqlCharForString(Z01I01V01.Configuration.SystemContext.ComPcID))
        Try
            pq = DataAccess.GetInstance.CreatePreparedQuery(sb.ToString())
            pq.ExecuteNoQuery()
        Catch ex As ApplicationException
            Z01I01V01.Utility.WriteErrLog.WriteErrLog(ex, False)
            Throw ex
        Finally
            If Not pq Is Nothing Then
                pq.Dispose()
            End If
        End Try
    End Sub

    Private Sub txtPCID_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPCID.KeyPress
        ' Accepts only the digits '0' to '9' (code points 0x30 to 0x39) and Backspace. Every other
        ' typed key is suppressed.
        If (e.KeyChar < ChrW(&H30) Or e.KeyChar > ChrW(&H39)) And (e.KeyChar <> vbBack) Then
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' リンクテーブルの作成
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EnsureLinkedCsv() As Boolean
        ' Opens labelprint.accdb through DAO with the configured Access password. It links each
        ' "_*.csv" in upMaster as a text table and returns False after logging if any step throws.
        Dim Ret As Boolean
        Dim aDir As String = My.Application.Info.DirectoryPath
        Dim aCon As String = System.IO.Path.Combine(aDir, "labelprint.accdb")
        Dim dbPath As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "upMaster")
        Dim upMaster As DirectoryInfo = _
                    New DirectoryInfo(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "upMaster"))
        Dim nDb As Microsoft.Office.Interop.Access.Dao.Database = Nothing
        Dim nTd As Microsoft.Office.Interop.Access.Dao.TableDef = Nothing
        ' Text ISAM connect string with no header row, code page 65001 (UTF-8), and the upMaster
        ' folder as its database. Existing links are compared against this string.
        Dim constText As String = "Text;TEXT;HDR=NO;CharacterSet=65001;DATABASE=" & dbPath
        Try
            Dim engine As New Microsoft.Office.Interop.Access.Dao.DBEngineClass
            Dim ws As Microsoft.Office.Interop.Access.Dao.Workspace = engine.Workspaces.Item(0)
            nDb = ws.OpenDatabase( _
                        aCon, _
                        False, _
                        False, _
                        "MS Access;pwd=" & jp.pelrora.LabelPrintClient.Z01I01V01.Configuration.SystemContext.SysInfo.AccessPassword)

            'ローカルテーブルにリンクを作成 '
            For Each fi As System.IO.FileInfo In upMaster.GetFiles("_*.csv")
                ' The link name drops every underscore and the ".csv" suffix, then adds "A".
                ' Example: "_T070Item.csv" becomes "T070ItemA".
                Dim linkName As String = fi.Name.Replace("_", String.Empty).Replace(".csv", String.Empty) & "A"
                Dim sourceName As String = fi.Name
                Z01I01V01.Utility.WriteTraceLog.WriteTraceLog("既存リンクの確認:linkName" & " = " & linkName, "Start")
                If TableExists(nDb, linkName) Then
                    Dim curTd As Microsoft.Office.Interop.Access.Dao.TableDef = nDb.TableDefs(linkName)
                    ' An existing link is kept only if its connect string matches, ignoring case,
                    ' and its source file name matches exactly. Otherwise it is deleted and
                    ' created again.
                    Dim flg01 As Boolean = String.Equals(curTd.Connect, constText, StringComparison.OrdinalIgnoreCase)
                    Dim flg02 As Boolean = String.Equals(curTd.SourceTableName, sourceName)
                    If flg01 AndAlso flg02 Then
                        Z01I01V01.Utility.WriteTraceLog.WriteTraceLog("接続先変更なし:linkName" & " = " & linkName, "True")
                    Else
                        Z01I01V01.Utility.WriteTraceLog.WriteTraceLog("リンク削除:linkName" & " = " & linkName, "False")
                        '   リンクテーブルの削除
                        SafeDeleteTable(nDb, linkName)

                        ' リンクテーブルの再作成
                        Z01I01V01.Utility.WriteTraceLog.WriteTraceLog("リンク張り直し:linkName" & " = " & linkName, "")
                        nTd = nDb.CreateTableDef(linkName)
                        nTd.SourceTableName = sourceName
                        nTd.Connect = constText
                        nDb.TableDefs.Append(nTd)
                        nDb.TableDefs.Refresh()
                    End If
                Else
                    ' 存在しなければ新規作成
                    Z01I01V01.Utility.WriteTraceLog.WriteTraceLog("リンクテーブル新規作成:linkName" & " = " & linkName, "")
                    nTd = nDb.CreateTableDef(linkName)
                    nTd.SourceTableName = sourceName
                    nTd.Connect = constText
                    nDb.TableDefs.Append(nTd)
                    nDb.TableDefs.Refresh()
                End If
            Next
            Ret = True
        Catch ex As Exception
            Z01I01V01.Utility.WriteErrLog.WriteErrLog(ex, False)
            Ret = False
        Finally
            Try
                ' Only the last TableDef created is held in nTd. Each release is wrapped in its
                ' own Try, so a cleanup error cannot hide the result.
                If nTd IsNot Nothing Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(nTd)
            Catch ignor As Exception
            End Try
            Try
                If nDb IsNot Nothing Then
                    nDb.Close()
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(nDb)
                End If
            Catch ignor As Exception
            End Try
        End Try
        Return Ret
    End Function

    ''' <summary>
    ''' 新ディレクトリ（upMaster_org）にある全CSVファイルを物理コピーする
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AllCopyCsv() As Boolean
        ' Copies upMaster_org into upMaster without overwriting. Any failure, such as a missing
        ' source or an existing file, is logged and returns False.
        Dim dbPath As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "upMaster")
        Dim upMasterOrgDir As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "upMaster_org")
        Try
            My.Computer.FileSystem.CopyDirectory(upMasterOrgDir, dbPath)
        Catch ex As Exception
            Z01I01V01.Utility.WriteErrLog.WriteErrLog(ex, False)
            Return False
        End Try
        Return True
    End Function

#Region "テーブル処理"
    ''' <summary>
    ''' Matches table names ignoring case by scanning every TableDef.
    ''' </summary>
    Private Function TableExists(ByVal db As Microsoft.Office.Interop.Access.Dao.Database, ByVal tableName As String) As Boolean
        For Each td As Microsoft.Office.Interop.Access.Dao.TableDef In db.TableDefs
            If td.Name.Equals(tableName, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Errors are swallowed. If the delete fails, the Append that follows in EnsureLinkedCsv throws
    ''' instead, and that Catch reports it.
    ''' </summary>
    Private Sub SafeDeleteTable(ByVal db As Microsoft.Office.Interop.Access.Dao.Database, ByVal tableName As String)
        Try
            db.TableDefs.Delete(tableName)
        Catch ex As Exception
        End Try
    End Sub
#End Region
End Class
