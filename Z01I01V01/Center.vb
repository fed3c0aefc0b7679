Imports System.IO
Imports System.Net
Imports System.Text
Imports Byd.Connection
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Configuration

''' <summary>
''' センターとのやりとり。オンラインは設定の CenterAddress へ HTTP POST（本文は「キー=値」の行、
''' 応答の 1 行目は 0000 か「コード TAB エラー文」）。オフラインは選んだドライブの yprdata\会員番号 のファイル。
''' 失敗はアプリケーションフォルダに印のファイル（接続失敗 IF_ERROR_01_、時間切れ IF_TIMEOUT_、
''' エラー応答 IF_ERROR_03_、日付は最初の失敗の日）を残し、成功すると消す。
''' </summary>
Friend Class Center

    ''' <summary>
    ''' The first response line must equal this for success, and Attempt writes it to ReturnCD on
    ''' success.
    ''' </summary>
    Friend Const OK As String = "0000"
    ''' <summary>最後に受け取ったセンターの日時（yyyyMMddHHmmss）。</summary>
    Friend Shared CenterTime As String = String.Empty

    ''' <summary>
    ''' The IF_*.dat markers and the usbimport, upMaster and verapp folders all sit under this
    ''' directory.
    ''' </summary>
    Friend Shared ReadOnly Property AppDir As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    ''' <summary>ログイン中の会員・PC・PC 判別コードを付けて送り、応答の 2 行目以降を返す。</summary>
    Friend Shared Function Post(ByVal action As String, ByVal ParamArray fields() As String) As String()
        ' Before the first PC code request MemberDic may be Nothing, and then an empty pccode is
        ' sent.
        Dim pcCode As String = If(SystemContext.MemberDic Is Nothing, String.Empty, SystemContext.MemberDic.pc_discrm_cd)
        ' Each field must already be a key=value line. With no fields, the body ends with the LF
        ' after pccode.
        Dim body As String = "member=" & SystemContext.ComMemberID & vbLf & "pc=" & SystemContext.ComPcID & vbLf &
                             "pccode=" & pcCode & vbLf & String.Join(vbLf, fields)
        Dim lines() As String
        Try
            Using client As New TimeoutWebClient
                client.Encoding = Encoding.UTF8
                ' A trailing slash on CenterAddress is trimmed, so a base ending in "/" plus the
                ' action "login" gives base/login. The response is split on LF only, so the first
                ' line must be exactly 0000 and must not carry a trailing CR.
                lines = client.UploadString(SystemContext.SysInfo.CenterAddress.TrimEnd("/"c) & "/" & action, body).Split({vbLf}, StringSplitOptions.None)
            End Using
        Catch ex As WebException When ex.Status = WebExceptionStatus.Timeout
            Mark("IF_TIMEOUT_", "TIMEOUT")
            Throw New ApplicationException("センターとの通信がタイムアウトしました。")
        Catch ex As WebException
            Mark("IF_ERROR_01_", ex.Message)
            Throw New ApplicationException("センターに接続できません。" & ex.Message)
        End Try
        ' For a first line "1001<TAB>Bad password" the message is "Bad password". With no tab,
        ' IndexOf returns -1 and the whole line becomes the message.
        If lines(0) <> OK Then
            Mark("IF_ERROR_03_", lines(0))
            Throw New ApplicationException(lines(0).Substring(lines(0).IndexOf(vbTab) + 1))
        End If
        ' Every successful exchange deletes all IF_*.dat markers, of every kind.
        For Each marker As String In Directory.GetFiles(AppDir, "IF_*.dat")
            File.Delete(marker)
        Next
        ' Empty lines are dropped, so a trailing LF adds no entry. Index 0 of the result is the
        ' first data line.
        Return lines.Skip(1).Where(Function(l) l <> String.Empty).ToArray()
    End Function

    ''' <summary>その種類の印がまだなければ今日の日付で作る。</summary>
    Private Shared Sub Mark(ByVal prefix As String, ByVal content As String)
        ' Only the first failure of a kind writes a file, so the date in its name stays the date
        ' of that first failure until a success clears it.
        If Directory.GetFiles(AppDir, prefix & "*.dat").Length = 0 Then
            File.WriteAllText(Path.Combine(AppDir, prefix & Now.ToString("yyyyMMdd") & ".dat"), content & vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' Each Post request gets a 60000 ms (60 second) timeout. Running past it produces the Timeout
    ''' status handled in Post.
    ''' </summary>
    Private Class TimeoutWebClient
        Inherits WebClient
        Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
            Dim request As WebRequest = MyBase.GetWebRequest(address)
            request.Timeout = 60000
            Return request
        End Function
    End Class

    ''' <summary>オフラインのファイルの置き場所（選んだドライブの yprdata\会員番号）。</summary>
    Friend Shared Function DriveFolder() As String
        ' USBDrive is used as given. For example, "E:\" with member 123 gives E:\yprdata\123.
        Return Path.Combine(SystemContext.USBDrive, "yprdata", SystemContext.ComMemberID)
    End Function

    ''' <summary>ドライブから取り込んだ応答ファイルの置き場所。</summary>
    Friend Shared Function ImportFolder() As String
        Return Path.Combine(AppDir, "usbimport")
    End Function

    Friend Shared Function MasterFile(ByVal category As String) As String
        Return Path.Combine(AppDir, "upMaster", "_" & category & ".csv")
    End Function

    ''' <summary>
    ''' マスタの応答（「M,区分,マスタ名,バージョン」の行）を表にする。時刻の行（T,日時）は CenterTime に。
    ''' </summary>
    Friend Shared Function MasterTable(ByVal lines() As String) As DataTable
        ' MasterCategory holds the master name f(2), not the category f(1). A row is added only
        ' when T070VerInf already has that master locally, so unknown masters are skipped. For
        ' example, "M,01,T100,5" with a local row adds (T100, 5, its before_check_date). Fields
        ' are split on commas with no quoting, and a T or M line that is too short throws.
        Dim dt As New DataTable
        dt.Columns.Add("MasterCategory", GetType(String))
        dt.Columns.Add("MasterVersion", GetType(String))
        dt.Columns.Add("BeforeCheckDate", GetType(String))
        For Each line As String In lines
            Dim f() As String = line.Split(","c)
            If f(0) = "T" Then CenterTime = f(1)
            If f(0) = "M" Then
                Dim local As DataRow = Entity.T070VerInf.FindByPrimaryKey(SystemContext.ComMemberID, SystemContext.ComPcID, f(1), f(2))
                If local IsNot Nothing Then dt.Rows.Add(f(2), f(3), DBHelper.GetString(local("before_check_date")))
            End If
        Next
        Return dt
    End Function

    ''' <summary>
    ''' upMaster\_マスタ名.csv（見出しなし、UTF-8）をそのマスタの表に読み込み、T070VerInf の
    ''' update_ver と before_check_date（センターの日時）を記録する。読み込んだ CSV は消す。
    ''' </summary>
    Friend Shared Sub LoadMasters(ByVal masters As DataTable)
        ' Nothing means there is nothing to load; VersionCheck passes Nothing when no master is
        ' newer.
        If masters Is Nothing Then Return
        For Each row As DataRow In masters.Rows
            Dim category As String = row("MasterCategory").ToString()
            ' The master name must have a T070VerInf row for this member and PC, which are the
            ' first two parameters; otherwise the load stops with an error before the name is put
            ' into any SQL text.
            Dim ver As DataRow = Entity.Db.FirstRow(Entity.Db.Query("SELECT hyouji_ctrl FROM T070VerInf WHERE" & Entity.Db.Member & "AND table_name = @2",
                                                                     SystemContext.ComMemberID, SystemContext.ComPcID, category))
            If ver Is Nothing Then Throw New ApplicationException("不明なマスタです。" & category)
            Dim columns As Integer = Entity.Db.Query("PRAGMA table_info(" & category & ")").Rows.Count
            Dim insert As String = "INSERT INTO " & category & " VALUES (" &
                                   String.Join(",", Enumerable.Range(0, columns).Select(Function(i) "@" & i)) & ")"
            ' The table is emptied first and then refilled line by line from the CSV. The CSV has
            ' no header line.
            Entity.Db.Execute("DELETE FROM " & category)
            For Each line As String In File.ReadAllLines(MasterFile(category), Encoding.UTF8)
                If line = String.Empty Then Continue For
                Dim values() As Object = line.Split(","c).Cast(Of Object).ToArray()
                ' Each line is fitted to the column count. A 3-field line for a 4-column table
                ' gets Nothing in the last slot, and extra fields are dropped.
                ReDim Preserve values(columns - 1)
                Entity.Db.Execute(insert, values)
            Next
            ' The CSV is deleted only after all its lines are inserted, so a failure part-way
            ' leaves it in upMaster.
            File.Delete(MasterFile(category))
            ' When no T line has been seen in this process, before_check_date falls back to the
            ' local clock.
            Entity.Db.Execute("UPDATE T070VerInf SET update_ver = @3, before_check_date = @4 WHERE" & Entity.Db.Member & "AND table_name = @2",
                              SystemContext.ComMemberID, SystemContext.ComPcID, category, row("MasterVersion").ToString(),
                              If(CenterTime = String.Empty, Now.ToString("yyyyMMddHHmmss"), CenterTime))
        Next
    End Sub

    ''' <summary>work を実行し、errData に結果（ReturnCD 0000 か 9999 とエラー文 ErrorInfo）を置く。</summary>
    Friend Shared Function Attempt(ByVal errData As Hashtable, ByVal work As Action) As Boolean
        ' The exception is logged, not rethrown, so failure is reported only through errData and
        ' the return value.
        Dim failure As Exception = Nothing
        Try
            work()
        Catch ex As Exception
            failure = ex
            Utility.WriteErrLog.WriteErrLog(ex, False)
        End Try
        ' errData is cleared and refilled on every call, so earlier keys are lost. ErrorInfo is
        ' empty on success.
        errData.Clear()
        errData.Add("ReturnCD", If(failure Is Nothing, OK, "9999"))
        errData.Add("ErrorInfo", If(failure Is Nothing, String.Empty, failure.Message))
        Return failure Is Nothing
    End Function
End Class
