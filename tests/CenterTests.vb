Imports Byd.Connection
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Biz
Imports jp.pelrora.LabelPrintClient.Z01I01V01.CenterInterface

''' <summary>
''' Every test class here carries the collection name "app", and xUnit runs the tests of one
''' collection one after another, so tests that reset and share AppDir and its database cannot
''' overlap.
''' </summary>
<Collection("app")>
Public Class CenterTests

    ''' <summary>Logged in as the test member with the PC code the center registers for the PC.</summary>
    Private Shared Sub Register()
        TestApp.Reset(center:=CenterStandIn.Address())
        CopyTemplateVersions()
        Dim errData As New Hashtable
        ' The center accepts only a 10-character password: "ro" or "rf" followed by the first 8
        ' hex digits of the MD5 of the member number written four times. On success it issues a
        ' new 16-character code and stores it, and the later exchanges in these tests are checked
        ' against that code.
        Assert.True(New PCHanbetsuCDNewReq().Request(InitialPassword("ro", Member), String.Empty, errData))
    End Sub

    <Fact>
    Public Sub NewerMastersAreLoadedAndTheirVersionsRecorded()
        Register()
        Dim masters As DataTable = Nothing, download As DataTable = Nothing, centerTime As String = Nothing
        ' On success VersionCheck returns an empty string and fills the out tables: four masters
        ' count as newer, and the download row carries 1.0.1, which beats 1.0.0 on its third part.
        Assert.Equal("", CenterServiceAction.VersionCheck(masters, download, centerTime))
        Assert.Equal(4, masters.Rows.Count)
        Assert.Equal("1.0.1", download.Rows(0)("Version"))
        Assert.Equal("", CenterServiceAction.MasterDownload(DataAccess.GetInstance, masters))
        Assert.Equal("", CenterServiceAction.TableUpdate(DataAccess.GetInstance, masters))
        Assert.Equal(5, Sql("SELECT * FROM T021DeliveryDays").Rows.Count)
        Dim ver As DataRow = T070VerInf.FindByPrimaryKey(Member, Pc, "01", "T021DeliveryDays")
        Assert.Equal("3", ver("update_ver"))
        Assert.Equal(centerTime, ver("before_check_date"))
        Assert.Equal(SystemContext.MemberDic.pc_discrm_cd, T070MemberDic.GetCurrentComMemberInfo()("pc_discrm_cd"))
        Assert.Equal("20261201", T070VerInf.FindByPrimaryKey(Member, Pc, "AC", "利用規約同意年月日")("download_ver"))

        ' Once the tables are loaded nothing is newer any more, so a second check gives back no
        ' masters table at all.
        Assert.Equal("", CenterServiceAction.VersionCheck(masters, download, centerTime))
        Assert.Null(masters)
    End Sub

    <Fact>
    Public Sub PcCodeMismatchAndUnknownMemberAreRefused()
        Register()
        SystemContext.MemberDic.pc_discrm_cd = "WRONG"
        ' A wrong PC code is refused with the center's E006 text and leaves exactly one
        ' IF_ERROR_03 marker in the app folder.
        Assert.Contains("PC判別コードが一致しません", CenterServiceAction.VersionCheck(Nothing, Nothing, Nothing))
        Assert.Single(Directory.GetFiles(AppDir, "IF_ERROR_03_*.dat"))
        SystemContext.ComMemberID = "99999999"
        Dim errData As New Hashtable
        ' For an unknown member the client reports ReturnCD 9999 while passing on the center's
        ' E001 text.
        Assert.False(New PCHanbetsuCDNewReq().Request(InitialPassword("ro", "99999999"), String.Empty, errData))
        Assert.Equal({"9999", "会員番号が登録されていません。"}, {errData("ReturnCD"), errData("ErrorInfo")})
    End Sub

    <Fact>
    Public Sub CenterDownLeavesAMarkerThatTheNextGoodExchangeRemoves()
        Register()
        ' Nothing listens on port 1, so the exchange fails and leaves today's IF_ERROR_01 marker;
        ' the next good exchange clears every IF_*.dat file.
        SystemContext.SysInfo.CenterAddress = "http://127.0.0.1:1/"
        Assert.NotEqual("", CenterServiceAction.LoginInfoSend())
        Assert.True(File.Exists(Path.Combine(AppDir, "IF_ERROR_01_" & Today.ToString("yyyyMMdd") & ".dat")))
        SystemContext.SysInfo.CenterAddress = CenterStandIn.Address()
        Assert.Equal("", CenterServiceAction.LoginInfoSend())
        Assert.Empty(Directory.GetFiles(AppDir, "IF_*.dat"))
    End Sub

    <Fact>
    Public Sub OfflineFramesAreReadUntilNoneIsLeft()
        TestApp.Reset(center:=CenterStandIn.Address())
        Dim drive As String = Path.Combine(AppDir, "drive")
        If Directory.Exists(drive) Then Directory.Delete(drive, True)
        ' Export writes member 87654321's masters and one frames_NNN.csv per unissued frame; the
        ' loop asks for frames until Nothing comes back, and two frames give two numbering rows of
        ' kind 01.
        CenterStandIn.Export("87654321", drive)
        SystemContext.ComMemberID = "87654321"
        SystemContext.USBDrive = drive
        Dim errData As New Hashtable
        Assert.True(New UsbImport().Receive(Nothing, errData))
        Dim count As Integer = 0
        Dim req As New TsuisekiNoNewReq With {.InstallLMode = 1, .ExecMode = "ResponseOnly"}
        Do
            Dim frame As New DataTable
            Assert.True(req.KamotsuRequest(Nothing, frame, String.Empty, errData))
            If frame Is Nothing Then Exit Do
            count += 1
        Loop
        Assert.Equal(2, count)
        Assert.Equal(2, Sql("SELECT * FROM T070Numbering WHERE com_member_id = '87654321' AND numbering_kbn = '01'").Rows.Count)
    End Sub
End Class
