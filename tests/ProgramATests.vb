Imports jp.pelrora.LabelPrintClient.Z02P04V01

''' <summary>The authentication set-up program, driven through its own screen.</summary>
<Collection("app")>
Public Class ProgramATests

    Private Shared Function OpenScreen() As Frm420107Z02P04V01Main
        TestApp.Reset(center:=CenterStandIn.Address())
        ' Removing the install marker yprins and the links file means the asserts below see only
        ' what this authentication writes.
        For Each f As String In {"yprins", "labelprint.accdb.links"}
            File.Delete(Path.Combine(AppDir, f))
        Next
        ' Afterwards Dialogs.Shown holds the texts of the messages the screen showed, in order.
        Dialogs.Start()
        Dim screen As New Frm420107Z02P04V01Main
        screen.Show()
        Return screen
    End Function

    Private Shared Sub Authenticate(ByVal screen As Frm420107Z02P04V01Main, ByVal member As String, ByVal pcId As String, ByVal password As String)
        screen.txtMemberID.Text = member
        screen.txtPCID.Text = pcId
        screen.txtPassword.Text = password
        screen.btnNinsho.PerformClick()
    End Sub

    <Fact>
    Public Sub OnlineAuthenticationSetsUpTheMember()
        Dim screen = OpenScreen()
        ' The online path ends with the master message. yprins then holds "member,PC", the
        ' template rows of member 00000000 are gone, masters and menu settings are loaded, four
        ' link lines are written and the screen has closed.
        Authenticate(screen, Member, Pc, InitialPassword("ro", Member))
        Assert.Equal("マスタの受信/取込処理が完了しました。" & vbCrLf & "続いてゆうプリRのログインユーザーを作成してください。", Dialogs.Shown.Last())
        Assert.Equal(Member & "," & Pc, File.ReadAllText(Path.Combine(AppDir, "yprins")).Trim())
        Assert.Equal(0, Sql("SELECT * FROM T070VerInf WHERE com_member_id = '00000000'").Rows.Count)
        Assert.Equal("3", T070VerInf.FindByPrimaryKey(Member, Pc, "01", "T021DeliveryDays")("update_ver"))
        Assert.Equal(2, Sql("SELECT * FROM T070MenuSetting WHERE com_member_id = '" & Member & "'").Rows.Count)
        Assert.Equal(5, Sql("SELECT * FROM T021DeliveryDays").Rows.Count)
        Assert.Equal(4, File.ReadAllLines(Path.Combine(AppDir, "labelprint.accdb.links")).Length)
        Assert.False(screen.Visible)
    End Sub

    <Fact>
    Public Sub OfflineAuthenticationImportsFromTheChosenDrive()
        Dim screen = OpenScreen()
        Dim drive As String = Path.Combine(AppDir, "usbdrive")
        If Directory.Exists(drive) Then Directory.Delete(drive, True)
        CenterStandIn.Export(Member, drive)
        Dim listed As String() = Nothing
        ' The callback answers the drive chooser: it keeps the drives offered, which must include
        ' the root "/", then adds the export folder, selects it and confirms.
        Dialogs.Start(Sub(f)
                          Dim chooser = DirectCast(f, MasterImportSubForm)
                          listed = chooser.cmbUSB.Items.Cast(Of String).ToArray()
                          chooser.cmbUSB.Items.Add(drive)
                          chooser.cmbUSB.SelectedItem = drive
                          chooser.btnOK.PerformClick()
                      End Sub)
        ' The "rf" prefix, where the online test uses "ro", is what brings up the chooser. The
        ' client then leaves request_<PC>.txt on the drive, and no frames_* file is left in
        ' usbimport.
        Authenticate(screen, Member, Pc, InitialPassword("rf", Member))
        Assert.Contains("/", listed)
        Assert.True(File.Exists(Path.Combine(drive, "yprdata", Member, "request_" & Pc & ".txt")))
        Assert.Equal("マスタの取込処理が完了しました。" & vbCrLf & "続いてゆうプリRのログインユーザーを作成してください。", Dialogs.Shown.Last())
        Assert.Equal(3, Sql("SELECT * FROM T021DeliveryArea").Rows.Count)
        Assert.Equal(2, Sql("SELECT * FROM T070Numbering WHERE com_member_id = '" & Member & "' AND numbering_kbn = '01'").Rows.Count)
        Assert.Empty(Directory.GetFiles(Path.Combine(AppDir, "usbimport"), "frames_*"))
    End Sub

    <Fact>
    Public Sub InputIsCheckedBeforeAnythingIsSent()
        Dim screen = OpenScreen()
        ' Each attempt leaves out or spoils one input: "ro1234" is too short, the "xx" prefix is
        ' wrong, and "ro00000000" has the right shape but not the digest. Each gives its own
        ' message in order, and the template program row is still there, so no set-up ran.
        Authenticate(screen, "", Pc, "x")
        Authenticate(screen, Member, "", "x")
        Authenticate(screen, Member, Pc, "")
        Authenticate(screen, Member, Pc, "ro1234")
        Authenticate(screen, Member, Pc, "xx" & InitialPassword("ro", Member).Substring(2))
        Authenticate(screen, Member, Pc, "ro00000000")
        Assert.Equal({"会員番号を入力してください。", "PCIDを入力してください。", "初回認証用のパスワードを入力してください。",
                      "初回認証用のパスワードが正しくありません。", "初回認証用のパスワードが正しくありません。", "初回認証用のパスワードが正しくありません。"}, Dialogs.Shown)
        Assert.Equal(1, Sql("SELECT * FROM T070VerInf WHERE com_member_id = '00000000' AND hyouji_ctrl = '06'").Rows.Count)
        For Each c As Char In "1a"
            Dim press As New KeyPressEventArgs(c)
            ' The PC ID key handler is private, so it is called by reflection: a digit passes,
            ' while a letter is marked handled and so dropped.
            screen.GetType().GetMethod("txtPCID_KeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(screen, {screen.txtPCID, press})
            Assert.Equal(c = "a"c, press.Handled)
        Next
        screen.btnCancel.PerformClick()
        Assert.False(screen.Visible)
    End Sub
End Class
