Imports System.IO
Imports Byd.Connection
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Configuration

Namespace Entity

    ''' <summary>テーブル操作の共通部分。</summary>
    Friend Class Db
        ''' <summary>SQL（@0, @1 … に values を渡す）を実行して表を返す。</summary>
        Friend Shared Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            ' Each value is bound as a parameter named by its position, so values(0) goes to @0
            ' and values(1) to @1. Values are added even when the SQL never uses their
            ' placeholder, which lets callers pass tableName as @2 whether or not they appended
            ' the table_name clause.
            Dim dt As New DataTable
            ' The Using block disposes the prepared query even when Fill throws, and the exception
            ' still reaches the caller.
            Using pq As PreparedQuery = DataAccess.GetInstance.CreatePreparedQuery(sql)
                ' With no values the range is 0 To -1, so the loop is skipped and the SQL runs
                ' with no parameters.
                For i As Integer = 0 To values.Length - 1
                    pq.AddParameter("@" & i, values(i))
                Next
                pq.Fill(dt)
            End Using
            Return dt
        End Function

        ''' <summary>
        ''' Binds parameters in the same positional way as Query and returns whatever ExecuteNoQuery
        ''' returns.
        ''' </summary>
        Friend Shared Function Execute(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using pq As PreparedQuery = DataAccess.GetInstance.CreatePreparedQuery(sql)
                For i As Integer = 0 To values.Length - 1
                    pq.AddParameter("@" & i, values(i))
                Next
                Return pq.ExecuteNoQuery()
            End Using
        End Function

        ''' <summary>
        ''' Returns Nothing for an empty table, so every FindByPrimaryKey-style caller must test for
        ''' Nothing before reading columns.
        ''' </summary>
        Friend Shared Function FirstRow(ByVal dt As DataTable) As DataRow
            If dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)
        End Function

        ''' <summary>ログイン中の会員・PC の条件（@0, @1）。</summary>
        Friend Const Member As String = " com_member_id = @0 AND com_pc_id = @1 "
    End Class

    ''' <summary>設定値マスタ（区分 CODE_KBN、コード CODE_NO）。</summary>
    Public Class T070SigStgMst
        Public Shared Function FindByPrimaryKey(ByVal codeKbn As String, ByVal codeNo As String) As DataRow
            ' Gives Nothing when the pair is not found.
            Return Db.FirstRow(Db.Query("SELECT * FROM T070SigStgMst WHERE CODE_KBN = @0 AND CODE_NO = @1", codeKbn, codeNo))
        End Function

        Public Shared Function GetCodeList(ByVal codeKbn As String) As DataTable
            ' Gives an empty table for an unknown codeKbn, with rows sorted by CODE_NO.
            Return Db.Query("SELECT * FROM T070SigStgMst WHERE CODE_KBN = @0 ORDER BY CODE_NO", codeKbn)
        End Function
    End Class

    ''' <summary>バージョン情報（区分 hyouji_ctrl：01 共通マスタ、02 個別マスタ、06 プログラム、AC 利用規約）。</summary>
    Public Class T070VerInf
        Public Shared Function FindByPrimaryKey(ByVal memberId As String, ByVal pcId As String, ByVal kind As String, ByVal tableName As String) As DataRow
            Return Db.FirstRow(Db.Query("SELECT * FROM T070VerInf WHERE" & Db.Member & "AND hyouji_ctrl = @2 AND table_name = @3",
                                        memberId, pcId, kind, tableName))
        End Function

        ''' <summary>ログイン中の会員の、指定した区分の行（tableName が空でなければその表の行だけ）。</summary>
        Public Shared Function GetMasterVer(ByVal kinds() As String, ByVal tableName As String) As DataTable
            ' The kinds go into the SQL as quoted literals from KindList rather than as
            ' parameters, because their count varies; {"01","02"} gives "hyouji_ctrl IN
            ' ('01','02')".
            Dim sql As String = "SELECT * FROM T070VerInf WHERE" & Db.Member & "AND hyouji_ctrl IN (" & KindList(kinds) & ")"
            ' VB string comparison treats Nothing as equal to String.Empty, so a tableName of
            ' Nothing also selects every table of the kinds.
            If tableName <> String.Empty Then sql &= " AND table_name = @2"
            ' The order of the arguments fixes @0 as the member, @1 as the PC and @2 as tableName.
            Return Db.Query(sql & " ORDER BY hyouji_ctrl, table_name", SystemContext.ComMemberID, SystemContext.ComPcID, tableName)
        End Function

        ''' <summary>
        ''' 指定した区分の行のバージョンを ver にする。column が 1 なら update_ver、それ以外は download_ver。
        ''' tableName が空なら区分の全行。
        ''' </summary>
        Public Shared Sub UpdateVer(ByVal dao As DataAccess, ByVal ver As String, ByVal kinds() As String, ByVal tableName As String, ByVal column As Integer)
            ' A column of 1 selects update_ver, and any other number, 0 or 2 alike, selects
            ' download_ver. ver is bound last as @3, after tableName at @2.
            Dim sql As String = "UPDATE T070VerInf SET " & If(column = 1, "update_ver", "download_ver") & " = @3 WHERE" & Db.Member &
                                "AND hyouji_ctrl IN (" & KindList(kinds) & ")"
            If tableName <> String.Empty Then sql &= " AND table_name = @2"
            ' The argument order must stay member, PC, tableName, ver to match @0 to @3, whether
            ' or not the @2 clause was added.
            Db.Execute(sql, SystemContext.ComMemberID, SystemContext.ComPcID, tableName, ver)
        End Sub

        ''' <summary>指定した区分の行の最終確認日時を checkDate（空なら現在日時）にする。</summary>
        Public Shared Sub UpdateBeforeCheckDate(ByVal dao As DataAccess, ByVal kind As String, ByVal checkDate As String, ByVal tableName As String)
            ' The default is the 14-digit local time yyyyMMddHHmmss, the same format the lock
            ' table uses.
            If checkDate = String.Empty Then checkDate = Now.ToString("yyyyMMddHHmmss")
            ' kind is @4 here because @2 (tableName) and @3 (checkDate) keep the positions shared
            ' with UpdateVer.
            Dim sql As String = "UPDATE T070VerInf SET before_check_date = @3 WHERE" & Db.Member & "AND hyouji_ctrl = @4"
            If tableName <> String.Empty Then sql &= " AND table_name = @2"
            Db.Execute(sql, SystemContext.ComMemberID, SystemContext.ComPcID, tableName, checkDate, kind)
        End Sub

        Private Shared Function KindList(ByVal kinds() As String) As String
            ' Each kind is quoted and has its single quotes doubled, and Nothing becomes an
            ' unquoted NULL. {"01","A'C"} gives "'01','A''C'".
            Return String.Join(",", kinds.Select(Function(k) Utility.SqlHelper.GetSqlCharForString(k)))
        End Function
    End Class

    ''' <summary>処理の排他制御（処理名ごとに、処理中の PC 名を持つ）。</summary>
    Public Class T070XclCtl

        ''' <summary>
        ''' Only two outcomes exist, so a free lock and this machine's own lock look the same to
        ''' callers.
        ''' </summary>
        Public Enum LockStatus
            ''' <summary>ロックなし、または自 PC のロック</summary>
            Success
            ''' <summary>他 PC でロック中</summary>
            Other
        End Enum

        ''' <summary>
        ''' The process name is the only key of the lock row, so every PC that uses the same name
        ''' competes for the same row.
        ''' </summary>
        Private ReadOnly _syoriNm As String

        Public Sub New(ByVal syoriNm As String)
            _syoriNm = syoriNm
        End Sub

        ''' <summary>他 PC がロックしていれば Other（lockPC にその PC 名）、それ以外は Success。</summary>
        Public Function CheckLockFile(ByRef lockPC As String) As LockStatus
            ' The lookup spans all PCs, and only the first row found is examined.
            Dim row As DataRow = Db.FirstRow(Db.Query("SELECT pc_nm FROM T070XclCtl WHERE syori_nm = @0", _syoriNm))
            ' lockPC is left unchanged when no row exists.
            If row Is Nothing Then Return LockStatus.Success
            lockPC = DBHelper.GetString(row("pc_nm"))
            ' A row written by this same machine, for example one left by an earlier run, does not
            ' block it.
            If lockPC = Environment.MachineName Then Return LockStatus.Success
            Return LockStatus.Other
        End Function

        ''' <summary>
        ''' Expected order of calls: CheckLockFile, then CreateLockFile when it returns Success,
        ''' then DeleteLockFile when the work ends.
        ''' </summary>
        Public Sub CreateLockFile()
            ' With no column list, the values must follow the table's column order: process name,
            ' machine name, timestamp. INSERT OR REPLACE replaces a row that conflicts on a unique
            ' key instead of failing.
            Db.Execute("INSERT OR REPLACE INTO T070XclCtl VALUES (@0, @1, @2)", _syoriNm, Environment.MachineName, Now.ToString("yyyyMMddHHmmss"))
        End Sub

        ''' <summary>自 PC のロックだけを外す。</summary>
        Public Sub DeleteLockFile()
            ' A row held by another machine is left in place.
            Db.Execute("DELETE FROM T070XclCtl WHERE syori_nm = @0 AND pc_nm = @1", _syoriNm, Environment.MachineName)
        End Sub

        ''' <summary>
        ''' 帳票（コレクト回収代行配信一覧、コレクト回収/返却連絡書）のレイアウトファイルを
        ''' ApplicationDrive\rpx からアプリケーションフォルダの rpx へ、新しいものだけコピーする。
        ''' </summary>
        Public Shared Sub CustRPXCopy()
            Dim src As String = Path.Combine(SystemContext.SysInfo.ApplicationDrive, "rpx")
            ' A missing source folder is not an error; nothing is copied.
            If Not Directory.Exists(src) Then Return
            Dim dest As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "rpx")
            ' CreateDirectory does nothing when the folder already exists.
            Directory.CreateDirectory(dest)
            ' Only top-level *.rpx files are copied; subfolders are not searched.
            For Each fi As FileInfo In New DirectoryInfo(src).GetFiles("*.rpx")
                Dim target As New FileInfo(Path.Combine(dest, fi.Name))
                ' A file is copied when the target is missing or strictly older. A target that is
                ' as new or newer is kept, and overwrite is True because the target may already
                ' exist.
                If Not target.Exists OrElse target.LastWriteTime < fi.LastWriteTime Then fi.CopyTo(target.FullName, True)
            Next
        End Sub
    End Class

    ''' <summary>ログイングループ。</summary>
    Public Class T070GrpLinMst
        ''' <summary>データベースにあるすべてのグループ（画面表示時は会員・PC がまだ決まっていない）。</summary>
        Public Shared Function GetAllData() As DataTable
            Return Db.Query("SELECT login_group_id, login_group_nm FROM T070GrpLinMst ORDER BY login_group_id")
        End Function

        Public Shared Function IsGroupPassExist(ByVal groupId As String) As Boolean
            ' IFNULL makes a NULL password and an empty one both count as no password.
            Return Db.Query("SELECT 1 FROM T070GrpLinMst WHERE" & Db.Member & "AND login_group_id = @2 AND IFNULL(login_password, '') <> ''",
                            SystemContext.ComMemberID, SystemContext.ComPcID, groupId).Rows.Count > 0
        End Function

        ''' <summary>グループとパスワードが合う行（パスワードのないグループは空のパスワードで合う）。</summary>
        Public Shared Function CheckGroup(ByVal groupId As String, ByVal password As String) As DataTable
            ' The password is compared exactly, so an empty password matches a group whose stored
            ' password is NULL or empty.
            Return Db.Query("SELECT * FROM T070GrpLinMst WHERE" & Db.Member & "AND login_group_id = @2 AND IFNULL(login_password, '') = @3",
                            SystemContext.ComMemberID, SystemContext.ComPcID, groupId, password)
        End Function
    End Class

    ''' <summary>ログインユーザー。</summary>
    Public Class T070UsrLinMst
        Public Shared Function GetUserLinMstData() As DataTable
            ' All members and PCs are returned, not only the logged-in one.
            Return Db.Query("SELECT * FROM T070UsrLinMst ORDER BY com_member_id, com_pc_id, login_user_id")
        End Function

        ''' <summary>グループに属さない（login_group_id が空白の）ユーザー。</summary>
        Public Shared Function CheckNoGroup() As DataTable
            ' TRIM makes a login_group_id made only of spaces count as no group.
            Return Db.Query("SELECT * FROM T070UsrLinMst WHERE" & Db.Member & "AND TRIM(IFNULL(login_group_id, '')) = ''",
                            SystemContext.ComMemberID, SystemContext.ComPcID)
        End Function
    End Class

    ''' <summary>会員台帳（有効期間 valid_from から valid_to まで、yyyyMMdd）。</summary>
    Public Class T070MemberDic
        ''' <summary>今日が有効期間に入る行。あれば SystemContext.MemberDic にも置く。</summary>
        Public Shared Function GetCurrentComMemberInfo() As DataRow
            ' yyyyMMdd strings are fixed width, so text comparison orders them as dates. A NULL
            ' valid_to is read as 99999999, an open-ended period, and when periods overlap the one
            ' that starts latest wins.
            Return Keep(Db.FirstRow(Db.Query("SELECT * FROM T070MemberDic WHERE" & Db.Member & "AND valid_from <= @2 AND IFNULL(valid_to, '99999999') >= @2 ORDER BY valid_from DESC",
                                             SystemContext.ComMemberID, SystemContext.ComPcID, Today.ToString("yyyyMMdd"))))
        End Function

        ''' <summary>有効期間の過ぎた行のうち最も新しいもの。</summary>
        Public Shared Function GetCurrentComMemberInfoPrev() As DataRow
            ' Rows with a NULL valid_to never satisfy "<", so open-ended periods are excluded. The
            ' result, when found, also replaces SystemContext.MemberDic through Keep.
            Return Keep(Db.FirstRow(Db.Query("SELECT * FROM T070MemberDic WHERE" & Db.Member & "AND valid_to < @2 ORDER BY valid_to DESC",
                                             SystemContext.ComMemberID, SystemContext.ComPcID, Today.ToString("yyyyMMdd"))))
        End Function

        ''' <summary>SystemContext.MemberDic の PC 判別コードを会員の台帳に書く。</summary>
        Public Shared Sub SetPcHanbetsuCD()
            ' Every row of the member and PC gets the code, whatever its period.
            ' SystemContext.MemberDic must already be set by a Get call, otherwise reading
            ' pc_discrm_cd fails on Nothing.
            Db.Execute("UPDATE T070MemberDic SET pc_discrm_cd = @2 WHERE" & Db.Member,
                       SystemContext.ComMemberID, SystemContext.ComPcID, SystemContext.MemberDic.pc_discrm_cd)
        End Sub

        Private Shared Function Keep(ByVal row As DataRow) As DataRow
            ' When no row is found, the previous MemberDic stays as it was.
            If row IsNot Nothing Then
                SystemContext.MemberDic = New MemberDicInfo With {
                    .pc_discrm_cd = DBHelper.GetString(row("pc_discrm_cd")),
                    .env_kbn = DBHelper.GetString(row("env_kbn"))}
            End If
            Return row
        End Function
    End Class

    ''' <summary>バックアップ設定。</summary>
    Public Class T070MstBkupRestore
        Public Shared Function FindByPrimaryKey() As DataRow
            ' Only the first row for the member and PC is used, and Nothing means no settings are
            ' stored.
            Return Db.FirstRow(Db.Query("SELECT * FROM T070MstBkupRestore WHERE" & Db.Member, SystemContext.ComMemberID, SystemContext.ComPcID))
        End Function
    End Class

    ''' <summary>グループごとの共通マスタ利用設定。</summary>
    Public Class T070GrpMstStg
        Public Shared Function GetCustComFlg(ByVal memberId As String, ByVal pcId As String, ByVal groupId As String) As Boolean
            Return Flag("cust_com_flg", memberId, pcId, groupId)
        End Function

        Public Shared Function GetPdtComFlg(ByVal memberId As String, ByVal pcId As String, ByVal groupId As String) As Boolean
            Return Flag("pdt_com_flg", memberId, pcId, groupId)
        End Function

        Public Shared Function GetKijiFlg(ByVal memberId As String, ByVal pcId As String, ByVal groupId As String) As Boolean
            Return Flag("kiji_flg", memberId, pcId, groupId)
        End Function

        Private Shared Function Flag(ByVal column As String, ByVal memberId As String, ByVal pcId As String, ByVal groupId As String) As Boolean
            ' The column name is joined into the SQL, so only the fixed names passed by the three
            ' wrappers go there.
            Dim row As DataRow = Db.FirstRow(Db.Query("SELECT " & column & " FROM T070GrpMstStg WHERE" & Db.Member & "AND login_group_id = @2", memberId, pcId, groupId))
            ' A missing row gives False, and only the exact text "1" counts as True.
            Return row IsNot Nothing AndAlso DBHelper.GetString(row(0)) = "1"
        End Function
    End Class

    ''' <summary>会員の遠隔地商品（支払方法コード、センター代行着区分）。</summary>
    Public Class T070MemberFarPdtDic

        ''' <summary>マスタの全件取得が要るとき True。</summary>
        Public Shared Property T030MasterUpFlg As Boolean

        ''' <summary>センター代行着の対象（chaku_kbn = 1）の商品があれば True。</summary>
        Public Shared Function ChakuRecMake(ByVal da As DataAccess) As Boolean
            ' Only com_member_id filters here, so rows of any PC count. chaku_kbn is compared as
            ' the text '1'.
            Return Db.Query("SELECT 1 FROM T070MemberFarPdtDic WHERE com_member_id = @0 AND chaku_kbn = '1'", SystemContext.ComMemberID).Rows.Count > 0
        End Function

        ''' <summary>会員のデータがローカルになければ T030MasterUpFlg を立てる。読めなければ False。</summary>
        Public Shared Function CheckMemberFarPdtDicData() As Boolean
            ' Attempt gives True whenever the query ran, whether or not the flag was set, and
            ' False when it threw; the error is logged.
            Return Utility.Core.Attempt(
                Sub()
                    If Db.Query("SELECT 1 FROM T070MemberFarPdtDic WHERE com_member_id = @0", SystemContext.ComMemberID).Rows.Count = 0 Then
                        ' The flag is only ever set to True here and never cleared.
                        T030MasterUpFlg = True
                    End If
                End Sub)
        End Function

        Public Shared Function GetLblPrtMemberPytMtdCod() As DataTable
            ' The rows are filtered by member only and sorted by far_pdt_cd.
            Return Db.Query("SELECT far_pdt_cd, pyt_mtd_cod FROM T070MemberFarPdtDic WHERE com_member_id = @0 ORDER BY far_pdt_cd", SystemContext.ComMemberID)
        End Function
    End Class
End Namespace
