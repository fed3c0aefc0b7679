Imports Mono.Data.Sqlite

''' <summary>
''' The test run's application folder is the test assembly's folder: settings file and database are
''' made there, and every test starts from the schema's seed data.
''' </summary>
Public Module TestApp
    Public Const Member As String = "12345678"
    Public Const Pc As String = "0001"

    Public ReadOnly Property AppDir As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    ''' <summary>Fresh seed data, logged in as Member/Pc; settings as given (once per run).</summary>
    Public Sub Reset(Optional ByVal sqlType As String = "MDB", Optional ByVal center As String = "http://127.0.0.1:1/")
        File.WriteAllLines(Path.Combine(AppDir, SystemContext.SettingsFile), {
            "SQLType=" & sqlType, "Database=labelprint.accdb", "ApplicationDrive=" & Path.Combine(AppDir, "zdrive"),
            "AccessPassword=pw", "ClientVersion=1.0.0", "CenterAddress=" & center})
        Dim db As String = Path.Combine(AppDir, "labelprint.accdb")
        If Not File.Exists(db) Then SqliteConnection.CreateFile(db)
        Assert.True(SystemContext.Initialize())
        Using cn As New SqliteConnection("Data Source=" & db), cmd As SqliteCommand = cn.CreateCommand()
            cn.Open()
            cmd.CommandText = File.ReadAllText(Path.Combine(AppDir, "schema.sql"))
            cmd.ExecuteNonQuery()
            For Each table As String In {"T070VerInf", "T070Numbering", "T070MenuSetting", "T070XclCtl", "T070GrpLinMst", "T070UsrLinMst",
                                         "T070MemberDic", "T070MstBkupRestore", "T070GrpMstStg", "T070MemberFarPdtDic", "T021DeliveryDays",
                                         "T021DeliveryArea", "T040Shukka"}
                cmd.CommandText = "DELETE FROM " & table
                cmd.ExecuteNonQuery()
            Next
            cmd.CommandText = File.ReadAllText(Path.Combine(AppDir, "schema.sql"))
            cmd.ExecuteNonQuery()
        End Using
        For Each marker As String In Directory.GetFiles(AppDir, "IF_*.dat")
            File.Delete(marker)
        Next
        SystemContext.ComMemberID = Member
        SystemContext.ComPcID = Pc
    End Sub

    ''' <summary>
    ''' The state program A leaves for the test member (PC code registered, masters and ledger
    ''' loaded), the client module up to date, and a login user without a group.
    ''' </summary>
    Public Sub SetUpMember(Optional ByVal sqlType As String = "MDB")
        Reset(sqlType, CenterStandIn.Address())
        CopyTemplateVersions()
        Dim errData As New Hashtable, masters As DataTable = Nothing
        Assert.True(New CenterInterface.PCHanbetsuCDNewReq().Request(CenterStandIn.InitialPassword("ro", Member), String.Empty, errData))
        Dim versions As New DataTable
        versions.Columns.Add("MasterCategory")
        versions.Columns.Add("MasterVersion")
        For Each r As DataRow In T070VerInf.GetMasterVer({"01", "02"}, String.Empty).Rows
            versions.Rows.Add(r("table_name"), r("update_ver"))
        Next
        Dim load As New CenterInterface.MasterReq
        Assert.True(load.Request(versions, masters, String.Empty, errData))
        Assert.True(load.Update(Nothing, errData))
        Sql("UPDATE T070VerInf SET update_ver = '1.0.1', download_ver = '1.0.1' WHERE hyouji_ctrl = '06'")
        Sql("UPDATE T070VerInf SET download_ver = update_ver WHERE hyouji_ctrl = 'AC'")
        Sql("INSERT INTO T070UsrLinMst VALUES ('" & Member & "', '" & Pc & "', 'user1', '利用者1', ' ')")
    End Sub

    ''' <summary>Runs SQL against the test database.</summary>
    Public Function Sql(ByVal text As String) As DataTable
        Dim dt As New DataTable
        Using pq As Byd.Connection.PreparedQuery = Byd.Connection.DataAccess.GetInstance.CreatePreparedQuery(text)
            pq.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>Copies the template version rows to the test member, as authentication does.</summary>
    Public Sub CopyTemplateVersions()
        Sql("INSERT INTO T070VerInf SELECT '" & Member & "', '" & Pc & "', hyouji_ctrl, table_name, update_ver, download_ver, before_check_date FROM T070VerInf WHERE com_member_id = '00000000'")
    End Sub
