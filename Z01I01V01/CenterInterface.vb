Imports System.IO
Imports System.Text
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Configuration

Namespace CenterInterface

    ''' <summary>
    ''' 認証時のセンター要求の共通部分。InstallLMode は 0 オンライン、1 オフライン。ExecMode の
    ''' RequestOnly は要求をドライブに書くだけ、ResponseOnly はドライブから取り込んだ応答を読むだけ。
    ''' </summary>
    Public MustInherit Class CenterRequest
        ''' <summary>
        ''' Only PCHanbetsuCDNewReq reads this value, storing it as text ("0" or "1") in env_kbn.
        ''' </summary>
        Public Property InstallLMode As Integer
        ''' <summary>
        ''' Each class tests only one of the two values: PCHanbetsuCDNewReq tests RequestOnly, while
        ''' MasterReq and TsuisekiNoNewReq test ResponseOnly. Any other value, including the empty
        ''' default, takes the online path.
        ''' </summary>
        Public Property ExecMode As String = String.Empty
    End Class

    ''' <summary>PC 判別コードの新規要求。</summary>
    Public Class PCHanbetsuCDNewReq
        Inherits CenterRequest

        ''' <summary>
        ''' オンラインは初回認証用パスワードを送り、受け取った PC 判別コードを SystemContext.MemberDic に置く。
        ''' RequestOnly は要求ファイルをドライブの yprdata\会員番号 に書く。
        ''' </summary>
        Public Function Request(ByVal password As String, ByRef payFileName As String, ByVal errData As Hashtable) As Boolean
            ' payFileName is set before the work runs, so the caller gets the path even if writing
            ' fails.
            Dim requestFile As String = Path.Combine(Center.DriveFolder(), "request_" & SystemContext.ComPcID & ".txt")
            If ExecMode = "RequestOnly" Then payFileName = requestFile
            Return Center.Attempt(errData,
                Sub()
                    If ExecMode = "RequestOnly" Then
                        Directory.CreateDirectory(Center.DriveFolder())
                        ' The file holds the same member and pc lines as the online body, plus the
                        ' password, but no pccode.
                        File.WriteAllLines(requestFile, {"member=" & SystemContext.ComMemberID, "pc=" & SystemContext.ComPcID, "password=" & password})
                    Else
                        ' The first data line is taken as the PC code. An empty response throws
                        ' inside Attempt and is reported through errData. MemberDic is replaced by
                        ' a new object holding only these two fields.
                        Dim lines() As String = Center.Post("pccode", "password=" & password)
                        SystemContext.MemberDic = New MemberDicInfo With {.pc_discrm_cd = lines(0), .env_kbn = CStr(InstallLMode)}
                    End If
                End Sub)
        End Function
    End Class

    ''' <summary>ドライブからの取り込み。</summary>
    Public Class UsbImport
        Inherits CenterRequest

        ''' <summary>ドライブの yprdata\会員番号 の応答ファイルをアプリケーションフォルダの usbimport にコピーする。</summary>
        Public Function Receive(ByVal dtReq As DataTable, ByVal errData As Hashtable) As Boolean
            Return Center.Attempt(errData,
                Sub()
                    Dim source As String = Center.DriveFolder()
                    ' The presence of master.txt is the sign that the drive holds a response set.
                    If Not File.Exists(Path.Combine(source, "master.txt")) Then
                        Throw New ApplicationException("ドライブに取込データがありません。" & source)
                    End If
                    ' The import folder is recreated empty, so files from an earlier import cannot
                    ' mix in, and CopyTo needs no overwrite.
                    If Directory.Exists(Center.ImportFolder()) Then Directory.Delete(Center.ImportFolder(), True)
                    Directory.CreateDirectory(Center.ImportFolder())
                    For Each fi As FileInfo In New DirectoryInfo(source).GetFiles("*.*")
                        ' The request_ files written by RequestOnly stay on the drive. Only
                        ' top-level files are copied; subfolders are not.
                        If Not fi.Name.StartsWith("request_") Then fi.CopyTo(Path.Combine(Center.ImportFolder(), fi.Name))
                    Next
                End Sub)
        End Function
    End Class

    ''' <summary>共通／個別マスタのダウンロード要求と更新。</summary>
    Public Class MasterReq
        Inherits CenterRequest

        ''' <summary>
        ''' Keeps the last Request result on this instance so that Update(Nothing) can load it.
        ''' </summary>
        Private _masters As DataTable

        ''' <summary>
        ''' オンラインは手元のバージョン（dtReq）を送り、新しいマスタを upMaster\_マスタ名.csv に受け取る。
        ''' ResponseOnly は取り込んだ master.txt と CSV を使う。dtRes に受け取ったマスタとバージョン。
        ''' </summary>
        Public Function Request(ByVal dtReq As DataTable, ByRef dtRes As DataTable, ByRef payFileName As String, ByVal errData As Hashtable) As Boolean
            Dim listFile As String = Path.Combine(Center.ImportFolder(), "master.txt")
            If ExecMode = "ResponseOnly" Then payFileName = listFile
            Dim ok As Boolean = Center.Attempt(errData,
                Sub()
                    Directory.CreateDirectory(Path.Combine(Center.AppDir, "upMaster"))
                    If ExecMode = "ResponseOnly" Then
                        ' The master list comes from master.txt. Each listed master's CSV is
                        ' copied from usbimport into upMaster, overwriting any existing file. If a
                        ' listed CSV is missing, the request fails.
                        _masters = Center.MasterTable(File.ReadAllLines(listFile, Encoding.UTF8))
                        For Each row As DataRow In _masters.Rows
                            File.Copy(Path.Combine(Center.ImportFolder(), "_" & row("MasterCategory").ToString() & ".csv"), Center.MasterFile(row("MasterCategory").ToString()), True)
                        Next
                    Else
                        ' Online, Download posts the local versions and writes each newer master's
                        ' CSV into upMaster.
                        _masters = Biz.CenterServiceAction.Download(dtReq)
                    End If
                End Sub)
            ' dtRes gets _masters even after a failure, so it may hold this call's table or one
            ' from an earlier call.
            dtRes = _masters
            Return ok
        End Function

        ''' <summary>受け取ったマスタ（dt が Nothing なら直前の Request の分）を表に読み込む。</summary>
        Public Function Update(ByVal dt As DataTable, ByVal errData As Hashtable) As Boolean
            ' dt is used unless it is Nothing.
            Return Center.Attempt(errData, Sub() Center.LoadMasters(If(dt, _masters)))
        End Function
    End Class

    ''' <summary>追跡番号枠の新規要求。</summary>
    Public Class TsuisekiNoNewReq
        Inherits CenterRequest

        ''' <summary>
        ''' 追跡番号枠（「F,開始番号,終了番号」の行）を一つ受け取り T070Numbering に加える。ResponseOnly は取り込んだ frames_*.csv を
        ''' 一つずつ読み、残りがなければ dtRes を Nothing にする。
        ''' </summary>
        Public Function KamotsuRequest(ByVal dtReq As DataTable, ByRef dtRes As DataTable, ByRef payFileName As String, ByVal errData As Hashtable) As Boolean
            Dim frameFile As String = Nothing, frame As DataTable = Nothing
            If ExecMode = "ResponseOnly" Then
                ' Files are taken in name order, one per call. Callers repeat until dtRes comes
                ' back Nothing.
                frameFile = Directory.GetFiles(Center.ImportFolder(), "frames_*.csv").OrderBy(Function(f) f).FirstOrDefault()
                If frameFile IsNot Nothing Then payFileName = frameFile
            End If
            Dim ok As Boolean = Center.Attempt(errData,
                Sub()
                    ' With ResponseOnly and no file left, the work does nothing: the result is
                    ' True and frame stays Nothing, which signals the end.
                    If ExecMode = "ResponseOnly" AndAlso frameFile Is Nothing Then Return
                    ' A Nothing frameFile here means online mode.
                    Dim lines() As String = If(frameFile Is Nothing, Center.Post("frames"), File.ReadAllLines(frameFile))
                    frame = New DataTable
                    frame.Columns.Add("StartNo", GetType(String))
                    frame.Columns.Add("EndNo", GetType(String))
                    ' Only "F," lines are used. For example, "F,1000,1999" inserts with
                    ' numbering_kbn '01'. @2 appears twice, so the start number fills two columns.
                    ' A row that clashes with an existing key is replaced.
                    For Each f() As String In lines.Where(Function(l) l.StartsWith("F,")).Select(Function(l) l.Split(","c))
                        Entity.Db.Execute("INSERT OR REPLACE INTO T070Numbering VALUES (@0, @1, '01', @2, @3, @2)",
                                          SystemContext.ComMemberID, SystemContext.ComPcID, f(1), f(2))
                        frame.Rows.Add(f(1), f(2))
                    Next
                    ' The file is deleted only after all its lines are inserted.
                    If frameFile IsNot Nothing Then File.Delete(frameFile)
                End Sub)
            dtRes = frame
            Return ok
        End Function
    End Class
End Namespace
