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
        SystemContext.ComMemberID = Member
        SystemContext.ComPcID = Pc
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
