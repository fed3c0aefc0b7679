' Runs a start-up and login screen: Main prepares SystemContext and runs the form, Initialize
' picks the HTML page and creates the service object, and InitializeForm chooses between a
' relaunch that carries a ten-field command-line argument and a normal start. Both kinds of start
' check the member rows, the lock file and the program versions. Then they either hand off to
' 420107K01P01V02.EXE and exit, or run the center synchronisation in ProcessWithWaitingForm behind
' a WaitingForm. Starts that get past these checks end with the shrjis initialise and end calls
' and CheckCenterInterface. The login button stores the group, password and flags in
' SystemContext, hides this form and opens the policy or menu form. The fields service, isCancel,
' the backup settings and htmlFile are shared across these steps, and closing the form kills the
' whole process.
Imports jp.pelrora.LabelPrintClient.Z01I01V01
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Configuration
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Entity
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Utility
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Biz
Imports System.IO
Imports jp.pelrora.LabelPrintClient.Z02I01V01
Imports jp.pelrora.LabelPrintClient.K01P02V01
Imports Byd.Connection

''' <summary>
''' Form whose fields carry state between Initialize, InitializeForm, the two WaitingForm callbacks
''' and the login handler. The switch strings passed to WaitingForm ("shrjis", "BackUpDatabase") are
''' the ones the two-argument ProcessWithWaitingForm tests for.
''' </summary>
Public Class Frm420107K01P01V01

#Region "フィールド"
    ''' <summary>画面名</summary>
    Const PG_NM As String = "ゆうパックプリントＲ"

    ''' <summary>
    ''' Created in Initialize and used by InitializeForm, CheckPrgVersion and ProcessWithWaitingForm
    ''' for the lock file, version comparison and copy operations, so it is Nothing until Initialize
    ''' has run.
    ''' </summary>
    Private service As Svc420107K01P01V01 = Nothing

    ''' <summary>
    ''' Set to True only by CancelWaitingForm and polled after each center step in
    ''' ProcessWithWaitingForm. Each abort resets it to False, so the next synchronisation does not
    ''' start out already cancelled.
    ''' </summary>
    Private isCancel As Boolean = False

    ''' <summary>
    ''' Success code compared with field 8 of the relaunch argument in InitializeForm.
    ''' </summary>
    Private Const RETURN_VALUE_OK As String = "0000"
    ''' <summary>
    ''' Filled by GetBackUPSetting from the backup settings row. An empty value means no start-up
    ''' backup, because BackUPStartup only acts on "1".
    ''' </summary>
    Dim startup_backup_kbn As String = String.Empty
    Dim exit_backup_kbn As String = String.Empty
    ''' <summary>
    ''' Folder where BackUPStartup prunes old zip files. Left empty when no settings row exists, so
    ''' Directory.Exists fails and pruning is skipped.
    ''' </summary>
    Dim backupPath As String = String.Empty
    ''' <summary>
    ''' Retention in days. It defaults to 5 but is replaced by the row value, or 0 when that value
    ''' is null, once a backup settings row exists, and 0 turns pruning off.
    ''' </summary>
    Dim hojidate As Integer = 5
    ''' <summary>
    ''' Full path of the page shown in ctrHtml. It stays empty when the settings row is missing, and
    ''' Navigate then receives an empty string.
    ''' </summary>
    Private htmlFile As String = String.Empty
    ''' <summary>
    ''' Only the existence of a file with this name in the application folder matters, and its
    ''' content is never read.
    ''' </summary>
    Private Const AddressExcludeFile As String = "jogai"
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' 初期処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        Me.InitializeComponent()

    End Sub
#End Region

#Region "フォーム　ロード"

    ''' <summary>
    ''' Entry point on a single-threaded apartment, which WinForms and the COM DAO objects used in
    ''' EnsureLinkedCsv expect.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main()

        ' When SystemContext cannot be initialised, the process ends with the current exit code
        ' before any form is created.
        If Not SystemContext.Initialize Then
            Environment.Exit(Environment.ExitCode)
        End If

        ' Visual styles must be enabled before the first form is created for them to apply to its
        ' controls.
        System.Windows.Forms.Application.EnableVisualStyles()

        Dim myForm = New Frm420107K01P01V01()
        System.Windows.Forms.Application.Run(myForm)

    End Sub

    ''' <summary>
    ''' フォーム初期化処理
    ''' </summary>
    ''' <remarks>サブフォーム呼出時に実行</remarks>
    Protected Overrides Sub Initialize()

        ' 基本クラスの処理を実行
        MyBase.Initialize()
        ' Any failure here shows its message and ends the process, so the form never runs with
        ' service left as Nothing.
        Try
            ' Sets SystemContext.AddressExcludeFlg from the mere presence of the exclusion marker
            ' file next to the executable.
            If File.Exists(Path.Combine(My.Application.Info.DirectoryPath, AddressExcludeFile)) Then
                SystemContext.AddressExcludeFlg = True
            Else
                SystemContext.AddressExcludeFlg = False
            End If

            ' Settings row with keys "22" and "1": CONSTANT01 is a folder and CONSTANT02 a file
            ' name under it. For example, CONSTANT01 "A" and CONSTANT02 "B.htm" give
            ' StartupPath\A\B.htm.
            Dim sigRow As DataRow = T070SigStgMst.FindByPrimaryKey("22", "1")
            If sigRow IsNot Nothing Then
                htmlFile = Application.StartupPath & "\" & DBHelper.GetString(sigRow("CONSTANT01")) & "\" & DBHelper.GetString(sigRow("CONSTANT02"))
                ' With SQL Server the page is read from ApplicationDrive instead. When that copy
                ' is missing, the whole local folder is copied there with overwrite on, so the
                ' next start finds it.
                If SystemContext.SysInfo.SQLType = SqlType.SQL_SERVER Then
                    htmlFile = SystemContext.SysInfo.ApplicationDrive & "\" & DBHelper.GetString(sigRow("CONSTANT01")) & "\" & DBHelper.GetString(sigRow("CONSTANT02"))
                    If IO.File.Exists(htmlFile) = False Then
                        My.Computer.FileSystem.CopyDirectory(Application.StartupPath & "\" & DBHelper.GetString(sigRow("CONSTANT01")), SystemContext.SysInfo.ApplicationDrive & "\" & DBHelper.GetString(sigRow("CONSTANT01")), True)
                    End If
                End If

            End If

            ' Runs even when no settings row exists, in which case htmlFile is still empty.
            ctrHtml.Navigate(htmlFile)
            '認証前メニューは常に表示する
            Me.Text = Frm420107K01P01V01.PG_NM

            '保守操作クラス
            service = New Svc420107K01P01V01()

        Catch ex As Exception
            ' Exit Sub after Environment.Exit is never reached, because the process has already
            ' ended.
            MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(Environment.ExitCode)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' 初期表示制御
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeForm()
        ' 基本クラスの処理を実行
        MyBase.InitializeForm()

        'グループ名設定
        Dim groupDt As DataTable = T070GrpLinMst.GetAllData()
        ' When login groups exist, the group and password controls are shown and a blank row is
        ' put at index 0. SelectedIndex 0 therefore means no group, which btnLogin_Click tests
        ' with SelectedIndex > 0.
        If groupDt.Rows.Count > 0 Then
            Me.lblGroup.Visible = True
            Me.cmbGroup.Visible = True
            Me.lblPassword.Visible = True
            Me.txtPassword.Visible = True
            Dim ndr As DataRow = groupDt.NewRow
            ' The blank row gets an empty name and a single-space id, the same value
            ' btnLogin_Click stores as LoginGroupID when no group is chosen.
            ndr("login_group_nm") = ""
            '2015/06/17 追加 ST
            ndr("login_group_id") = Microsoft.VisualBasic.Space(1)
            '2015/06/17 追加 ED
            groupDt.Rows.InsertAt(ndr, 0)
            'グループ名を表示し、グループIDを値とする
            Me.cmbGroup.DisplayMember = "login_group_nm"
            ' DisplayMember and ValueMember are set before DataSource, so the binding uses these
            ' columns from the start.
            Me.cmbGroup.ValueMember = "login_group_id"

            Me.cmbGroup.DataSource = groupDt
            'フォーカス
            Me.cmbGroup.SetFocus()
        Else
            ' With no groups the controls stay hidden, and because cmbGroup.Visible is False,
            ' btnLogin_Click always takes its no-group path.
            Me.lblGroup.Visible = False
            Me.cmbGroup.Visible = False
            Me.lblPassword.Visible = False
            Me.txtPassword.Visible = False
        End If

        ' The first command-line argument is a comma-separated list and must have exactly 10
        ' fields. Field 0 is the member ID, 1 the PC ID, 7 a version to record, 8 the result code
        ' and 9 the error text. Any other count skips this whole block and goes to the common
        ' tail.
        Dim args As String() = Nothing
        'コマンドでパラメータ設定
        If Environment.GetCommandLineArgs().Length > 1 Then
            ' A plain comma split, so a field containing a comma changes the count and the whole
            ' relaunch block is skipped.
            args = Environment.GetCommandLineArgs()(1).Split(",")
            If args IsNot Nothing AndAlso args.Length = 10 Then

                ' Member and PC ids come from the argument. An empty member id is refilled from
                ' the first T070UsrLinMst row, and the PC id is refilled along with it.
                SystemContext.ComMemberID = args(0)
                SystemContext.ComPcID = args(1)

                If SystemContext.ComMemberID.Trim() = String.Empty Then
                    Dim resultMemberDt As DataTable = Entity.T070UsrLinMst.GetUserLinMstData
                    If resultMemberDt.Rows.Count = 0 Then
                        ' Stops without the common tail, so neither the shrjis calls nor
                        ' CheckCenterInterface run on this path.
                        MessageBox.Show(MessageManger.GetMessage("E0742019014"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    Else
                        SystemContext.ComMemberID = Core.ReplaceNullValueAsString(resultMemberDt.Rows(0)("com_member_id"), String.Empty)
                        SystemContext.ComPcID = Core.ReplaceNullValueAsString(resultMemberDt.Rows(0)("com_pc_id"), String.Empty)
                    End If
                End If
                ' Only the exact text "0000" counts as success, and any other code falls through
                ' to the error message and the common tail.
                If args(8) = RETURN_VALUE_OK Then
                    ' Shared data access instance handed to UpdateVer to record the version before
                    ' the member row is read.
                    Dim dao As Byd.Connection.DataAccess = DataAccess.GetInstance


                    ' An empty version field records nothing. Otherwise T070VerInf category "06"
                    ' with key space is updated to args(7).
                    If (args(7) <> String.Empty) Then
                        Entity.T070VerInf.UpdateVer(dao, args(7), {"06"}, Microsoft.VisualBasic.Space(1), 1)
                    End If

                    ' Current member row. A null env_kbn counts as "1", which takes the
                    ' no-synchronisation path.
                    Dim OnlyRow As DataRow = Entity.T070MemberDic.GetCurrentComMemberInfo()
                    If Not OnlyRow Is Nothing Then
                        ' env_kbn "1" skips the center synchronisation: a trading stop flag closes
                        ' the form, otherwise the lock file is removed, shrjis runs and the method
                        ' returns early so the common tail does not repeat these calls.
                        If Utility.Core.ReplaceNullValueAsString(OnlyRow("env_kbn"), "1") = "1" Then

                            If DBHelper.GetString(OnlyRow("trd_stop_kbn")) = "1" Then
                                ' The lock file is removed before every close on this path, so the
                                ' next start does not find it held.
                                service.DeleteLockFile()
                                MessageBox.Show(MessageManger.GetMessage("E0742019047"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Me.Close()
                                Exit Sub
                            End If

                            service.DeleteLockFile()

                            ' ShowDialog blocks until the two-argument ProcessWithWaitingForm has
                            ' run Set_shrjis for the "shrjis" switch.
                            Dim WaitingForm_setShrjis As New WaitingForm(Me, "shrjis")
                            WaitingForm_setShrjis.ShowDialog()

                            ' shr_jis修正 2014/08/30
                            Set_shrjis_End()

                            ' CheckCenterInterface itself returns at once when
                            ' SystemContext.MemberDic has env_kbn "1", so it may do nothing here.
                            CheckCenterInterface()

                            ' Early return keeps the common tail from running the shrjis sequence
                            ' a second time.
                            Exit Sub
                        End If
                    Else
                        ' A member with no current row is looked up in the previous ledger. Unless
                        ' that row has env_kbn "1", the sync still runs and the current row is
                        ' read again after it.
                        OnlyRow = Entity.T070MemberDic.GetCurrentComMemberInfoPrev()

                        ' Same env_kbn "1" handling as above, applied to the previous-ledger row.
                        If Not OnlyRow Is Nothing Then
                            If Utility.Core.ReplaceNullValueAsString(OnlyRow("env_kbn"), "1") = "1" Then
                                If DBHelper.GetString(OnlyRow("trd_stop_kbn")) = "1" Then
                                    service.DeleteLockFile()
                                    MessageBox.Show(MessageManger.GetMessage("E0742019047"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Me.Close()
                                    Exit Sub
                                End If
                                service.DeleteLockFile()

                                Dim WaitingForm_setShrjis As New WaitingForm(Me, "shrjis")
                                WaitingForm_setShrjis.ShowDialog()

                                ' shr_jis修正 2014/08/30
                                Set_shrjis_End()

                                CheckCenterInterface()

                                Exit Sub
                            End If

                        Else
                            ' No row in either the current or the previous ledger: the lock file
                            ' is removed and the form closes, which kills the process.
                            service.DeleteLockFile()
                            MessageBox.Show("会員台帳マスタがありません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Me.Close()
                            Exit Sub
                        End If
                    End If
                    ' With SQL Server, a lock held by another PC stops the relaunch path. Unlike
                    ' the normal start, a Success status creates no lock here.
                    If SystemContext.SysInfo.SQLType = SqlType.SQL_SERVER Then
                        Dim LockPC As String = String.Empty
                        If service.CheckLockFile(LockPC) = Z01I01V01.Entity.T070XclCtl.LockStatus.Other Then
                            MessageBox.Show(MessageManger.GetMessage("E0742019056", LockPC), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Me.Close()

                            Exit Sub
                        End If
                    End If
                    ' A WaitingForm without a switch drives the one-argument
                    ' ProcessWithWaitingForm, the center synchronisation. Its result is ignored,
                    ' and the member row is checked again instead.
                    Dim WaitingForm_connectCenterInterface_Html2 As New WaitingForm(Me)
                    WaitingForm_connectCenterInterface_Html2.ShowDialog()
                    ' The page is loaded again after synchronisation, which may have replaced
                    ' files under its folder.
                    ctrHtml.Navigate(htmlFile)

                    ' Synchronisation may have replaced the member rows, so the current row is
                    ' read again. A missing row now means the ledger has expired.
                    OnlyRow = Entity.T070MemberDic.GetCurrentComMemberInfo()


                    If OnlyRow Is Nothing Then
                        service.DeleteLockFile()
                        MessageBox.Show("会員台帳の有効期限が切れています。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.Close()
                        Exit Sub
                    End If
                    ' A trading stop set by the synchronisation closes the form just as it does
                    ' before synchronisation.
                    If DBHelper.GetString(OnlyRow("trd_stop_kbn")) = "1" Then
                        service.DeleteLockFile()
                        MessageBox.Show(MessageManger.GetMessage("E0742019047"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.Close()
                        Exit Sub
                    End If

                Else
                    ' The error text is shown, and the flow still reaches the common tail.
                    MessageBox.Show(args(9), "エラー", MessageBoxButtons.OK)
                End If

            End If
        Else
            '確認ダイアログ
            Dim resultMemberDt As DataTable = Entity.T070UsrLinMst.GetUserLinMstData
            ' Normal start: ids come from the first T070UsrLinMst row, and with no row the method
            ' returns without the common tail.
            If resultMemberDt.Rows.Count = 0 Then
                MessageBox.Show(MessageManger.GetMessage("E0742019014"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            Else
                SystemContext.ComMemberID = Core.ReplaceNullValueAsString(resultMemberDt.Rows(0)("com_member_id"), String.Empty)
                SystemContext.ComPcID = Core.ReplaceNullValueAsString(resultMemberDt.Rows(0)("com_pc_id"), String.Empty)

                ' Backup settings must be loaded before BackUPStartup reads them. Both run only on
                ' the normal start, not on a relaunch.
                GetBackUPSetting()
                BackUPStartup()

                If SystemContext.SysInfo.SQLType = SqlType.SQL_SERVER Then
                    ' Stays "0.0.0" when T070VerInf has no category "06" master row. Otherwise it
                    ' takes update_ver of the first row only.
                    Dim PrgVer As String = "0.0.0"
                    Dim VerInf As DataTable = Entity.T070VerInf.GetMasterVer({"06"}, String.Empty)
                    If VerInf IsNot Nothing Then
                        For Each nrwVerInf As DataRow In VerInf.Rows
                            PrgVer = DBHelper.GetString(nrwVerInf("update_ver"))
                            Exit For
                        Next
                    End If
                    ' When VersionComp reports VerUpper for the master and client versions,
                    ' control passes to the updater: lock check, copy from server to local,
                    ' relaunch.
                    If service.VersionComp(PrgVer, SystemContext.SysInfo.ClientVersion) = Svc420107K01P01V01.VerCmpStatus.VerUpper Then
                        Dim LockPC As String = String.Empty
                        ' A lock held by another PC blocks the update, and the form closes with
                        ' that PC's name in the message.
                        If service.CheckLockFile(LockPC) = Z01I01V01.Entity.T070XclCtl.LockStatus.Other Then
                            MessageBox.Show(MessageManger.GetMessage("E0742019056", LockPC), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Me.Close()

                            Exit Sub
                        End If

                        ' After a successful copy, nine comma-separated fields are built. The
                        ' group id and name are emptied first, so fields 3 and 4 are empty.
                        If service.CopyToLocal(SystemContext.SysInfo.ClientVersion, PrgVer) = True Then
                            Dim CustRow As DataRow = Entity.T070VerInf.FindByPrimaryKey(SystemContext.ComMemberID, SystemContext.ComPcID, "06", Microsoft.VisualBasic.Space(1))
                            SystemContext.LoginGroupID = String.Empty
                            SystemContext.LoginGroupNM = String.Empty
                            ' The last field is ClientVersion with "COPY" appended and no comma
                            ' between them, so a client version "1.0" gives "1.0COPY".
                            Dim comboArgs As String = SystemContext.ComMemberID.Trim() & "," &
                                SystemContext.ComPcID.Trim() & "," &
                                SystemContext.LoginGroupID.Trim() & "," &
                                SystemContext.LoginGroupNM.Trim() & "," &
                                SystemContext.CommonCust.ToString() & "," &
                                SystemContext.CommonPdt.ToString() & "," &
                                SystemContext.CommonKiji.ToString() & "," &
                                PrgVer & "," &
                                SystemContext.SysInfo.ClientVersion & "COPY"
                            ' Starts the updater from the application folder, then ends this
                            ' process so nothing below runs.
                            Process.Start(Path.Combine(My.Application.Info.DirectoryPath, "420107K01P01V02.EXE"), comboArgs)
                            Environment.Exit(Environment.ExitCode)
                        Else
                            ' A failed server-to-local copy closes the form and skips the updater.
                            MessageBox.Show(MessageManger.GetMessage("E0742019059", "サーバ", "ローカル"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)

                            Me.Close()
                            Exit Sub
                        End If

                    End If
                End If
                ' Same member-row gate as on the relaunch path, plus the MDB link refresh and the
                ' program version check.
                Dim OnlyRow As DataRow = Entity.T070MemberDic.GetCurrentComMemberInfo()
                If Not OnlyRow Is Nothing Then
                    If Utility.Core.ReplaceNullValueAsString(OnlyRow("env_kbn"), "1") = "1" Then

                        ' MDB only: upMaster_org is copied whole into upMaster (flag 1, so dt is
                        ' never read), linked into the database, and the staging files are then
                        ' deleted.
                        If SystemContext.SysInfo.SQLType = SqlType.MDB Then
                            Dim dt As DataTable = Nothing
                            If CopyCsv(dt, 1) = True Then
                                Utility.WriteTraceLog.WriteTraceLog("upMaster_org⇒upMasterフォルダコピー（オフライン会員）成功", "All")
                            End If

                            '-----------------
                            ' リンクテーブルの作成

                            Utility.WriteTraceLog.WriteTraceLog("リンクテーブル（オフライン会員）実行", "Start")

                            Dim dir As New System.IO.DirectoryInfo(IO.Path.Combine(My.Application.Info.DirectoryPath, "upMaster"))

                            ' Staging files are deleted only after a successful link. After a
                            ' failure they remain, and the next whole-folder copy then meets
                            ' existing files.
                            If EnsureLinkedCsv() = True Then

                                For Each fi As System.IO.FileInfo In dir.GetFiles("*")
                                    Core.DeleteFile(fi)
                                Next
                                Utility.WriteTraceLog.WriteTraceLog("リンクテーブル（オフライン会員）成功", "End")
                            End If

                        End If


                        ' Trading stop is checked after the link refresh, so the links are updated
                        ' even when the form then closes.
                        If DBHelper.GetString(OnlyRow("trd_stop_kbn")) = "1" Then
                            service.DeleteLockFile()
                            MessageBox.Show(MessageManger.GetMessage("E0742019047"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Me.Close()
                            Exit Sub
                        End If

                        ' CheckPrgVersion may itself start the updater and end the process. It
                        ' returns False when the version row is missing or a copy fails.
                        If CheckPrgVersion() = False Then
                            Me.Close()
                            Exit Sub
                        End If

                        ' The remaining steps match the relaunch path: remove the lock, run
                        ' shrjis, check the interface markers, return early.
                        service.DeleteLockFile()

                        Dim WaitingForm_setShrjis As New WaitingForm(Me, "shrjis")
                        WaitingForm_setShrjis.ShowDialog()

                        ' shr_jis修正 2014/08/30
                        Set_shrjis_End()

                        CheckCenterInterface()

                        Exit Sub
                    End If
                Else
                    ' No current row: the previous ledger is tried, with the same handling as the
                    ' relaunch path.
                    OnlyRow = Entity.T070MemberDic.GetCurrentComMemberInfoPrev()
                    If Not OnlyRow Is Nothing Then
                        If Utility.Core.ReplaceNullValueAsString(OnlyRow("env_kbn"), "1") = "1" Then

                            If DBHelper.GetString(OnlyRow("trd_stop_kbn")) = "1" Then
                                service.DeleteLockFile()
                                MessageBox.Show(MessageManger.GetMessage("E0742019047"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Me.Close()
                                Exit Sub
                            End If
                            service.DeleteLockFile()

                            Dim WaitingForm_setShrjis As New WaitingForm(Me, "shrjis")
                            WaitingForm_setShrjis.ShowDialog()

                            ' shr_jis修正 2014/08/30
                            Set_shrjis_End()

                            CheckCenterInterface()

                            Exit Sub
                        End If

                    Else
                        ' Neither ledger has a row for this member, so the form closes.
                        service.DeleteLockFile()
                        MessageBox.Show("会員台帳マスタがありません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.Close()
                        Exit Sub
                    End If
                End If
                ' Before synchronising on SQL Server: a lock held by another PC stops, a free lock
                ' is created for this PC, and any other status continues without creating one.
                If SystemContext.SysInfo.SQLType = SqlType.SQL_SERVER Then
                    Dim LockPC As String = String.Empty
                    Dim lckRet As Z01I01V01.Entity.T070XclCtl.LockStatus = service.CheckLockFile(LockPC)
                    If lckRet = Z01I01V01.Entity.T070XclCtl.LockStatus.Other Then
                        MessageBox.Show(MessageManger.GetMessage("E0742019056", LockPC), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Me.Close()
                        Exit Sub
                    ElseIf lckRet = Z01I01V01.Entity.T070XclCtl.LockStatus.Success Then
                        service.CreateLockFile()
                    End If

                End If
                ' Center synchronisation through the one-argument ProcessWithWaitingForm. The page
                ' is reloaded afterwards.
                Dim WaitingForm_connectCenterInterface_Html As New WaitingForm(Me)
                WaitingForm_connectCenterInterface_Html.ShowDialog()
                ctrHtml.Navigate(htmlFile)

                ' Member rows may have changed during synchronisation, so expiry and trading stop
                ' are checked again.
                OnlyRow = Entity.T070MemberDic.GetCurrentComMemberInfo()


                If OnlyRow Is Nothing Then
                    service.DeleteLockFile()
                    MessageBox.Show("会員台帳の有効期限が切れています。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close()
                    Exit Sub
                End If
                If DBHelper.GetString(OnlyRow("trd_stop_kbn")) = "1" Then
                    service.DeleteLockFile()
                    MessageBox.Show(MessageManger.GetMessage("E0742019047"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close()
                    Exit Sub
                End If

            End If


        End If

        ' Common tail, reached when the argument count is not 10, when the relaunch result code is
        ' not "0000", and after a normal or relaunch synchronisation that passed its checks.
        service.DeleteLockFile()
        ' The "shrjis" switch makes the WaitingForm call Set_shrjis, and Set_shrjis_End must
        ' follow after the dialog closes.
        Dim WaitingForm_shrjis As New WaitingForm(Me, "shrjis")
        WaitingForm_shrjis.ShowDialog()

        ' shr_jis修正 2014/08/30
        Set_shrjis_End()

        CheckCenterInterface()


    End Sub

    ''' <summary>
    ''' With no settings row the fields keep their defaults, so BackUPStartup neither prunes nor
    ''' backs up.
    ''' </summary>
    Private Sub GetBackUPSetting()
        Dim nrwMstBkupRestore As DataRow = T070MstBkupRestore.FindByPrimaryKey()
        If nrwMstBkupRestore IsNot Nothing Then
            startup_backup_kbn = DBHelper.GetString(nrwMstBkupRestore("startup_backup_kbn"))
            exit_backup_kbn = DBHelper.GetString(nrwMstBkupRestore("exit_backup_kbn"))
            backupPath = DBHelper.GetString(nrwMstBkupRestore("backup_path"))
            hojidate = Utility.Core.ReplaceNullValueAsInteger(nrwMstBkupRestore("hoji_date"), 0)
        End If
    End Sub

    Private Sub BackUPStartup()
        ' Pruning needs a positive retention and an existing folder, and only zip files in its top
        ' level are looked at.
        If hojidate > 0 And Directory.Exists(backupPath) Then
            Dim currDate As Date = Now.Date()
            Dim targetFolder As New IO.DirectoryInfo(backupPath)
            Dim fi As FileInfo
            Dim folderDate As String
            For Each fi In targetFolder.GetFiles("*.zip")
                ' Names must be longer than 14 characters, and their first eight characters are
                ' read as yyyyMMdd. Names that do not form a valid date are left alone.
                If fi.Name.Length > 14 Then
                    folderDate = fi.Name.Substring(0, 4) & "/" & fi.Name.Substring(4, 2) & "/" & fi.Name.Substring(6, 2)
                    ' Deleted when older than the retention: with hojidate 5, a file dated 7 days
                    ' ago goes (7 > 5), while one dated 5 days ago stays.
                    If IsDate(folderDate) AndAlso DateDiff(DateInterval.Day, CDate(folderDate), currDate) > hojidate Then
                        Core.DeleteFile(fi.FullName)
                    End If
                End If
            Next
        End If
        ' Start-up backup only for kbn "1". It runs through the "BackUpDatabase" switch and the
        ' dialog result is ignored.
        If startup_backup_kbn.Equals("1") Then
            Dim WaitingForm_setBackUp As New WaitingForm(Me, "BackUpDatabase")
            If WaitingForm_setBackUp.ShowDialog() = Windows.Forms.DialogResult.OK Then
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dispatcher for switched WaitingForms. An unknown switch does nothing, and the result is
    ''' always True, so failures inside are not reported through the return value.
    ''' </summary>
    Public Overrides Function ProcessWithWaitingForm(argWaitingForm As Z01I01V01.WaitingForm, switch As String) As Boolean
        If switch.Equals("BackUpDatabase") Then
            ' The backup path travels in a Hashtable under "backup_path", together with the
            ' "START" marker for a start-up backup.
            Dim hashTable As New Hashtable
            hashTable.Add("backup_path", backupPath)
            Biz.BizCommon.BackUpDatabase(hashTable, "START")
        ElseIf switch.Equals("shrjis") Then
            Set_shrjis()
        End If
        Return True
    End Function


    ''' <summary>
    ''' Compares download_ver and update_ver of the T070VerInf category "06" row. When they differ
    ''' and an update folder exists, it hands off to the updater and ends the process. A missing row
    ''' returns False.
    ''' </summary>
    Private Function CheckPrgVersion() As Boolean
        'FKT-419-------------------------------------------------->>START
        Dim CustRow As DataRow = Entity.T070VerInf.FindByPrimaryKey(SystemContext.ComMemberID, SystemContext.ComPcID, "06", Microsoft.VisualBasic.Space(1))

        If CustRow Is Nothing Then
            Return False
        End If

        Dim PrgDownVer As String = Utility.Core.ReplaceNullValueAsString(CustRow("download_ver"), String.Empty)
        Dim PrgVer As String = Utility.Core.ReplaceNullValueAsString(CustRow("update_ver"), String.Empty)

        ' Only whether verapp has at least one subdirectory matters, since the loop stops at the
        ' first one. A missing verapp folder makes GetDirectories throw, and nothing here catches
        ' it.
        Dim dir As New System.IO.DirectoryInfo(IO.Path.Combine(My.Application.Info.DirectoryPath, "verapp"))
        Dim IsVerFolder As Boolean = False
        For Each di As System.IO.DirectoryInfo In dir.GetDirectories("*")
            IsVerFolder = True
            Exit For
        Next
        If PrgDownVer <> PrgVer And IsVerFolder = True Then
            ' With SQL Server the lock is taken, the newest version is pushed to zDrv, and the
            ' previous version is pulled to local. PrgVer is replaced by ClientVersion, so field 9
            ' differs from the MDB case.
            If SystemContext.SysInfo.SQLType = SqlType.SQL_SERVER Then
                Dim LockPC As String = String.Empty
                Dim lckRet As Z01I01V01.Entity.T070XclCtl.LockStatus = service.CheckLockFile(LockPC)
                If lckRet = Z01I01V01.Entity.T070XclCtl.LockStatus.Other Then
                    MessageBox.Show(MessageManger.GetMessage("E0742019056", LockPC), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Closes here and returns False, and the caller then calls Close again.
                    Me.Close()
                    Return False
                ElseIf lckRet = Z01I01V01.Entity.T070XclCtl.LockStatus.Success Then
                    service.CreateLockFile()
                End If
                '最新バージョンをzDrvコピー
                If service.CopyTozDrv() = False Then
                    MessageBox.Show(MessageManger.GetMessage("E0742019059", "ローカル", "サーバ"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Clears any cancel request before reporting failure, as the synchronisation
                    ' steps do.
                    isCancel = False
                    Return False
                End If
                '前回バージョンをローカルにコピー
                PrgVer = SystemContext.SysInfo.ClientVersion
                If service.CopyToLocal(PrgVer, PrgDownVer) = False Then
                    MessageBox.Show(MessageManger.GetMessage("E0742019059", "サーバ", "ローカル"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    isCancel = False
                    Return False
                End If
            End If
            ' Nine fields: member id, PC id, empty group id and name, the three common flags, then
            ' the download version and the update (or client) version.
            SystemContext.LoginGroupID = String.Empty
            SystemContext.LoginGroupNM = String.Empty
            Dim comboArgs As String = SystemContext.ComMemberID.Trim() & "," &
                SystemContext.ComPcID.Trim() & "," &
                SystemContext.LoginGroupID.Trim() & "," &
                SystemContext.LoginGroupNM.Trim() & "," &
                SystemContext.CommonCust.ToString() & "," &
                SystemContext.CommonPdt.ToString() & "," &
                SystemContext.CommonKiji.ToString() & "," &
                PrgDownVer & "," &
                PrgVer
            'FKT-419--------------------------------------------------<<END
            Process.Start(Path.Combine(My.Application.Info.DirectoryPath, "420107K01P01V02.EXE"), comboArgs)
            ' The process ends once the updater has started, so True is returned only when no
            ' update is pending.
            Environment.Exit(Environment.ExitCode)
        End If
        Return True
    End Function
    Private Sub btnLogin_Click(sender As System.Object, e As System.EventArgs) Handles btnLogin.Click
        Dim result As Boolean '' 2016/02/18 インバウンド対応

        Dim resultMemberDt As DataTable = Entity.T070UsrLinMst.GetUserLinMstData
        ' User and PC ids are reloaded on every click, so a missing T070UsrLinMst row blocks
        ' login.
        If resultMemberDt.Rows.Count = 0 Then
            MessageBox.Show(MessageManger.GetMessage("E0742019014"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Else
            SystemContext.ComMemberID = Core.ReplaceNullValueAsString(resultMemberDt.Rows(0)("com_member_id"), String.Empty)
            SystemContext.ComPcID = Core.ReplaceNullValueAsString(resultMemberDt.Rows(0)("com_pc_id"), String.Empty)
        End If

        '2015/06/17 修正 ST
        'グループコントロールが表示かつグループ名が選択されていた場合
        If Me.cmbGroup.Visible AndAlso cmbGroup.SelectedIndex > 0 Then
            'パスワードが入力されていない かつ グループのパスワード設定がある場合
            If Me.txtPassword.Text = String.Empty AndAlso
                Entity.T070GrpLinMst.IsGroupPassExist(Me.cmbGroup.SelectedValue.ToString()) Then
                'エラーメッセージ表示
                MessageBox.Show(MessageManger.GetMessage("E0742019001", "パスワード"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                'フォーカス
                txtPassword.SetFocus()
                ' A group that has a password requires one to be typed. A group without a password
                ' may pass an empty one to CheckGroup.
                Exit Sub
            Else
                ' A matching row sets the group id and name, the password and the three per-group
                ' flags in SystemContext, which the next form and the updater arguments read.
                Dim dt As DataTable = Entity.T070GrpLinMst.CheckGroup(cmbGroup.SelectedValue.ToString, txtPassword.Value.ToString)
                If dt.Rows.Count > 0 Then
                    SystemContext.LoginGroupID = Core.ReplaceNullValueAsString(dt.Rows(0)("login_group_id"), String.Empty)
                    SystemContext.LoginGroupNM = Core.ReplaceNullValueAsString(dt.Rows(0)("login_group_nm"), String.Empty)
                    SystemContext.Password = txtPassword.Value.ToString()
                    SystemContext.CommonCust = Entity.T070GrpMstStg.GetCustComFlg(SystemContext.ComMemberID, SystemContext.ComPcID, SystemContext.LoginGroupID)
                    SystemContext.CommonPdt = Entity.T070GrpMstStg.GetPdtComFlg(SystemContext.ComMemberID, SystemContext.ComPcID, SystemContext.LoginGroupID)
                    SystemContext.CommonKiji = Entity.T070GrpMstStg.GetKijiFlg(SystemContext.ComMemberID, SystemContext.ComPcID, SystemContext.LoginGroupID)
                Else
                    ' No matching row means a wrong password or unknown group. The password box
                    ' gets focus for a retry.
                    MessageBox.Show(MessageManger.GetMessage("E0742019015"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    'フォーカス
                    txtPassword.SetFocus()
                    Exit Sub
                End If
            End If
        Else
            ' グループの設定がなかったとき（コンボボックスが非表示、ログインID = " "）
            SystemContext.LoginGroupID = Space(1)

            ' The no-group path is taken when the combo is hidden or the blank row is chosen.
            ' LoginGroupID is a single space, and CheckNoGroup must return a row.
            Dim resultDt As DataTable = Entity.T070UsrLinMst.CheckNoGroup

            If resultDt.Rows.Count = 0 Then
                MessageBox.Show(MessageManger.GetMessage("E0742019017"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                'フォーカス
                cmbGroup.SetFocus()
                Exit Sub
            End If
        End If


        ' Shared data access instance passed to ChakuRecMake, whose result lands in result.
        Dim da As DataAccess = DataAccess.GetInstance

        ' センター代行着を作成するかチェックする
        result = Entity.T070MemberFarPdtDic.ChakuRecMake(da)

        ' コレクト回収代行配信一覧情報 / コレクト回収/返却連絡書 のバイナリファイルをコピー
        Entity.T070XclCtl.CustRPXCopy()

        ' The form is hidden before the next modal dialog and stays hidden after it closes, so the
        ' process ends only when something closes or kills it.
        Me.Hide()
        ' T070VerInf category "AC" row. The null-conditional index makes both versions empty
        ' strings when the row is missing.
        Dim CustRow As DataRow = Entity.T070VerInf.FindByPrimaryKey(SystemContext.ComMemberID, SystemContext.ComPcID, "AC", "利用規約同意年月日")
        Dim PrgVer As String = Utility.Core.ReplaceNullValueAsString(CustRow?("update_ver"), String.Empty)
        Dim PrgDownVer As String = Utility.Core.ReplaceNullValueAsString(CustRow?("download_ver"), String.Empty)
        ' The versions are compared as strings, not numbers. For example "2" > "1" opens the
        ' policy form, and two empty strings go to the menu.
        If PrgDownVer > PrgVer Then
            Dim policyForm As New PolicyAgreementForm()
            policyForm.ShowDialog()
        ElseIf PrgDownVer <= PrgVer Then
            Dim startMenu As New Frm420107K01P02V01()
            startMenu.ShowDialog()
        Else
            Dim startMenu As New Frm420107K01P02V01()
            startMenu.ShowDialog()
        End If


    End Sub

    '読み込み処理
    Public Overrides Function ProcessWithWaitingForm(argWaitingForm As WaitingForm) As Boolean
        ' Synchronisation run by the WaitingForm. Each center step gets its own transaction, and
        ' an error or cancel rolls back and returns False. The four data steps instead set
        ' isMasterNoData on error, which skips the rest of them without aborting.
        Dim rtnMasterSaves() As DataTable
        Dim errMsg As String = String.Empty
        Dim da As DataAccess = DataAccess.GetInstance
        Dim isMasterNoData As Boolean = False
        Dim updateDateTime As String = String.Empty
        ' Local clock reading taken once, which the Finally block compares with the server time
        ' returned by VersionCheck.
        Dim pcDateTime As Date = Utility.SqlHelper.GetNowDateTime()

        Try


            '初回ログイン時ｏｒPCが変わっていた場合
            If SystemContext.MemberDic.pc_discrm_cd Is Nothing OrElse SystemContext.MemberDic.pc_discrm_cd = String.Empty Then
                da.BeginTransaction()
                argWaitingForm.SetMessage("PC判別コード送信データ作成中．．．")
                errMsg = CenterServiceAction.SendPcHanbetsuCD()
                If errMsg <> String.Empty Then
                    MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                    da.Rollback()
                    isCancel = False
                    ProcessWithWaitingForm = False
                    Exit Function
                End If
                ' Cancel is checked only after a step returns, so a cancel during a step takes
                ' effect at the next check.
                If isCancel Then
                    da.Rollback()
                    isCancel = False
                    ProcessWithWaitingForm = False
                    Exit Function
                Else
                    Entity.T070MemberDic.SetPcHanbetsuCD()
                    da.Commit()
                End If
            End If



            ' Login information is sent in its own transaction, so a later failure does not undo
            ' it.
            da.BeginTransaction()

            'ログイン情報送信
            argWaitingForm.SetMessage("ソフト会員情報送信中．．．")
            errMsg = CenterServiceAction.LoginInfoSend()

            If Not errMsg = String.Empty Then
                '失敗のときアラート
                MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                da.Rollback()
                isCancel = False
                ProcessWithWaitingForm = False
                Exit Function
            End If
            If isCancel Then
                da.Rollback()
                isCancel = False
                ProcessWithWaitingForm = False
                Exit Function
            End If
            da.Commit()

            'バージョンチェック
            da.BeginTransaction()
            argWaitingForm.SetMessage("バージョンチェック処理中．．．")

            Dim MemberCheckDt As DataTable = Nothing

            Dim DownloadDt As DataTable = Nothing
            ' VersionCheck fills MemberCheckDt with the masters to fetch, DownloadDt with the
            ' client modules to fetch, and updateDateTime with the server time.
            errMsg = CenterServiceAction.VersionCheck(MemberCheckDt, DownloadDt, updateDateTime)
            ' A PC code mismatch in the error text ends the process at once after rolling back.
            If errMsg.Contains("PC判別コードが一致しません") Then
                MessageBox.Show(MessageManger.GetMessage("E0742019047") + "(PC判別コード)", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                da.Rollback()
                Environment.Exit(Environment.ExitCode)
            ElseIf (Not errMsg = String.Empty) OrElse isCancel Then
                If Not errMsg = String.Empty Then
                    MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                End If
                da.Rollback()
                isCancel = False
                ProcessWithWaitingForm = False
                Exit Function
            End If
            da.Commit()

            '-------------------------------------
            '2014.07.01 被災地対応 追加 ST
            '-------------------------------------
            ' 以下で受信するデータを元にテーブルの書き換えを行うため
            ' 追跡ステータス取得より上に持ってくる
            If isMasterNoData = False Then
                da.BeginTransaction()

                argWaitingForm.SetMessage("追跡情報(ステータス)取得処理中．．．")
                errMsg = CenterServiceAction.TsuisekiInfoStatus(da, updateDateTime)
                If Not errMsg = String.Empty Then
                    '失敗のときアラート
                    If Not errMsg = String.Empty Then
                        MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                    End If
                    da.Rollback()
                    isCancel = False
                    ' The run continues after this failure, and only the following data steps are
                    ' skipped.
                    isMasterNoData = True
                Else
                    If isCancel Then
                        da.Rollback()
                        isCancel = False
                        ProcessWithWaitingForm = False
                        Exit Function
                    End If
                    da.Commit()
                End If
            End If


            If isMasterNoData = False Then
                da.BeginTransaction()

                argWaitingForm.SetMessage("コレクト精算情報取得処理中．．．")
                errMsg = CenterServiceAction.CollectSeisanInfo(da, updateDateTime)
                If Not errMsg = String.Empty Then
                    '失敗のときアラート
                    If Not errMsg = String.Empty Then
                        MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                    End If
                    da.Rollback()
                    isCancel = False
                    isMasterNoData = True
                Else
                    If isCancel Then
                        da.Rollback()
                        isCancel = False
                        ProcessWithWaitingForm = False
                        Exit Function
                    End If
                    da.Commit()
                End If
            End If

            '2016/01/19 追加 for文の中からここへ移動 出荷先印字情報は一回だけ送ればいい

            If isMasterNoData = False Then
                da.BeginTransaction()
                argWaitingForm.SetMessage("出荷先印字情報処理中．．．")
                ' Here a cancel with no error also takes the failure branch: it rolls back, sets
                ' isMasterNoData and continues instead of returning False.
                errMsg = CenterServiceAction.ShukkaSakiInjiInfoKaishi(da)  'デフォルトTCPにて送信
                If Not errMsg = String.Empty OrElse isCancel Then
                    '失敗のときアラート
                    If Not errMsg = String.Empty Then
                        MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                    End If
                    da.Rollback()
                    isCancel = False
                    isMasterNoData = True
                Else
                    If isCancel Then
                        da.Rollback()
                        isCancel = False
                        ProcessWithWaitingForm = False
                        Exit Function
                    End If
                    da.Commit()
                End If

            End If


            If isMasterNoData = False Then
                da.BeginTransaction()
                argWaitingForm.SetMessage("発送予約/確定、集荷依頼データ送信処理中．．．")
                ' Reservation, confirmation and pickup data are sent last of the four data steps.
                errMsg = CenterServiceAction.DataSosin(da) 'デフォルトTCPにて送信
                If Not errMsg = String.Empty Then
                    '失敗のときアラート
                    If Not errMsg = String.Empty Then
                        MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                    End If
                    da.Rollback()
                    isCancel = False
                    isMasterNoData = True
                Else
                    If isCancel Then
                        da.Rollback()
                        isCancel = False
                        ProcessWithWaitingForm = False
                        Exit Function
                    End If
                    da.Commit()
                End If

            End If


            'クライアントモジュールダウンロード
            da.BeginTransaction()
            argWaitingForm.SetMessage("クライアントモジュールダウンロード処理中．．．")
            ' A non-null DownloadDt means a new client module arrived. The download is committed,
            ' the updater is refreshed, and the process exits.
            errMsg = CenterServiceAction.ClientSetupDownload(da, DownloadDt)
            ' Errors or cancel here abort the whole run and return False.
            If Not errMsg = String.Empty OrElse isCancel Then
                If Not errMsg = String.Empty Then
                    MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                End If
                da.Rollback()
                isCancel = False
                ProcessWithWaitingForm = False
                Exit Function
            Else
                ' After the download is committed, the updater is prepared for this platform and
                ' relaunched with nine fields.
                If Not DownloadDt Is Nothing Then
                    argWaitingForm.SetMessage("メニュー再起動中．．．")

                    da.Commit()

                    '記録の準備
                    Dim dr As DataRow = Entity.T070VerInf.FindByPrimaryKey(SystemContext.ComMemberID, SystemContext.ComPcID, "06", Microsoft.VisualBasic.Space(1))
                    Dim PrgVer As String = Utility.Core.ReplaceNullValueAsString(dr("download_ver"), String.Empty)
                    Dim PrgDownVer As String = Utility.Core.ReplaceNullValueAsString(dr("update_ver"), String.Empty)

                    If SystemContext.SysInfo.SQLType = SqlType.SQL_SERVER Then
                        If service.CopyTozDrv() = False Then
                            MessageBox.Show(MessageManger.GetMessage("E0742019059", "ローカル", "サーバ"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            isCancel = False
                            ProcessWithWaitingForm = False
                            Exit Function
                        End If
                        ' On SQL Server, field 9 becomes ClientVersion after the zDrv push and the
                        ' local pull have succeeded.
                        PrgDownVer = SystemContext.SysInfo.ClientVersion
                        If service.CopyToLocal(PrgDownVer, PrgVer) = False Then
                            MessageBox.Show(MessageManger.GetMessage("E0742019059", "サーバ", "ローカル"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            isCancel = False
                            ProcessWithWaitingForm = False
                            Exit Function
                        End If
                    Else
                        ' MDB: the newest 420107K01P01V02.exe found anywhere under verapp replaces
                        ' the one in the application folder, but only if it is newer than that
                        ' file.
                        Dim updaterPath As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "420107K01P01V02.exe")
                        Dim updaterFile As New System.IO.FileInfo(updaterPath)
                        Dim chverapp As New DirectoryInfo(IO.Path.Combine(My.Application.Info.DirectoryPath, "verapp"))
                        Dim lastwrite As DateTime = updaterFile.LastWriteTime
                        For Each xf As System.IO.FileInfo In chverapp.GetFiles("420107K01P01V02.exe", SearchOption.AllDirectories)


                            ' An x64 CPU mode keeps only paths containing \x64\, and any other
                            ' mode skips them.
                            If SystemContext.SysInfo.CPUMode.Equals(SystemContext.CPUMode.CPUMode_X64) Then
                                ' ★★★2015/03/03 追加 ST ハードコーディングを解除
                                If Not xf.FullName.IndexOf("\x64\") = -1 Then
                                Else
                                    Continue For
                                End If

                            Else
                                ' ★★★2015/03/03 追加 ST ハードコーディングを解除
                                If xf.FullName.IndexOf("\x64\") = -1 Then
                                Else
                                    Continue For
                                End If
                            End If

                            ' lastwrite rises with each copy, so the newest candidate wins
                            ' whatever the enumeration order. With the local file at time T and
                            ' candidates at T+3 then T+1, only the T+3 file is copied.
                            If xf.LastWriteTime > lastwrite Then
                                ' Read-only is cleared so that CopyTo with overwrite can replace
                                ' the file.
                                updaterFile.IsReadOnly = False
                                xf.CopyTo(updaterFile.FullName, True)
                                lastwrite = xf.LastWriteTime
                            End If
                        Next

                    End If


                    'コンボに渡すパラーメタを設定
                    SystemContext.LoginGroupID = String.Empty
                    SystemContext.LoginGroupNM = String.Empty
                    ' Same nine-field layout as in CheckPrgVersion, built from the values chosen
                    ' above.
                    Dim comboArgs As String = SystemContext.ComMemberID.Trim() & "," &
                        SystemContext.ComPcID.Trim() & "," &
                        SystemContext.LoginGroupID.Trim() & "," &
                        SystemContext.LoginGroupNM.Trim() & "," &
                        SystemContext.CommonCust.ToString() & "," &
                        SystemContext.CommonPdt.ToString() & "," &
                        SystemContext.CommonKiji.ToString() & "," &
                        PrgVer & "," &
                        PrgDownVer
                    ' The updater is started and this process ends, so the master steps below are
                    ' skipped.
                    Process.Start(Path.Combine(My.Application.Info.DirectoryPath, "420107K01P01V02.EXE"), comboArgs)
                    Environment.Exit(Environment.ExitCode)
                End If
            End If
            ' Reached only when DownloadDt is Nothing, meaning no new client module arrived.
            da.Commit()
            '---------------------------------
            'ローカル保持会員判別
            '---------------------------------
            Entity.T070MemberFarPdtDic.T030MasterUpFlg = False
            If Not Entity.T070MemberFarPdtDic.CheckMemberFarPdtDicData() Then
                Utility.WriteTraceLog.WriteTraceLog("T030MasterUpFlg取得失敗", "")
            End If

            ' Snapshot taken before the master loads. It is compared with the same query
            ' afterwards to decide whether the delivery masters must be added.
            Dim dtBefore2 As DataTable = Entity.T070MemberFarPdtDic.GetLblPrtMemberPytMtdCod()
            Dim Kousin1 As Boolean = False
            Dim MasterSave As DataTable = Nothing
            ' Code list "72" maps each master category (CODE_NO) to a bucket number in CONSTANT01.
            Dim MasterCategories As DataTable = T070SigStgMst.GetCodeList("72")
            Dim LogicalCnt As Integer = 0

            If Not MasterCategories Is Nothing AndAlso MasterCategories.Rows.Count > 0 Then
                Dim dv As New DataView(MasterCategories, String.Empty, "CONSTANT01 DESC", DataViewRowState.CurrentRows)
                ' LogicalCnt is the first value of CONSTANT01 after sorting descending and taking
                ' distinct values. Values 0, 1 and 2 give 2, and an empty list keeps 0.
                LogicalCnt = Integer.Parse(Utility.Core.ReplaceNullValueAsString(dv.ToTable(True, {"CONSTANT01"}).Rows(0)(0), "0"))
            End If

            ' Because ReDim takes an upper bound, LogicalCnt 2 gives three slots, all Nothing
            ' until filled.
            ReDim Preserve rtnMasterSaves(LogicalCnt)

            If MemberCheckDt IsNot Nothing Then

                ' MasterSave and each slot get the schema of MemberCheckDt only, without its rows.
                MasterSave = MemberCheckDt.Clone

                For i = 0 To rtnMasterSaves.Length - 1
                    rtnMasterSaves(i) = MemberCheckDt.Clone
                Next

                For i = 0 To MemberCheckDt.Rows.Count - 1

                    ' Rows whose previous check date is the initial value go to MasterSave. All
                    ' others go to the slot named by their category's CONSTANT01.
                    If DBHelper.GetString(MemberCheckDt.Rows(i)("BeforeCheckDate")).Equals("19700101090000") Then
                        'マスタバージョンチェック用のカラム－１－にて前回データの更新日＝初期値の場合、DL対象外とする
                        Dim nr As DataRow = MasterSave.NewRow
                        nr("MasterCategory") = MemberCheckDt.Rows(i)("MasterCategory")
                        nr("MasterVersion") = MemberCheckDt.Rows(i)("MasterVersion")
                        nr("BeforeCheckDate") = MemberCheckDt.Rows(i)("BeforeCheckDate")
                        MasterSave.Rows.Add(nr)
                    Else
                        Dim idx As Integer = 0
                        If Not MasterCategories Is Nothing Then
                            ' A category missing from the code list goes to slot 0. A category
                            ' with CONSTANT01 "2" goes to slot 2.
                            Dim rows() As DataRow = MasterCategories.Select("CODE_NO = '" & DBHelper.GetString(MemberCheckDt.Rows(i)("MasterCategory")).Trim() & "'")
                            If rows.Length > 0 Then
                                ' Integer.Parse throws on a non-numeric CONSTANT01, which ends the
                                ' run through the Catch.
                                idx = Integer.Parse(Utility.Core.ReplaceNullValueAsString(rows(0)("CONSTANT01"), "0")) 'テーブル分割数
                            End If
                        End If
                        Dim nr2 As DataRow = rtnMasterSaves(idx).NewRow
                        nr2("MasterCategory") = MemberCheckDt.Rows(i)("MasterCategory")
                        nr2("MasterVersion") = MemberCheckDt.Rows(i)("MasterVersion")
                        nr2("BeforeCheckDate") = MemberCheckDt.Rows(i)("BeforeCheckDate")
                        rtnMasterSaves(idx).Rows.Add(nr2)
                    End If
                Next

                ' AcceptChanges marks the added rows as unchanged before they are counted and
                ' passed on.
                MasterSave.AcceptChanges()


                For i = 0 To rtnMasterSaves.Length - 1
                    rtnMasterSaves(i).AcceptChanges()
                    ' Empty slots become Nothing, and MasterDownload and TableUpdate then receive
                    ' Nothing for them. Any Nothing slot also sets T030MasterUpFlg below. When
                    ' MemberCheckDt is Nothing, every slot stays Nothing.
                    If rtnMasterSaves(i).Rows.Count = 0 Then
                        rtnMasterSaves(i) = Nothing
                    End If
                Next

                ' An empty MasterSave becomes Nothing, so later code must allow for Nothing here.
                If MasterSave.Rows.Count = 0 Then
                    MasterSave = Nothing
                End If

            End If


            ' MDB: flag 1 copies the whole upMaster_org folder, so MemberCheckDt is not read by
            ' CopyCsv here.
            If SystemContext.SysInfo.SQLType = SqlType.MDB Then
                If CopyCsv(MemberCheckDt, 1) = True Then
                    Utility.WriteTraceLog.WriteTraceLog("upMaster_org⇒upMasterフォルダコピー成功" & MasterSave?.TableName, "All")
                End If

                '-----------------
                ' リンクテーブルの作成
                argWaitingForm.SetMessage("リンクテーブル処理中．．")

                Utility.WriteTraceLog.WriteTraceLog("リンクテーブル１実行", "Start")

                Dim dir As New System.IO.DirectoryInfo(IO.Path.Combine(My.Application.Info.DirectoryPath, "upMaster"))

                ' Staging files are removed only after linking succeeds, leaving upMaster empty
                ' for the next whole-folder copy.
                If EnsureLinkedCsv() = True Then

                    For Each fi As System.IO.FileInfo In dir.GetFiles("*")
                        Core.DeleteFile(fi)
                    Next
                    Utility.WriteTraceLog.WriteTraceLog("リンクテーブル１成功", "End")
                End If
            End If

            '----------------------
            ' マスタロードループ
            Dim lbltxt As String = String.Empty
            ' Each slot is downloaded in its own transaction and committed before TableUpdate. A
            ' later slot's failure therefore leaves earlier slots applied. The progress dots grow
            ' by one per slot.
            For st = 0 To rtnMasterSaves.Length - 1
                da.BeginTransaction()
                lbltxt += "．"
                argWaitingForm.SetMessage("共通／個別マスタダウンロード処理中" & lbltxt)
                Utility.WriteTraceLog.WriteTraceLog("マスタダウンロード・更新 分割" & (st + 1).ToString(), "Start")
                errMsg = CenterServiceAction.MasterDownload(da, rtnMasterSaves(st))
                If Not errMsg = String.Empty OrElse isCancel Then
                    If Not errMsg = String.Empty Then
                        MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                    End If
                    da.Rollback()
                    isCancel = False
                    ProcessWithWaitingForm = False
                    Exit Function
                Else
                    da.Commit()
                    ' Cancel is disabled once a slot's download is committed, so TableUpdate for
                    ' that slot cannot be interrupted.
                    argWaitingForm.SetCancelButtonEnabled(False)
                    argWaitingForm.SetMessage("共通／個別マスタ更新中" & lbltxt)
                    errMsg = CenterServiceAction.TableUpdate(da, rtnMasterSaves(st))
                    ' A TableUpdate failure returns False without a rollback call, because the
                    ' download was already committed.
                    If Not (errMsg = String.Empty) Then '失敗の場合
                        MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                        '一覧に戻る
                        ProcessWithWaitingForm = False
                        Exit Function
                    End If
                    Utility.WriteTraceLog.WriteTraceLog("マスタダウンロード・更新 分割" & (st + 1).ToString(), "End")
                End If

            Next


            ' The rows before and after are compared cell by cell as strings, with null read as
            ' empty. Any difference, or a different row count, sets Kousin1.
            Dim dtAfter2 As DataTable = Entity.T070MemberFarPdtDic.GetLblPrtMemberPytMtdCod()

            If dtBefore2.Rows.Count = dtAfter2.Rows.Count Then

                For i As Integer = 0 To dtBefore2.Rows.Count - 1

                    For j As Integer = 0 To dtBefore2.Columns.Count - 1

                        Dim before As String = Utility.Core.ReplaceNullValueAsString(dtBefore2.Rows(i)(j), String.Empty)
                        Dim after As String = Utility.Core.ReplaceNullValueAsString(dtAfter2.Rows(i)(j), String.Empty)

                        If Not before.Equals(after) Then
                            Kousin1 = True
                            Exit For
                        End If

                    Next

                    If Kousin1 Then
                        Exit For
                    End If

                Next

            Else
                ' With 3 rows before and 4 after, Kousin1 is set without comparing any cells.
                Kousin1 = True

            End If


            If Kousin1 Then
                ' When the payment data changed, both delivery masters are forced into MasterSave.
                ' Cloning needs MemberCheckDt, so Nothing from VersionCheck throws into the Catch.
                If MasterSave Is Nothing Then MasterSave = MemberCheckDt.Clone
                If MasterSave.Select("MasterCategory = 'T021DeliveryDays'").Length = 0 Then
                    ' The version comes from the T070VerInf category "01" row of that master, and
                    ' the initial check date places it in the full-download batch.
                    Dim Ver As DataRow = Entity.T070VerInf.FindByPrimaryKey(SystemContext.ComMemberID, SystemContext.ComPcID, "01", "T021DeliveryDays")
                    Dim nr11 As DataRow = MasterSave.NewRow
                    nr11("MasterCategory") = "T021DeliveryDays"
                    nr11("MasterVersion") = Ver("update_ver")
                    nr11("BeforeCheckDate") = "19700101090000"
                    MasterSave.Rows.Add(nr11)
                    MasterSave.AcceptChanges()
                End If

                ' Added only when not already queued, so each delivery master appears at most
                ' once.
                If MasterSave.Select("MasterCategory = 'T021DeliveryArea'").Length = 0 Then
                    Dim Ver As DataRow = Entity.T070VerInf.FindByPrimaryKey(SystemContext.ComMemberID, SystemContext.ComPcID, "01", "T021DeliveryArea")

                    Dim nr12 As DataRow = MasterSave.NewRow
                    nr12("MasterCategory") = "T021DeliveryArea"
                    nr12("MasterVersion") = Ver("update_ver")
                    nr12("BeforeCheckDate") = "19700101090000"
                    MasterSave.Rows.Add(nr12)
                    MasterSave.AcceptChanges()
                End If

            End If


            '★★★2015/02/04 追加 ST

            If Not Entity.T070MemberFarPdtDic.T030MasterUpFlg Then
                ' Any empty slot sets T030MasterUpFlg. With three slots where slot 1 had no rows,
                ' the flag turns on and MasterSave is downloaded below.
                For i As Integer = 0 To rtnMasterSaves.Length - 1
                    If rtnMasterSaves(i) Is Nothing Then
                        Entity.T070MemberFarPdtDic.T030MasterUpFlg = True
                    End If
                Next
            End If


            '★★★2015/02/04 追加 ED

            If SystemContext.SysInfo.SQLType = SqlType.MDB Then
                ' Second MDB link pass with flag 0, which copies only the files of the categories
                ' in MasterSave.
                If MasterSave IsNot Nothing AndAlso MasterSave.Rows.Count > 0 Then
                    '-----------------
                    ' リンクテーブルの作成
                    Utility.WriteTraceLog.WriteTraceLog("upMaster_org⇒upMasterコピー処理" & MasterSave.TableName, "Start")
                    If CopyCsv(MasterSave, 0) = True Then
                        Utility.WriteTraceLog.WriteTraceLog("upMaster_org⇒upMasterコピー成功" & MasterSave.TableName, "End")
                    End If
                    argWaitingForm.SetMessage("リンクテーブル処理中．．．")


                    Utility.WriteTraceLog.WriteTraceLog("リンクテーブル２実行", "Start")

                    Dim dirTmp As New System.IO.DirectoryInfo(IO.Path.Combine(My.Application.Info.DirectoryPath, "upMaster"))
                    If EnsureLinkedCsv() = True Then
                        Utility.WriteTraceLog.WriteTraceLog("リンクテーブル２成功", "End")

                        For Each fi As System.IO.FileInfo In dirTmp.GetFiles("*")
                            Core.DeleteFile(fi)
                            Utility.WriteTraceLog.WriteTraceLog("リンクテーブル用仮ファイル削除:sFile=" & fi.ToString(), "")
                        Next
                    End If
                End If
            End If



            '---------------------------
            ' マスタロード
            If Entity.T070MemberFarPdtDic.T030MasterUpFlg Then
                '★★★2015/06/24 追加 ST
                argWaitingForm.SetCancelButtonEnabled(True)
                '★★★2015/06/24 追加 ED
                da.BeginTransaction()
                ' Full download of MasterSave, which may be Nothing here, in its own transaction.
                ' Cancel is enabled again for this step.
                lbltxt += "．"
                argWaitingForm.SetMessage("共通／個別マスタダウンロード処理中" & lbltxt)
                Utility.WriteTraceLog.WriteTraceLog("マスタダウンロード・更新 全件取得", "Start")
                errMsg = CenterServiceAction.MasterDownload(da, MasterSave)

                If Not errMsg = String.Empty OrElse isCancel Then
                    If Not errMsg = String.Empty Then
                        MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                    End If
                    da.Rollback()
                    isCancel = False
                    ProcessWithWaitingForm = False
                    Exit Function
                Else
                    da.Commit()
                End If
            End If

            ' TableUpdate for MasterSave runs whether or not it was downloaded above, and cancel
            ' is disabled again first.
            argWaitingForm.SetCancelButtonEnabled(False)
            argWaitingForm.SetMessage("共通／個別マスタ更新中" & lbltxt)
            errMsg = CenterServiceAction.TableUpdate(da, MasterSave)

            If Not (errMsg = String.Empty) Then
                '失敗の場合
                MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                '一覧に戻る
                ProcessWithWaitingForm = False
                Exit Function
            End If
            Utility.WriteTraceLog.WriteTraceLog("マスタダウンロード・更新 全件取得", "End")

            'バージョンチェック
            da.BeginTransaction()
            argWaitingForm.SetMessage("バージョンチェック処理中．．．")
            Dim MemberCheckDt2 As DataTable = Nothing
            Dim DownloadDt2 As DataTable = Nothing

            ' A second version check after the updates, with its outputs discarded. The PC code
            ' mismatch and cancel handling match the first check.
            errMsg = CenterServiceAction.VersionCheck(MemberCheckDt2, DownloadDt2, updateDateTime)
            If errMsg.Contains("PC判別コードが一致しません") Then
                MessageBox.Show(MessageManger.GetMessage("E0742019047") + "(PC判別コード)", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                da.Rollback()
                Environment.Exit(Environment.ExitCode)
            ElseIf (Not errMsg = String.Empty) OrElse isCancel Then
                If Not errMsg = String.Empty Then
                    MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                End If
                da.Rollback()
                isCancel = False
                ProcessWithWaitingForm = False
                Exit Function
            Else
                da.Commit()
            End If


            da.BeginTransaction()

            '追跡情報枠使用率チェック
            argWaitingForm.SetMessage("追跡番号枠枯渇チェック処理中．．．")
            ' Checks the tracking number quota, and its errors abort the run like the other center
            ' steps.
            errMsg = CenterServiceAction.TsuisekiNoCheck()

            If Not errMsg = String.Empty OrElse isCancel Then
                If Not errMsg = String.Empty Then
                    MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                End If
                da.Rollback()
                isCancel = False
                ProcessWithWaitingForm = False
                Exit Function
            Else
                da.Commit()
            End If

            argWaitingForm.SetMessage("データベースバックアップ処理中．．．")
            ' Database backup runs outside any transaction, and a failure returns False.
            errMsg = CenterServiceAction.DBBackup()

            If Not errMsg = String.Empty Then
                MessageBox.Show(errMsg, "エラー", MessageBoxButtons.OK)
                ProcessWithWaitingForm = False
                Exit Function
            End If

            ' True only when every step above has completed.
            ProcessWithWaitingForm = True


        Catch ex As Exception

            ' Any exception is shown and rolled back, and the method returns False rather than
            ' throwing, so the WaitingForm receives only the result.
            MessageBox.Show("処理中にシステムエラーが発生しました。" & Chr(13) & Chr(10) & ex.Message, "エラー", MessageBoxButtons.OK)
            da.Rollback()
            ProcessWithWaitingForm = False
            'ここでThrowしない
        Finally
            ' updateDateTime and pcDateTime are both compared as fixed-width yyyyMMddHHmmss strings,
            ' so text comparison orders them like times. With pcDateTime at 10:00, the window runs
            ' from 09:00 to 11:00 of the same day, and a value of 11:30 triggers the warning. An empty
            ' updateDateTime (no server time received) gives no warning.
            If updateDateTime <> String.Empty AndAlso (updateDateTime > pcDateTime.AddHours(1).ToString("yyyyMMddHHmmss") Or
                updateDateTime < pcDateTime.AddHours(-1).ToString("yyyyMMddHHmmss")) Then
                ' One WARNNING_ marker per day: markers from other days are deleted, and the
                ' warning is shown and today's marker created only when it is absent, so the
                ' message appears at most once a day.
                Dim appDir As DirectoryInfo = New DirectoryInfo(My.Application.Info.DirectoryPath)
                Dim currdayflg As Boolean = False
                For Each cur As FileInfo In appDir.GetFiles("WARNNING_*")
                    If cur.Name = "WARNNING_" + pcDateTime.ToString("yyyyMMdd") Then
                        currdayflg = True
                    Else
                        Utility.Core.DeleteFile(cur)
                    End If
                Next
                If currdayflg = False Then
                    MessageBox.Show(MessageManger.GetMessage("E0742019028"), "エラー", MessageBoxButtons.OK)
                    System.IO.File.Create(Path.Combine(My.Application.Info.DirectoryPath, "WARNNING_" + pcDateTime.ToString("yyyyMMdd"))).Close()
                End If
            End If
        End Try

    End Function

    ''' <summary>
    ''' Only records the request, which ProcessWithWaitingForm checks after its next step.
    ''' </summary>
    Public Overrides Sub CancelWaitingForm(argWaitingForm As Z01I01V01.WaitingForm)
        isCancel = True
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        ' Closing raises FormClosing, which kills the process.
        Me.Close()
    End Sub

    Private Sub cmbGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGroup.SelectedIndexChanged
        ' Clears the password whenever the group changes, so one group's password is never sent
        ' with another group.
        Me.txtPassword.Text = ""
    End Sub


    Private Sub Frm420107K01P01V01_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Kills the process, so no later close handlers run, including those of hidden forms
        ' opened after login.
        System.Diagnostics.Process.GetCurrentProcess().Kill()
    End Sub


    ''' <summary>
    ''' Prepares the shrjis library: on SQL Server it refreshes ZIPAREA.csv from ApplicationDrive,
    ''' makes sure the io folder exists, then calls JIS INIT, JIS FIN, ZIP INIT and ZIP FIN. Only
    ''' the last call's return value is returned.
    ''' </summary>
    Private Function Set_shrjis() As Long
        Dim lret As Long
        '文字列編集
        Dim lpInputDataFolder As String
        Dim lpFunction As String
        Dim lpFromToDir As String
        Dim lpShuryo As String
        Dim lpGyoSu As String
        Dim lpInputData1 As String
        Dim lpInputData2 As String
        Dim lpInputData3 As String
        Dim lpInputData4 As String
        Dim lpInputData5 As String
        Dim lpOutputData1 As String
        Dim lpOutputData2 As String
        Dim lpOutputData3 As String

        ' Visual Basic strings have no escapes, so "\\" appends two backslash characters to the
        ' folder path.
        lpInputDataFolder = My.Application.Info.DirectoryPath & "\\"
        lpFunction = String.Empty
        lpFromToDir = String.Empty
        lpFromToDir = My.Application.Info.DirectoryPath & "\\"
        lpShuryo = String.Empty
        lpGyoSu = String.Empty
        lpInputData1 = String.Empty
        lpInputData2 = String.Empty
        lpInputData3 = String.Empty
        lpInputData4 = String.Empty
        lpInputData5 = String.Empty
        lpOutputData1 = String.Empty
        lpOutputData2 = String.Empty
        lpOutputData3 = String.Empty

        If SystemContext.SysInfo.SQLType = SqlType.SQL_SERVER Then
            Dim file As String = "ZIPAREA.csv"
            If System.IO.File.Exists(System.IO.Path.Combine(SystemContext.SysInfo.ApplicationDrive, file)) Then
                If System.IO.File.Exists(System.IO.Path.Combine(My.Application.Info.DirectoryPath, file)) Then
                    Dim localFile As IO.FileInfo = New IO.FileInfo(System.IO.Path.Combine(My.Application.Info.DirectoryPath, file))
                    Dim driveFile As IO.FileInfo = New IO.FileInfo(System.IO.Path.Combine(SystemContext.SysInfo.ApplicationDrive, file))
                    ' The local ZIPAREA.csv is replaced only when the shared copy is newer, and a
                    ' missing local copy is always fetched.
                    If localFile.LastWriteTime < driveFile.LastWriteTime Then
                        Core.DeleteFile(System.IO.Path.Combine(My.Application.Info.DirectoryPath, file))
                        Core.CopyFile(System.IO.Path.Combine(SystemContext.SysInfo.ApplicationDrive, file), System.IO.Path.Combine(My.Application.Info.DirectoryPath, file))
                    End If
                Else
                    Core.CopyFile(IO.Path.Combine(SystemContext.SysInfo.ApplicationDrive, file), System.IO.Path.Combine(My.Application.Info.DirectoryPath, file))
                End If

            End If
        End If

        If Not System.IO.Directory.Exists(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "io")) Then
            System.IO.Directory.CreateDirectory(System.IO.Path.Combine(My.Application.Info.DirectoryPath, "io"))
        End If

        ' JIS is initialised and finished before ZIP. The ZIP INIT is left to be ended by
        ' Set_shrjis_End.
        lpFunction = "JIS"
        lpShuryo = "INIT"

        lpGyoSu = "0"

        lret = SHRJIS_DLL.SUB_SHRJIS.SUB_SHRJIS_SHR(lpInputDataFolder, lpFunction, lpShuryo, lpFromToDir, lpGyoSu, lpInputData1, lpInputData2, lpInputData3, lpInputData4, lpInputData5, lpOutputData1, lpOutputData2, lpOutputData3)
        lpShuryo = "FIN"
        lret = SHRJIS_DLL.SUB_SHRJIS.SUB_SHRJIS_SHR(lpInputDataFolder, lpFunction, lpShuryo, lpFromToDir, lpGyoSu, lpInputData1, lpInputData2, lpInputData3, lpInputData4, lpInputData5, lpOutputData1, lpOutputData2, lpOutputData3)
        lpFunction = "ZIP"
        lpShuryo = "INIT"

        lpGyoSu = "0"

        lret = SHRJIS_DLL.SUB_SHRJIS.SUB_SHRJIS_SHR(lpInputDataFolder, lpFunction, lpShuryo, lpFromToDir, lpGyoSu, lpInputData1, lpInputData2, lpInputData3, lpInputData4, lpInputData5, lpOutputData1, lpOutputData2, lpOutputData3)
        lpShuryo = "FIN"
        lret = SHRJIS_DLL.SUB_SHRJIS.SUB_SHRJIS_SHR(lpInputDataFolder, lpFunction, lpShuryo, lpFromToDir, lpGyoSu, lpInputData1, lpInputData2, lpInputData3, lpInputData4, lpInputData5, lpOutputData1, lpOutputData2, lpOutputData3)
        Return lret

    End Function

    ''' <summary>
    ''' Issues ZIP END after a "shrjis" WaitingForm has run Set_shrjis. The library's return value
    ''' is ignored.
    ''' </summary>
    Private Sub Set_shrjis_End()
        '文字列編集
        Dim lpInputDataFolder As String
        Dim lpFunction As String
        Dim lpFromToDir As String
        Dim lpShuryo As String
        Dim lpGyoSu As String
        Dim lpInputData1 As String
        Dim lpInputData2 As String
        Dim lpInputData3 As String
        Dim lpInputData4 As String
        Dim lpInputData5 As String
        Dim lpOutputData1 As String
        Dim lpOutputData2 As String
        Dim lpOutputData3 As String

        lpInputDataFolder = My.Application.Info.DirectoryPath & "\\"
        lpFunction = String.Empty
        lpFromToDir = String.Empty
        lpFromToDir = My.Application.Info.DirectoryPath & "\\"
        lpShuryo = String.Empty
        lpGyoSu = String.Empty
        lpInputData1 = String.Empty
        lpInputData2 = String.Empty
        lpInputData3 = String.Empty
        lpInputData4 = String.Empty
        lpInputData5 = String.Empty
        lpOutputData1 = String.Empty
        lpOutputData2 = String.Empty
        lpOutputData3 = String.Empty

        lpFunction = "ZIP"
        lpShuryo = "END"
        lpGyoSu = "0"

        SHRJIS_DLL.SUB_SHRJIS.SUB_SHRJIS_SHR(lpInputDataFolder, lpFunction, lpShuryo, lpFromToDir, lpGyoSu, lpInputData1, lpInputData2, lpInputData3, lpInputData4, lpInputData5, lpOutputData1, lpOutputData2, lpOutputData3)

    End Sub

    ''' <summary>
    ''' Checks marker files left by center calls. Files dated checkLen or more days back close the
    ''' application, and newer ones only warn. Nothing is checked without MemberDic or when its
    ''' env_kbn is "1".
    ''' </summary>
    Private Sub CheckCenterInterface()
        If Not SystemContext.MemberDic Is Nothing Then
            If SystemContext.MemberDic.env_kbn.Equals("1") Then
                Return
            End If

            Dim dir As New DirectoryInfo(My.Application.Info.DirectoryPath)

            ' 設定データを取得
            Dim def As DataRow = T070SigStgMst.FindByPrimaryKey("33", "0") '' 2016/06/20 設定値変更
            ' The default of 3 days is kept when settings row ("33", "0") is missing. A null
            ' CONSTANT04 also gives 3.
            Dim checkLen As Integer = 3

            If Not def Is Nothing Then
                checkLen = Integer.Parse(Utility.Core.ReplaceNullValueAsString(def("CONSTANT04"), "3").Trim())
            End If

            ' ターゲットの現在のDate型を取得
            Dim curr As Date = Utility.SqlHelper.GetNowDate()
            Dim targetDate As Date = curr.AddDays(0 - checkLen)
            ' With checkLen 3, targetStr is the date three days before the SqlHelper date, in
            ' yyyyMMdd form.
            Dim targetStr As String = targetDate.ToString("yyyyMMdd")

            Dim fileNameFormat As String = String.Empty


            fileNameFormat = "IF_ERROR_01_"
            Dim fi As IO.FileInfo
            Dim procErrDate As String
            ' Only the first IF_ERROR_01_ file is looked at, since every iteration ends the
            ' method.
            For Each fi In dir.GetFiles(fileNameFormat & "*.dat")
                ' The part before the first dot, with the prefix removed, is the date compared as
                ' text with targetStr.
                procErrDate = fi.Name.Split(".")(0).Replace(fileNameFormat, String.Empty)
                ' A file dated 4 days back with checkLen 3 is at or before targetStr and closes
                ' the application. One dated 1 day back only warns.
                If procErrDate <= targetStr Then
                    MessageBox.Show(MessageManger.GetMessage("E0742019074"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close() 'アプリケーション終了
                    Exit Sub
                End If

                MessageBox.Show(MessageManger.GetMessage("E0742019075"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            Next

            fileNameFormat = "IF_TIMEOUT_"
            Dim checkDate As String
            Dim firstLine As String
            Dim fis As IO.FileInfo
            ' IF_TIMEOUT_ files count only when their first line is TIMEOUT, ignoring case and
            ' spaces, or when they are empty. Any other first line ends the loop with no message.
            For Each fis In dir.GetFiles(fileNameFormat & "*.dat")
                Dim sr As New IO.StreamReader(fis.FullName)
                firstLine = sr.ReadLine()
                sr.Close()
                sr.Dispose()
                If firstLine IsNot Nothing AndAlso Not firstLine.Trim().ToUpper() = "TIMEOUT" Then
                    Exit For
                End If
                checkDate = fis.Name.Split(".")(0).Replace(fileNameFormat, String.Empty)

                If checkDate <= targetStr Then
                    MessageBox.Show(MessageManger.GetMessage("E0742019072"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close() 'アプリケーション終了
                    Exit Sub
                End If

                MessageBox.Show(MessageManger.GetMessage("E0742019073"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            Next

            fileNameFormat = "IF_ERROR_03_"
            Dim procErrDate2 As String
            Dim fis2 As IO.FileInfo
            ' IF_ERROR_03_ uses the opposite rule: a first line of TIMEOUT ends the loop with no
            ' message.
            For Each fis2 In dir.GetFiles(fileNameFormat & "*.dat")
                Dim sr2 As New IO.StreamReader(fis2.FullName)
                firstLine = sr2.ReadLine()
                sr2.Close()
                sr2.Dispose()
                'ファイル内容が定型の場合は、中断
                If firstLine IsNot Nothing AndAlso firstLine.Trim().ToUpper() = "TIMEOUT" Then
                    Exit For
                End If

                procErrDate2 = fis2.Name.Split(".")(0).Replace(fileNameFormat, String.Empty)
                If procErrDate2 <= targetStr Then
                    'ダイアログ表示
                    MessageBox.Show(MessageManger.GetMessage("E0742019074"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Me.Close() 'アプリケーション終了
                    ' Exit For here leaves the loop after closing, and the method then ends
                    ' because no checks follow.
                    Exit For
                End If

                MessageBox.Show(MessageManger.GetMessage("E0742019075"), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit For
            Next
        End If
    End Sub

    ''' <summary>
    ''' リンクテーブル（当日分）を作成する
    ''' </summary>
    ''' <remarks>zip解凍後、毎回実行する。</remarks>
    Private Function EnsureLinkedCsv() As Boolean

        ' Links each _*.csv in upMaster into labelprint.accdb through DAO as a text table. It
        ' returns True when every file is handled and False after logging any exception.
        Dim accpath As String
        'csvファイル出力先
        Dim accdata As String
        Dim clientWorkingPath As String

        Dim db As Microsoft.Office.Interop.Access.Dao.Database = Nothing

        Dim tdf As Microsoft.Office.Interop.Access.Dao.TableDef = Nothing

        ' マスタをリンクしたmdbのパス
        accpath = My.Application.Info.DirectoryPath
        accpath = Path.Combine(accpath, "labelprint.accdb")

        accdata = Path.Combine(My.Application.Info.DirectoryPath, "upMaster")

        Dim dir As New System.IO.DirectoryInfo(IO.Path.Combine(My.Application.Info.DirectoryPath, "upMaster"))

        ' Text driver, no header row, code page 65001 (UTF-8), with upMaster as the database
        ' folder. An existing link must match this text and its source file to be kept.
        Dim linkSrcPath As String = "Text;TEXT;HDR=NO;CharacterSet=65001;DATABASE=" & accdata

        Try
            ' The DAO engine opens the database in shared, writable mode with the password from
            ' SysInfo.
            Dim myAccessDbEngine = New Microsoft.Office.Interop.Access.Dao.DBEngineClass
            Dim myJet = myAccessDbEngine.Workspaces(0)
            db = myJet.OpenDatabase(accpath, False, False, "MS Access;pwd=" & SystemContext.SysInfo.AccessPassword)

            Dim linkName As String

            For Each fi As System.IO.FileInfo In dir.GetFiles("_*.csv")


                ' Every underscore and ".csv" are removed and "A" is appended, so
                ' _T021DeliveryArea.csv becomes T021DeliveryAreaA.
                linkName = fi.Name.Replace("_", "").Replace(".csv", "") & "A"

                Dim sourceTableName As String = fi.Name

                Utility.WriteTraceLog.WriteTraceLog("既存リンクの確認:linkName = " & linkName, "Start")

                ' TableExists matches names without regard to case.
                If TableExists(db, linkName) Then

                    ' 既存リンク

                    Dim existing As Microsoft.Office.Interop.Access.Dao.TableDef = db.TableDefs(linkName)
                    ' The connect string is compared without regard to case, while the source file
                    ' name must match exactly.
                    Dim connectChk = String.Equals(existing.Connect, linkSrcPath, StringComparison.OrdinalIgnoreCase)
                    Dim sourceTableChk = String.Equals(existing.SourceTableName, sourceTableName)

                    If connectChk AndAlso sourceTableChk Then
                        Utility.WriteTraceLog.WriteTraceLog("接続先変更なし:linkName = " & linkName, "True")
                    Else
                        ' ファイルパスが接続先と異なっていたとき
                        Utility.WriteTraceLog.WriteTraceLog("リンク削除:linkName = " & linkName, "False")

                        ' Deletion errors are ignored, so if the old link remains, Append fails
                        ' and the method returns False.
                        SafeDeleteTable(db, linkName)
                        Utility.WriteTraceLog.WriteTraceLog("リンク張り直し:linkName = " & linkName, "")

                        tdf = db.CreateTableDef(linkName)
                        tdf.SourceTableName = sourceTableName
                        tdf.Connect = linkSrcPath

                        ' Refresh after Append lets later TableExists calls in this loop see the
                        ' new link.
                        db.TableDefs.Append(tdf)
                        db.TableDefs.Refresh()

                    End If


                Else

                    ' 新規リンク テーブル作成

                    Utility.WriteTraceLog.WriteTraceLog("リンクテーブル新規作成:linkName = " & linkName, "")

                    tdf = db.CreateTableDef(linkName)
                    tdf.SourceTableName = sourceTableName
                    tdf.Connect = linkSrcPath

                    db.TableDefs.Append(tdf)
                    db.TableDefs.Refresh()


                End If


            Next

            Return True

        Catch ex As System.Exception

            Utility.WriteErrLog.WriteErrLog(ex, False)
            Return False

        Finally

            Try

                ' Only the last TableDef created is released, and the database is closed before
                ' its COM object is released. Errors in either release are ignored.
                If tdf IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(tdf)
                End If

            Catch

            End Try

            Try

                ' COMインスタンスの解放
                If db IsNot Nothing Then

                    db.Close()

                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(db)
                End If

            Catch

            End Try

        End Try

    End Function

#End Region

#Region "リンクテーブル作成"

    ''' <summary>
    ''' upMaster_org is copied into upMaster. Flag 1 copies the whole folder, and
    ''' argMasterReqSendData is then not read. Any other flag copies per MasterCategory.
    ''' </summary>
    Private Function CopyCsv(argMasterReqSendData As DataTable, ByVal argAllFlg As Integer) As Boolean
        '------------------------
        '顧客用のmdbにtext をコピー
        Dim upMasterDir As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "upMaster")
        ' The whole-folder copy does not overwrite, so it fails when upMaster still holds files.
        ' Callers therefore empty upMaster after each successful link.
        Dim upMasterOrgDir As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "upMaster_org")


        Try
            If argAllFlg = 1 Then
                My.Computer.FileSystem.CopyDirectory(upMasterOrgDir, upMasterDir)
            Else
                Dim upMasterFiles = My.Computer.FileSystem.GetFiles(
                upMasterDir,
                Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly,
                "_*.csv")
                ' The per-category copy runs only when the number of _*.csv files in upMaster
                ' differs from the number of requested rows. For example, 3 requested and 0
                ' present copies all 3, while equal counts copy nothing.
                If argMasterReqSendData.Rows.Count <> upMasterFiles.Count Then
                    Dim copyfile As String
                    For index As Integer = 0 To argMasterReqSendData.Rows.Count - 1
                        ' A category is mapped to its file name as an underscore, the category,
                        ' then ".csv", matching the names EnsureLinkedCsv looks for.
                        copyfile = "_" & argMasterReqSendData.Rows(index)("MasterCategory").ToString & ".csv"
                        Core.CopyFile(IO.Path.Combine(upMasterOrgDir, copyfile), IO.Path.Combine(upMasterDir, copyfile))
                    Next
                End If
            End If

            ' True means the copy ran without an exception, including the case where nothing was
            ' copied.
            Return True

        Catch ex As System.Exception

            Utility.WriteErrLog.WriteErrLog(ex, False)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Linear scan of the TableDefs, comparing names ordinally without regard to case.
    ''' </summary>
    Private Function TableExists(db As Microsoft.Office.Interop.Access.Dao.Database, tableName As String) As Boolean
        For Each td As Microsoft.Office.Interop.Access.Dao.TableDef In db.TableDefs
            If td.Name.Equals(tableName, System.StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub SafeDeleteTable(db As Microsoft.Office.Interop.Access.Dao.Database, tableName As String)
        Try
            ' Errors from deleting are swallowed, so callers cannot tell whether the link was
            ' removed.
            db.TableDefs.Delete(tableName)
        Catch
        End Try
    End Sub

#End Region

End Class
