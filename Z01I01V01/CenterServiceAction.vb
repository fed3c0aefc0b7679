Imports System.IO
Imports System.IO.Compression
Imports Byd.Connection
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Configuration

Namespace Biz

    ''' <summary>起動時のセンター連携の各処理。どれも成功なら ""、失敗ならエラー文を返す。</summary>
    Public Class CenterServiceAction

        ''' <summary>この PC に登録された PC 判別コードを受け取り SystemContext.MemberDic に置く。</summary>
        Public Shared Function SendPcHanbetsuCD() As String
            ' MemberDic must already exist; only pc_discrm_cd is changed. If MemberDic is Nothing,
            ' the exception message is returned.
            Return Run(Sub() SystemContext.MemberDic.pc_discrm_cd = Center.Post("pccode")(0))
        End Function

        Public Shared Function LoginInfoSend() As String
            ' Only success or failure matters here; any response data lines are ignored.
            Return Run(Sub() Center.Post("login", "version=" & SystemContext.SysInfo.ClientVersion))
        End Function

        ''' <summary>
        ''' 手元のマスタ・プログラム・利用規約のバージョンを送る。センターの方が新しいマスタを MemberCheckDt、
        ''' 新しいクライアントモジュールを DownloadDt（どちらもなければ Nothing）、センターの日時を updateDateTime に。
        ''' 新しい利用規約は AC 行の download_ver に記録する。
        ''' </summary>
        Public Shared Function VersionCheck(ByRef MemberCheckDt As DataTable, ByRef DownloadDt As DataTable, ByRef updateDateTime As String) As String
            ' Results are captured in locals, so the ByRef parameters are still set after a
            ' failure.
            Dim masters As DataTable = Nothing, download As DataTable = Nothing
            Dim result As String = Run(
                Sub()
                    ' The response is read twice: MasterTable takes the M and T lines, and the
                    ' loop below takes the D and AC lines.
                    Dim lines() As String = Center.Post("version", VersionLines().ToArray())
                    masters = Center.MasterTable(lines)
                    For Each line As String In lines
                        Dim f() As String = line.Split(","c)
                        ' For a line "D,2.1" a one-row table with Version 2.1 is built. A later D
                        ' line replaces it, so the last one wins.
                        If f(0) = "D" Then
                            download = New DataTable
                            download.Columns.Add("Version", GetType(String))
                            download.Rows.Add(f(1))
                        ElseIf f(0) = "AC" Then
                            Entity.T070VerInf.UpdateVer(DataAccess.GetInstance, f(1), {"AC"}, String.Empty, 0)
                        End If
                    Next
                End Sub)
            ' This takes CenterTime even on failure, so it may be empty or left over from an
            ' earlier call.
            updateDateTime = Center.CenterTime
            ' An empty table becomes Nothing, so callers need only test for Nothing.
            MemberCheckDt = If(masters Is Nothing OrElse masters.Rows.Count = 0, Nothing, masters)
            DownloadDt = download
            Return result
        End Function

        ''' <summary>
        ''' Builds the request lines. The 06 row gives "V,update_ver", AC gives "AC,download_ver",
        ''' and every other row gives "M,table_name,update_ver", for example "M,T100,5".
        ''' </summary>
        Private Shared Function VersionLines() As IEnumerable(Of String)
            Dim lines As New List(Of String)
            For Each row As DataRow In Entity.T070VerInf.GetMasterVer({"01", "02", "06", "AC"}, String.Empty).Rows
                Select Case DBHelper.GetString(row("hyouji_ctrl"))
                    Case "06" : lines.Add("V," & DBHelper.GetString(row("update_ver")))
                    Case "AC" : lines.Add("AC," & DBHelper.GetString(row("download_ver")))
                    Case Else : lines.Add("M," & DBHelper.GetString(row("table_name")) & "," & DBHelper.GetString(row("update_ver")))
                End Select
            Next
            Return lines
        End Function

        ''' <summary>手元のバージョン（MasterCategory, MasterVersion）を送り、新しいマスタを受け取る。</summary>
        Friend Shared Function Download(ByVal dtReq As DataTable) As DataTable
            Dim lines As New List(Of String)
            ' With dtReq Nothing, only the header fields are posted.
            If dtReq IsNot Nothing Then
                For Each row As DataRow In dtReq.Rows
                    lines.Add("M," & row("MasterCategory").ToString() & "," & row("MasterVersion").ToString())
                Next
            End If
            ' Uses the same "version" action as VersionCheck, but only the M and T lines of the
            ' response are used here. The table keeps only masters known locally.
            Dim masters As DataTable = Center.MasterTable(Center.Post("version", lines.ToArray()))
            ' MasterDownload returns its error text rather than throwing. It is thrown here so
            ' that MasterReq's Attempt records it.
            Dim errMsg As String = MasterDownload(DataAccess.GetInstance, masters)
            If errMsg <> String.Empty Then Throw New ApplicationException(errMsg)
            Return masters
        End Function

        ''' <summary>送信済みの出荷の追跡ステータスを受け取る。</summary>
        Public Shared Function TsuisekiInfoStatus(ByVal da As DataAccess, ByVal updateDateTime As String) As String
            ' Only shipments with send_flg '1' are queried. Response lines "S,tracking,value" set
            ' tsuiseki_status.
            Return Run(Sub() Receive("status", "S", "tsuiseki_status", "send_flg = '1'"))
        End Function

        ''' <summary>送信済みの出荷のコレクト精算情報を受け取る。</summary>
        Public Shared Function CollectSeisanInfo(ByVal da As DataAccess, ByVal updateDateTime As String) As String
            ' Same pattern as the status request: "C,tracking,value" lines set collect_seisan on
            ' shipments already sent.
            Return Run(Sub() Receive("collect", "C", "collect_seisan", "send_flg = '1'"))
        End Function

        ''' <summary>未送信の出荷の届け先印字情報を送る。</summary>
        Public Shared Function ShukkaSakiInjiInfoKaishi(ByVal da As DataAccess) As String
            ' IFNULL keeps a missing name or zip from turning the whole line NULL. A NULL tracking
            ' number still yields a DBNull value, which becomes an empty line.
            Return Run(Sub() Center.Post("shukkasaki", Shipments("P", "tsuiseki_no || ',' || IFNULL(todoke_nm, '') || ',' || IFNULL(todoke_zip, '')")))
        End Function

        ''' <summary>未送信の出荷データを送り、送信済みにする。</summary>
        Public Shared Function DataSosin(ByVal da As DataAccess) As String
            Return Run(
                Sub()
                    Dim lines() As String = Shipments("D", "tsuiseki_no || ',' || IFNULL(todoke_nm, '') || ',' || IFNULL(todoke_zip, '')")
                    Center.Post("send", lines)
                    ' This runs only after Post returns without throwing. It marks every unsent
                    ' row for this member and PC.
                    Entity.Db.Execute("UPDATE T040Shukka SET send_flg = '1' WHERE" & Entity.Db.Member & "AND IFNULL(send_flg, '0') = '0'",
                                      SystemContext.ComMemberID, SystemContext.ComPcID)
                End Sub)
        End Function

        ''' <summary>
        ''' The default condition treats a NULL send_flg as unsent. kind and fields become SQL text;
        ''' for example, kind "S" with "tsuiseki_no" selects 'S,' || tsuiseki_no.
        ''' </summary>
        Private Shared Function Shipments(ByVal kind As String, ByVal fields As String, Optional ByVal condition As String = "IFNULL(send_flg, '0') = '0'") As String()
            Return Entity.Db.Query("SELECT '" & kind & ",' || " & fields & " FROM T040Shukka WHERE" & Entity.Db.Member & "AND " & condition,
                                   SystemContext.ComMemberID, SystemContext.ComPcID).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString()).ToArray()
        End Function

        ''' <summary>出荷の追跡番号を送り、「種別,追跡番号,値」の応答で column を更新する。</summary>
        Private Shared Sub Receive(ByVal action As String, ByVal kind As String, ByVal column As String, ByVal condition As String)
            ' For a response line "S,123,x", column is set to x where tsuiseki_no is 123. Fields
            ' after the third are ignored, so a comma inside a value cuts it short.
            For Each line As String In Center.Post(action, Shipments(kind, "tsuiseki_no", condition))
                Dim f() As String = line.Split(","c)
                Entity.Db.Execute("UPDATE T040Shukka SET " & column & " = @3 WHERE" & Entity.Db.Member & "AND tsuiseki_no = @2",
                                  SystemContext.ComMemberID, SystemContext.ComPcID, f(1), f(2))
            Next
        End Sub

        ''' <summary>
        ''' 新しいクライアントモジュールを受け取り verapp\バージョン に展開し、06 行の download_ver に記録する。
        ''' </summary>
        Public Shared Function ClientSetupDownload(ByVal da As DataAccess, ByVal DownloadDt As DataTable) As String
            ' Nothing means there is no newer module, which counts as success.
            If DownloadDt Is Nothing Then Return String.Empty
            Return Run(
                Sub()
                    ' Only the first row's version is used.
                    Dim version As String = DownloadDt.Rows(0)("Version").ToString()
                    Dim folder As String = Path.Combine(Center.AppDir, "verapp", version)
                    Dim zip As String = folder & ".zip"
                    Directory.CreateDirectory(Path.GetDirectoryName(zip))
                    ' The first data line is the base64 zip. It is written as verapp\<version>.zip
                    ' beside the target folder.
                    File.WriteAllBytes(zip, Convert.FromBase64String(Center.Post("module", "version=" & version)(0)))
                    ' Any existing folder is removed because ExtractToDirectory throws on files
                    ' that already exist.
                    If Directory.Exists(folder) Then Directory.Delete(folder, True)
                    ZipFile.ExtractToDirectory(zip, folder)
                    File.Delete(zip)
                    Entity.T070VerInf.UpdateVer(da, version, {"06"}, Space(1), 0)
                End Sub)
        End Function

        ''' <summary>dt のマスタを upMaster\_マスタ名.csv に受け取る。</summary>
        Public Shared Function MasterDownload(ByVal da As DataAccess, ByVal dt As DataTable) As String
            If dt Is Nothing Then Return String.Empty
            Return Run(
                Sub()
                    Directory.CreateDirectory(Path.Combine(Center.AppDir, "upMaster"))
                    ' One Post per master. Its data lines, with empty lines already removed by
                    ' Post, become the CSV.
                    For Each row As DataRow In dt.Rows
                        Dim category As String = row("MasterCategory").ToString()
                        File.WriteAllLines(Center.MasterFile(category), Center.Post("master", "category=" & category))
                    Next
                End Sub)
        End Function

        ''' <summary>受け取ったマスタを表に読み込む（MasterReq.Update と同じ処理）。</summary>
        Public Shared Function TableUpdate(ByVal da As DataAccess, ByVal dt As DataTable) As String
            Return Run(Sub() Center.LoadMasters(dt))
        End Function

        ''' <summary>追跡番号枠の残りが 100 を切ったら新しい枠を受け取る。</summary>
        Public Shared Function TsuisekiNoCheck() As String
            ' The remaining count is the sum of end_no minus current_no over the '01' rows. Rows
            ' (1999, 1950) and (2999, 2940) give 49 + 59 = 108, so no request is made. With no
            ' rows IFNULL gives 0, so a new request is always made.
            Dim rest As DataTable = Entity.Db.Query("SELECT IFNULL(SUM(CAST(end_no AS INTEGER) - CAST(current_no AS INTEGER)), 0) FROM T070Numbering WHERE" &
                                                    Entity.Db.Member & "AND numbering_kbn = '01'", SystemContext.ComMemberID, SystemContext.ComPcID)
            If CLng(rest.Rows(0)(0)) >= 100 Then Return String.Empty
            Dim errData As New Hashtable
            Dim frame As DataTable = Nothing
            ' A new instance has an empty ExecMode, so the frame is fetched online.
            Call New CenterInterface.TsuisekiNoNewReq().KamotsuRequest(Nothing, frame, String.Empty, errData)
            ' ErrorInfo is empty on success, which matches this class's "" convention.
            Return errData("ErrorInfo").ToString()
        End Function

        ''' <summary>データベースを圧縮してセンターに預ける。</summary>
        Public Shared Function DBBackup() As String
            Return Run(
                Sub()
                    ' The stream stays open after ZipDatabase because of leaveOpen, so ToArray
                    ' returns the finished archive.
                    Using buffer As New MemoryStream
                        BizCommon.ZipDatabase(buffer)
                        Center.Post("backup", "data=" & Convert.ToBase64String(buffer.ToArray()))
                    End Using
                End Sub)
        End Function

        ''' <summary>
        ''' Logs the exception and returns its message; an empty string means success.
        ''' </summary>
        Private Shared Function Run(ByVal work As Action) As String
            Try
                work()
                Return String.Empty
            Catch ex As Exception
                Utility.WriteErrLog.WriteErrLog(ex, False)
                Return ex.Message
            End Try
        End Function
    End Class
End Namespace
