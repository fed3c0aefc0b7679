Imports jp.pelrora.LabelPrintClient.UserPolicy
Imports jp.pelrora.LabelPrintClient.K01P02V01

''' <summary>
''' The start program. Closing its start or terms screen ends the process, so no test closes them;
''' the start without arguments and the restart through the updater run it as its own process.
''' </summary>
<Collection("app")>
Public Class ProgramBTests

    ''' <summary>
    ''' Unlike the authentication tests this does not reset the app; each test calls SetUpMember
    ''' first and then changes the data it needs.
    ''' </summary>
    Private Shared Function OpenScreen() As Frm420107K01P01V01
        Dialogs.Start()
        Dim screen As New Frm420107K01P01V01
        screen.Show()
        Return screen
    End Function

    <Fact>
    Public Sub StartUpSyncLoadsNewerMastersAndExchangesShipments()
        SetUpMember()
        ' Version 1 with an empty delivery area table makes the center's version of that master
        ' newer; the sync reloads three rows and records version 2.
        Sql("UPDATE T070VerInf SET update_ver = '1' WHERE table_name = 'T021DeliveryArea'")
        Sql("DELETE FROM T021DeliveryArea")
        ' A changed payment method reloads the delivery tables in full.
        Sql("UPDATE T070VerInf SET update_ver = '0' WHERE table_name = 'T070MemberFarPdtDic'")
        Sql("UPDATE T070MemberFarPdtDic SET pyt_mtd_cod = '9'")
        ' An unsent shipment. The center records the D lines it receives and answers S lines with
        ' 引受 only for numbers it has recorded for the member, and C lines with the amount from its
        ' collect.csv; hence send flag 1, status 引受 and 3000.
        Sql("INSERT INTO T040Shukka VALUES ('100000000001', '" & Member & "', '" & Pc & "', '山田', '1000001', '0', NULL, NULL)")
        Dim screen = OpenScreen()
        ' Two waiting rounds run the start-up exchange; both must end OK with no message shown.
        Assert.Equal(DialogResult.OK, New WaitingForm(screen).ShowDialog())
        Assert.Equal(DialogResult.OK, New WaitingForm(screen).ShowDialog())
        Assert.Empty(Dialogs.Shown)
        Assert.Equal(3, Sql("SELECT * FROM T021DeliveryArea").Rows.Count)
        Assert.Equal("2", T070VerInf.FindByPrimaryKey(Member, Pc, "01", "T021DeliveryArea")("update_ver"))
        ' The full reload restores the payment methods 1 and 2 that were overwritten with 9 above.
        Assert.Equal({"1", "2"}, Sql("SELECT pyt_mtd_cod FROM T070MemberFarPdtDic ORDER BY far_pdt_cd").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()))
        Dim shipment As DataRow = Sql("SELECT send_flg, tsuiseki_status, collect_seisan FROM T040Shukka").Rows(0)
        Assert.Equal({"1", "引受", "3000"}, shipment.ItemArray.Select(Function(v) v.ToString()))

    End Sub

    <Fact>
    Public Sub LoginWithoutGroupsNeedsAUserWithoutGroup()
        SetUpMember()
        Sql("UPDATE T070UsrLinMst SET login_group_id = 'G9'")
        Dim screen = OpenScreen()
        ' With no groups defined the group box is hidden. Every user belongs to G9, so a login
        ' without a group finds no user and the screen stays with message E0742019017.
        Assert.False(screen.cmbGroup.Visible)
        screen.btnLogin.PerformClick()
        Assert.Equal(Utility.MessageManger.GetMessage("E0742019017"), Dialogs.Shown.Last())
        Assert.True(screen.Visible)
        ' A user without a group, and no agreement row for the member: the start menu opens.
        Sql("UPDATE T070UsrLinMst SET login_group_id = ' '")
        Sql("DELETE FROM T070VerInf WHERE hyouji_ctrl = 'AC'")
        Dim menu As String = Nothing
        ' The callback reads the start menu's first control text, which names the member, and
        ' closes the menu so the click returns.
        Dialogs.Start(Sub(f)
                          menu = f.Controls(0).Text
                          f.Close()
                      End Sub)
        screen.btnLogin.PerformClick()
        Assert.Contains("会員番号：" & Member, menu)
    End Sub

    <Fact>
    Public Sub LoginWithGroupShowsTheNewTermsThenTheStartMenu()
        SetUpMember()
        Sql("INSERT INTO T070GrpLinMst VALUES ('" & Member & "', '" & Pc & "', 'G1', '出荷', 'pw')")
        Sql("INSERT INTO T070GrpLinMst VALUES ('" & Member & "', '" & Pc & "', 'G2', '事務', NULL)")
        ' A terms date of 20261201 in download_ver makes the agreement screen appear before the
        ' menu.
        Sql("UPDATE T070VerInf SET download_ver = '20261201' WHERE hyouji_ctrl = 'AC'")
        ' Main shows the screen before the member and PC are known.
        SystemContext.ComMemberID = String.Empty
        SystemContext.ComPcID = String.Empty
        Dim screen = OpenScreen()
        ' The box holds the two groups plus one more entry at index 0. G1 is at index 1, and going
        ' back to index 0 empties the password.
        Assert.Equal(3, screen.cmbGroup.Items.Count)
        screen.cmbGroup.SelectedIndex = 1
        screen.txtPassword.Text = "bad"
        screen.btnLogin.PerformClick()
        Assert.Equal(Utility.MessageManger.GetMessage("E0742019015"), Dialogs.Shown.Last())
        screen.cmbGroup.SelectedIndex = 0
        Assert.Equal("", screen.txtPassword.Text)
        screen.cmbGroup.SelectedIndex = 1
        screen.txtPassword.Text = "pw"
        Dim terms As String = Nothing, startEnabledBeforeTick As Boolean = True, menu As String = Nothing
        ' The callback handles both forms in turn. On the terms form it calls KeepProcessOnClose
        ' first, notes that the start-menu button is disabled before the agreement box is ticked,
        ' then ticks the box and clicks the button.
        Dialogs.Start(Sub(f)
                          If TypeOf f Is PolicyAgreementForm Then
                              Dim policy = DirectCast(f, PolicyAgreementForm)
                              KeepProcessOnClose(policy)
                              terms = policy.txtHonbun.Text
                              startEnabledBeforeTick = policy.btnStartMenu.Enabled
                              policy.chkRiyoKiyakuDoui.Checked = True
                              policy.btnStartMenu.PerformClick()
                          ElseIf TypeOf f Is Frm420107K01P02V01 Then
                              menu = f.Controls(0).Text
                              f.Close()
                          End If
                      End Sub)
        screen.btnLogin.PerformClick()
        Assert.StartsWith("ゆうパックプリントＲ 利用規約", terms)
        Assert.False(startEnabledBeforeTick)
        Assert.Contains("グループ：出荷", menu)
        ' Agreeing copies the terms date into update_ver and puts the chosen group into
        ' SystemContext.
        Assert.Equal("20261201", T070VerInf.FindByPrimaryKey(Member, Pc, "AC", "利用規約同意年月日")("update_ver"))
        Assert.Equal("G1", SystemContext.LoginGroupID)
    End Sub

    <Fact>
    Public Sub UpdateServiceMovesVersionsThroughTheSharedDrive()
        ' Runs in SQL_SERVER mode; two module versions are laid out under verapp/<version>/x64.
        TestApp.Reset("SQL_SERVER")
        Dim verapp As String = Path.Combine(AppDir, "verapp"), prgNew As String = Path.Combine(AppDir, "zdrive", "PrgNew")
        For Each d As String In {verapp, prgNew}
            If Directory.Exists(d) Then Directory.Delete(d, True)
        Next
        For Each v As String In {"1.0.1", "1.0.2"}
            Directory.CreateDirectory(Path.Combine(verapp, v, "x64"))
            File.WriteAllText(Path.Combine(verapp, v, "x64", "module.txt"), v)
        Next
        Dim service As New Svc420107K01P01V01
        ' CopyTozDrv zips each version folder into zdrive/PrgNew and empties verapp. CopyToLocal
        ' then brings back 1.0.1 only and leaves a file named 1.0.0 in verapp.
        Assert.True(service.CopyTozDrv())
        Assert.Equal({"1.0.1.zip", "1.0.2.zip"}, Directory.GetFiles(prgNew).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Empty(Directory.GetFileSystemEntries(verapp))
        Assert.True(service.CopyToLocal("1.0.0", "1.0.1"))
        Assert.Equal("1.0.1", File.ReadAllText(Path.Combine(verapp, "1.0.1", "x64", "module.txt")))
        Assert.False(Directory.Exists(Path.Combine(verapp, "1.0.2")))
        Assert.True(File.Exists(Path.Combine(verapp, "1.0.0")))
        ' Versions compare as numbers part by part: 10 > 9 on the third part gives VerUpper, where
        ' a text comparison would put 1.0.9 first.
        Assert.Equal(Svc420107K01P01V01.VerCmpStatus.VerUpper, service.VersionComp("1.0.10", "1.0.9"))
    End Sub

    <Fact>
    Public Sub StartPrunesBackupsSyncsAndRestartsThroughTheUpdaterForANewModule()
        SetUpMember()
        ' With the program row at 1.0.0, the center's module 1.0.1 counts as newer.
        Sql("UPDATE T070VerInf SET update_ver = '1.0.0', download_ver = '1.0.0' WHERE hyouji_ctrl = '06'")
        Dim backup As String = Path.Combine(AppDir, "backup"), verapp As String = Path.Combine(AppDir, "verapp"), shrjis As String = Path.Combine(AppDir, "io", "shrjis.log")
        For Each d As String In {backup, verapp}
            If Directory.Exists(d) Then Directory.Delete(d, True)
            Directory.CreateDirectory(d)
        Next
        File.Delete(shrjis)
        ' Retention is the last value, 5, of the backup setting row. The backup dated six days ago
        ' goes, the one dated five days ago stays, and the run adds its own dated START backup.
        Dim old As String = Today.AddDays(-6).ToString("yyyyMMdd") & "090000_START.zip", kept As String = Today.AddDays(-5).ToString("yyyyMMdd") & "090000_START.zip"
        File.WriteAllText(Path.Combine(backup, old), "")
        File.WriteAllText(Path.Combine(backup, kept), "")
        Sql("INSERT INTO T070MstBkupRestore VALUES ('" & Member & "', '" & Pc & "', '1', '0', '" & backup & "', 5)")
        ' The program runs as its own process under mono, since it restarts itself through the
        ' updater.
        Using start As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDir, "420107K01P01V01.exe") & """") With {.UseShellExecute = False})
            ' The first run downloads module 1.0.1 and starts the updater, which starts the program
            ' again with the new version; that run ends its start-up with the address data (ZIP END).
            Dim until As Date = Now.AddSeconds(90)
            ' Polls every half second for up to 90 seconds until the address-data log shows ZIP
            ' END from the restarted run.
            Do Until (File.Exists(shrjis) AndAlso File.ReadAllText(shrjis).Contains("ZIP END")) OrElse Now > until
                Threading.Thread.Sleep(500)
            Loop
            ' pkill ends any run still open, so the assert after it finds the process gone.
            Process.Start("pkill", "-f """ & Path.Combine(AppDir, "420107K01P01V01.exe") & """").WaitForExit()
            Assert.True(start.HasExited)
        End Using
        Dim names = Directory.GetFiles(backup).Select(Function(f) Path.GetFileName(f)).ToArray()
        Assert.DoesNotContain(old, names)
        Assert.Contains(kept, names)
        Assert.Contains(names, Function(n) n.StartsWith(Today.ToString("yyyyMMdd")) AndAlso n.EndsWith("_START.zip"))
        ' readme.txt in verapp/1.0.1 shows the downloaded module was unpacked, and both program
        ' versions read 1.0.1.
        Assert.True(File.Exists(Path.Combine(verapp, "1.0.1", "readme.txt")))
        Dim program As DataRow = T070VerInf.FindByPrimaryKey(Member, Pc, "06", " ")
        Assert.Equal({"1.0.1", "1.0.1"}, {program("update_ver"), program("download_ver")})
    End Sub
End Class
