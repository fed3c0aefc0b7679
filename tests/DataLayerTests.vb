Imports Byd.Connection

<Collection("app")>
Public Class DataLayerTests

    <Fact>
    Public Sub RolledBackTransactionLeavesNothing()
        TestApp.Reset()
        Dim da As DataAccess = DataAccess.GetInstance
        ' Of the two inserts, only the committed X2 is expected in the table afterwards.
        da.BeginTransaction()
        Sql("INSERT INTO T040Shukka (tsuiseki_no) VALUES ('X1')")
        da.Rollback()
        da.BeginTransaction()
        Sql("INSERT INTO T040Shukka (tsuiseki_no) VALUES ('X2')")
        da.Commit()
        Assert.Equal({"X2"}, Sql("SELECT tsuiseki_no FROM T040Shukka").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()))
    End Sub

    <Fact>
    Public Sub VersionUpdatesTouchOnlyTheGivenKinds()
        TestApp.Reset()
        CopyTemplateVersions()
        ' The last argument picks the column: 1 writes update_ver (kind 06 gets 9.9.9 while its
        ' download_ver stays 1.0.0), and 0 writes download_ver (AC keeps update_ver 20000101 and
        ' gets 20261201).
        T070VerInf.UpdateVer(DataAccess.GetInstance, "9.9.9", {"06"}, " ", 1)
        T070VerInf.UpdateVer(DataAccess.GetInstance, "20261201", {"AC"}, String.Empty, 0)
        T070VerInf.UpdateBeforeCheckDate(DataAccess.GetInstance, "02", "20260101000000", String.Empty)
        ' Every other kind keeps its template values, update_ver 0 and check date 19700101090000,
        ' and the template member 00000000 keeps 1.0.0, so only the test member's given kinds
        ' change.
        Dim rows = Sql("SELECT hyouji_ctrl, update_ver, download_ver, before_check_date FROM T070VerInf WHERE com_member_id = '" & Member & "'").Rows.Cast(Of DataRow)
        For Each r In rows
            Select Case r(0).ToString()
                Case "06" : Assert.Equal("9.9.9", r(1)) : Assert.Equal("1.0.0", r(2))
                Case "AC" : Assert.Equal("20000101", r(1)) : Assert.Equal("20261201", r(2))
                Case "02" : Assert.Equal("20260101000000", r(3))
                Case Else : Assert.Equal("0", r(1)) : Assert.Equal("19700101090000", r(3))
            End Select
        Next
        Assert.Equal("1.0.0", Sql("SELECT update_ver FROM T070VerInf WHERE com_member_id = '00000000' AND hyouji_ctrl = '06'").Rows(0)(0))
        Assert.Equal(2, T070VerInf.GetMasterVer({"02"}, String.Empty).Rows.Count)
    End Sub

    <Fact>
    Public Sub LockIsFreeOwnOrOtherPc()
        TestApp.Reset()
        Dim lock As New T070XclCtl("420107K01P01V01")
        Dim pcName As String = String.Empty
        ' With no lock row the check succeeds; after CreateLockFile it still succeeds for the same
        ' PC and reports this machine's name as the holder.
        Assert.Equal(T070XclCtl.LockStatus.Success, lock.CheckLockFile(pcName))
        lock.CreateLockFile()
        Assert.Equal(T070XclCtl.LockStatus.Success, lock.CheckLockFile(pcName))
        Assert.Equal(Environment.MachineName, pcName)
        ' Renaming the holder to another PC turns the same check into Other with that name, and
        ' after DeleteLockFile one row is still in the table.
        Sql("UPDATE T070XclCtl SET pc_nm = 'OTHERPC'")
        Assert.Equal(T070XclCtl.LockStatus.Other, lock.CheckLockFile(pcName))
        Assert.Equal("OTHERPC", pcName)
        lock.DeleteLockFile()
        Assert.Equal(1, Sql("SELECT * FROM T070XclCtl").Rows.Count)
    End Sub

    <Fact>
    Public Sub MemberLedgerCurrentAndPrevious()
        TestApp.Reset()
        Dim past As String = Today.AddDays(-30).ToString("yyyyMMdd"), yesterday As String = Today.AddDays(-1).ToString("yyyyMMdd")
        ' A ledger row valid from 30 days ago to yesterday is not current but is what the
        ' previous-info lookup returns. A row from today with no end date becomes current, and
        ' reading it also fills SystemContext.MemberDic, whose env_kbn is then the '1' from that
        ' row.
        Sql("INSERT INTO T070MemberDic VALUES ('" & Member & "', '" & Pc & "', '" & past & "', '" & yesterday & "', 'OLD', '0', '0')")
        Assert.Null(T070MemberDic.GetCurrentComMemberInfo())
        Assert.Equal("OLD", T070MemberDic.GetCurrentComMemberInfoPrev()("pc_discrm_cd"))
        Sql("INSERT INTO T070MemberDic VALUES ('" & Member & "', '" & Pc & "', '" & Today.ToString("yyyyMMdd") & "', NULL, 'NEW', '1', '0')")
        Assert.Equal("NEW", T070MemberDic.GetCurrentComMemberInfo()("pc_discrm_cd"))
        Assert.Equal("1", SystemContext.MemberDic.env_kbn)
    End Sub

    <Fact>
    Public Sub GroupPasswordCheck()
        TestApp.Reset()
        ' G1 has a password and G2 has NULL: only G1 counts as having one, G1 matches only
        ' "secret", and G2 matches with an empty password.
        Sql("INSERT INTO T070GrpLinMst VALUES ('" & Member & "', '" & Pc & "', 'G1', '出荷', 'secret'), ('" & Member & "', '" & Pc & "', 'G2', '事務', NULL)")
        Assert.True(T070GrpLinMst.IsGroupPassExist("G1"))
        Assert.False(T070GrpLinMst.IsGroupPassExist("G2"))
        Assert.Equal(1, T070GrpLinMst.CheckGroup("G1", "secret").Rows.Count)
        Assert.Equal(0, T070GrpLinMst.CheckGroup("G1", "wrong").Rows.Count)
        Assert.Equal(1, T070GrpLinMst.CheckGroup("G2", String.Empty).Rows.Count)
    End Sub

    <Fact>
    Public Sub BackupNameStartsWithItsDate()
        TestApp.Reset()
        Dim dir As String = Path.Combine(AppDir, "backup")
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        ' The backup is a zip holding only the database file. Its name is longer than 14
        ' characters and its first eight characters are today's date as yyyyMMdd.
        Assert.True(Biz.BizCommon.BackUpDatabase(New Hashtable From {{"backup_path", dir}}, "START"))
        Dim name As String = Directory.GetFiles(dir, "*.zip").Single()
        name = Path.GetFileName(name)
        Assert.True(name.Length > 14)
        Assert.Equal(Today, CDate(name.Substring(0, 4) & "/" & name.Substring(4, 2) & "/" & name.Substring(6, 2)))
        Using zip = System.IO.Compression.ZipFile.OpenRead(Path.Combine(dir, name))
            Assert.Equal("labelprint.accdb", zip.Entries.Single().Name)
        End Using
    End Sub
End Class
