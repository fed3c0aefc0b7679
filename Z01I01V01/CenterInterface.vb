Imports System.IO
Imports System.Text
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Configuration

Namespace CenterInterface

    ''' <summary>
    ''' 認証時のセンター要求の共通部分。InstallLMode は 0 オンライン、1 オフライン。ExecMode の
    ''' RequestOnly は要求をドライブに書くだけ、ResponseOnly はドライブから取り込んだ応答を読むだけ。
    ''' </summary>
    Public MustInherit Class CenterRequest
        Public Property InstallLMode As Integer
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
            Try
                If ExecMode = "RequestOnly" Then
                    Directory.CreateDirectory(Center.DriveFolder())
                    payFileName = Path.Combine(Center.DriveFolder(), "request_" & SystemContext.ComPcID & ".txt")
                    File.WriteAllLines(payFileName, {"member=" & SystemContext.ComMemberID, "pc=" & SystemContext.ComPcID, "password=" & password})
                Else
                    Dim lines() As String = Center.Post("pccode", "password=" & password)
                    SystemContext.MemberDic = New MemberDicInfo With {.pc_discrm_cd = lines(0), .env_kbn = CStr(InstallLMode)}
                End If
                Center.SetResult(errData, Nothing)
                Return True
            Catch ex As Exception
                Center.SetResult(errData, ex)
                Return False
            End Try
        End Function
    End Class

    ''' <summary>ドライブからの取り込み。</summary>
    Public Class UsbImport
        Inherits CenterRequest

        ''' <summary>ドライブの yprdata\会員番号 の応答ファイルをアプリケーションフォルダの usbimport にコピーする。</summary>
        Public Function Receive(ByVal dtReq As DataTable, ByVal errData As Hashtable) As Boolean
            Try
                Dim source As String = Center.DriveFolder()
                If Not File.Exists(Path.Combine(source, "master.txt")) Then
                    Throw New ApplicationException("ドライブに取込データがありません。" & source)
                End If
                If Directory.Exists(Center.ImportFolder()) Then Directory.Delete(Center.ImportFolder(), True)
                Directory.CreateDirectory(Center.ImportFolder())
                For Each fi As FileInfo In New DirectoryInfo(source).GetFiles("*.*")
                    If Not fi.Name.StartsWith("request_") Then fi.CopyTo(Path.Combine(Center.ImportFolder(), fi.Name))
                Next
                Center.SetResult(errData, Nothing)
                Return True
            Catch ex As Exception
                Center.SetResult(errData, ex)
                Return False
            End Try
        End Function
    End Class

    ''' <summary>共通／個別マスタのダウンロード要求と更新。</summary>
    Public Class MasterReq
        Inherits CenterRequest

        Private _masters As DataTable

        ''' <summary>
        ''' オンラインは手元のバージョン（dtReq）を送り、新しいマスタを upMaster\_マスタ名.csv に受け取る。
        ''' ResponseOnly は取り込んだ master.txt と CSV を使う。dtRes に受け取ったマスタとバージョン。
        ''' </summary>
        Public Function Request(ByVal dtReq As DataTable, ByRef dtRes As DataTable, ByRef payFileName As String, ByVal errData As Hashtable) As Boolean
            Try
                Directory.CreateDirectory(Path.Combine(Center.AppDir, "upMaster"))
                If ExecMode = "ResponseOnly" Then
                    payFileName = Path.Combine(Center.ImportFolder(), "master.txt")
                    dtRes = Center.MasterTable(File.ReadAllLines(payFileName, Encoding.UTF8))
                    For Each row As DataRow In dtRes.Rows
                        File.Copy(Path.Combine(Center.ImportFolder(), "_" & row("MasterCategory").ToString() & ".csv"), Center.MasterFile(row("MasterCategory").ToString()), True)
                    Next
                Else
                    dtRes = Biz.CenterServiceAction.Download(dtReq)
                End If
                _masters = dtRes
                Center.SetResult(errData, Nothing)
                Return True
            Catch ex As Exception
                Center.SetResult(errData, ex)
                Return False
            End Try
        End Function

        ''' <summary>受け取ったマスタ（dt が Nothing なら直前の Request の分）を表に読み込む。</summary>
        Public Function Update(ByVal dt As DataTable, ByVal errData As Hashtable) As Boolean
            Try
                Center.LoadMasters(If(dt, _masters))
                Center.SetResult(errData, Nothing)
                Return True
            Catch ex As Exception
                Center.SetResult(errData, ex)
                Return False
            End Try
        End Function
    End Class

    ''' <summary>追跡番号枠の新規要求。</summary>
    Public Class TsuisekiNoNewReq
        Inherits CenterRequest

        ''' <summary>
        ''' 追跡番号枠を一つ受け取り T070Numbering に加える。ResponseOnly は取り込んだ frames_*.csv を
        ''' 一つずつ読み、残りがなければ dtRes を Nothing にする。
        ''' </summary>
        Public Function KamotsuRequest(ByVal dtReq As DataTable, ByRef dtRes As DataTable, ByRef payFileName As String, ByVal errData As Hashtable) As Boolean
            Try
                Dim lines() As String
                If ExecMode = "ResponseOnly" Then
                    Dim frames() As String = Directory.GetFiles(Center.ImportFolder(), "frames_*.csv")
                    Array.Sort(frames)
                    If frames.Length = 0 Then
                        dtRes = Nothing
                        Center.SetResult(errData, Nothing)
                        Return True
                    End If
                    payFileName = frames(0)
                    lines = File.ReadAllLines(payFileName)
                    File.Delete(payFileName)
                Else
                    lines = Center.Post("frames")
                End If
                Center.AddFrames(lines)
                dtRes = New DataTable
                dtRes.Columns.Add("StartNo", GetType(String))
                dtRes.Columns.Add("EndNo", GetType(String))
                For Each line As String In lines.Where(Function(l) l.StartsWith("F,"))
                    dtRes.Rows.Add(line.Split(","c)(1), line.Split(","c)(2))
                Next
                Center.SetResult(errData, Nothing)
                Return True
            Catch ex As Exception
                Center.SetResult(errData, ex)
                Return False
            End Try
        End Function
    End Class
End Namespace