End Module

''' <summary>
''' The center stand-in (stubs/center), copied beside the tests with its data and started once on a
''' free loopback port, so its records start afresh and a center started by hand keeps its own.
''' </summary>
Public Module CenterStandIn
    Private _address As String
    Public ReadOnly Exe As String = Path.Combine(TestApp.AppDir, "center", "center.exe")

    Public Function Address() As String
        If _address Is Nothing Then
            Dim built As String = Path.GetFullPath(Path.Combine(TestApp.AppDir, "..", "..", "stubs", "center", "bin"))
            If Directory.Exists(Path.GetDirectoryName(Exe)) Then Directory.Delete(Path.GetDirectoryName(Exe), True)
            My.Computer.FileSystem.CopyDirectory(built, Path.GetDirectoryName(Exe))
            Dim received As String = Path.Combine(Path.GetDirectoryName(Exe), "data", "received")
            If Directory.Exists(received) Then Directory.Delete(received, True)
            Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            probe.Start()
            Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
            probe.Stop()
            Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & Exe & """ " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            p.StandardOutput.ReadLine()
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() p.Kill()
            _address = "http://127.0.0.1:" & port & "/"
        End If
        Return _address
    End Function

    ''' <summary>Runs the stand-in's offline export of a member into folder.</summary>
    Public Sub Export(ByVal member As String, ByVal folder As String)
        Using p As Process = Process.Start(New ProcessStartInfo("mono", """" & Exe & """ export " & member & " """ & folder & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>The initial password of a member: prefix and the first 8 hex of MD5 of the ID four times.</summary>
    Public Function InitialPassword(ByVal prefix As String, ByVal member As String) As String
        Using h = Security.Cryptography.MD5.Create()
            Return prefix & String.Concat(h.ComputeHash(Text.Encoding.UTF8.GetBytes(member & member & member & member)).Take(4).Select(Function(b) b.ToString("x2")))
        End Using
    End Function
End Module

''' <summary>
''' Answers the program's modal dialogs so that no test waits on one: each message box is recorded
''' in Shown and answered with OK; any other modal form is handed to OnForm.
''' </summary>
Public Module Dialogs
    Public ReadOnly Shown As New List(Of String)
    Public OnForm As Action(Of Form)
    Private ReadOnly _handled As New HashSet(Of Form)
    Private WithEvents _timer As Timer

    Public Sub Start(Optional ByVal onForm As Action(Of Form) = Nothing)
        Shown.Clear()
        Dialogs.OnForm = onForm
        If _timer Is Nothing Then _timer = New Timer With {.Interval = 50, .Enabled = True}
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If Not f.Modal OrElse Not f.Visible OrElse TypeOf f Is WaitingForm Then Continue For
            If f.GetType().Name = "MessageBoxForm" Then
                Shown.Add(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f).ToString())
                f.DialogResult = DialogResult.OK
            ElseIf OnForm IsNot Nothing AndAlso Not _handled.Contains(f) Then
                _handled.Add(f)
                Dim handle As Action(Of Form) = OnForm
                f.BeginInvoke(Sub() handle(f))
            End If
        Next
    End Sub
End Module

Public Module Forms
    ''' <summary>
    ''' Takes the FormClosing handlers off a screen whose closing ends the process, for a test whose
    ''' flow ends that screen's modal loop (Mono closes a modal screen that is hidden).
    ''' </summary>
    Public Sub KeepProcessOnClose(ByVal f As Form)
        Dim key As Object = GetType(Form).GetField("FormClosingEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim handlers = CType(GetType(ComponentModel.Component).GetProperty("Events", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), ComponentModel.EventHandlerList)
        handlers.RemoveHandler(key, handlers(key))
    End Sub
End Module
