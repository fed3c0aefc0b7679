Imports jp.pelrora.LabelPrintClient.Z01I01V01

''' <summary>
''' アプリケーション管理サービス
''' </summary>
''' <remarks></remarks>
Public Class Svc420107K01P01V01

    ''' <summary>
    ''' ロックファイルヘッダー
    ''' </summary>
    ''' <remarks></remarks>
    Private Const LockFileHeader = "LOCK_"
    ''' <summary>
    ''' ロックファイルパス
    ''' </summary>
    ''' <remarks></remarks>
    Private LockFile As String
    ''' <summary>
    ''' PrgNewフォルダパス
    ''' </summary>
    ''' <remarks></remarks>
    Private LocalFolder As String
    ''' <summary>
    ''' Vドライブパス
    ''' </summary>
    ''' <remarks></remarks>
    Private zDrvFolder As String

    ''' <summary>
    ''' Passed to the T070XclCtl entity built in the constructor. The three lock methods below only
    ''' forward to that instance, so it must exist before any of them is called.
    ''' </summary>
    Private Const SyoriNM As String = "420107K01P01V01"
    ''' <summary>
    ''' 一覧テーブルエンティティ
    ''' </summary>
    ''' <remarks>一覧テーブル操作用オブジェクト</remarks>
    Private T070XclCtl_Service As Entity.T070XclCtl = Nothing

    ''' <summary>
    ''' 更新プログラムID
    ''' </summary>
    ''' <remarks></remarks>
    Public Const cUpdatePrgExeID As String = "420107K01P01V02"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        'ロックファイルパスセット
        LockFile = LockFileHeader & My.Computer.Name
        'ローカルフォルダパス
        LocalFolder = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "verapp")
        'Vドライブフォルダパス
        zDrvFolder = Configuration.SystemContext.SysInfo.ApplicationDrive & "\" & "PrgNew"
        '一覧テーブルオプジェクト生成
        T070XclCtl_Service = New Entity.T070XclCtl(SyoriNM)
    End Sub

    ''' <summary>
    ''' ロックファイルチェック
    ''' </summary>
    ''' <param name="LockPC">ロック中のPC名(戻り値)</param>
    ''' <returns>LockStatus</returns>
    ''' <remarks></remarks>
    Public Function CheckLockFile(ByRef LockPC As String) As Entity.T070XclCtl.LockStatus
        ' The entity fills LockPC through ByRef. The result is the entity's own LockStatus type,
        ' not the LockStatus enum declared later in this class.
        Return T070XclCtl_Service.CheckLockFile(LockPC)
    End Function

    ''' <summary>
    ''' ロックファイル作成
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateLockFile()
        ' Lock creation is done entirely by the entity; this class adds no checks of its own.
        T070XclCtl_Service.CreateLockFile()
    End Sub

    ''' <summary>
    ''' ロックファイル削除
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteLockFile()
        ' Removal is likewise handed to the entity, which must be the same instance that created
        ' or checked the lock.
        T070XclCtl_Service.DeleteLockFile()
    End Sub

    ''' <summary>
    ''' ロック状態
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum LockStatus As Integer
        ''' <summary>
        ''' ロックなし
        ''' </summary>
        ''' <remarks></remarks>
        LckNone = 0
        ''' <summary>
        ''' 自PCでロック中
        ''' </summary>
        ''' <remarks></remarks>
        LckSelf = 1
        ''' <summary>
        ''' 他PCでロック中
        ''' </summary>
        ''' <remarks></remarks>
        LckOther = 2
    End Enum

    ''' <summary>
    ''' バージョン比較閾値
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum VerCmpStatus
        ''' <summary>
        ''' バージョン1＜バージョン2
        ''' </summary>
        ''' <remarks></remarks>
        VerLower = -1
        ''' <summary>
        ''' バージョン1＝バージョン2
        ''' </summary>
        ''' <remarks></remarks>
        VerEqual = 0
        ''' <summary>
        ''' バージョン1＞バージョン2
        ''' </summary>
        ''' <remarks></remarks>
        VerUpper = 1
    End Enum

    ''' <summary>
    ''' バージョン比較
    ''' </summary>
    ''' <param name="ver1">バージョン1</param>
    ''' <param name="ver2">バージョン2</param>
    ''' <returns>VerCmpStatus</returns>
    ''' <remarks></remarks>
    Public Function VersionComp(ByVal ver1 As String, ByVal ver2 As String) As VerCmpStatus
        ' Holds the raw difference from either branch below. It is reduced to -1, 0 or 1 before
        ' being mapped to VerCmpStatus.
        Dim iCmpStatus As Integer = 0
        Dim rCmpStatus As VerCmpStatus
        Const splitS As String = "."

        'バージョンコードの生成コード(YYMMDDNN)対応
        If ver1.Split(splitS).Length = 3 And ver2.Split(splitS).Length = 3 Then
            ' Three-part versions are compared numerically, part by part, and the first non-zero
            ' difference decides. For example "2.10.0" against "2.9.5" gives 2-2=0, then 10-9=1,
            ' so the result is VerUpper, although a string comparison would put it lower. A part
            ' that is not an integer makes Integer.Parse throw, and nothing here catches it.
            iCmpStatus = Integer.Parse(ver1.Split(splitS)(0)) - Integer.Parse(ver2.Split(splitS)(0))
            If iCmpStatus = 0 Then
                iCmpStatus = Integer.Parse(ver1.Split(splitS)(1)) - Integer.Parse(ver2.Split(splitS)(1))
            End If
            If iCmpStatus = 0 Then
                iCmpStatus = Integer.Parse(ver1.Split(splitS)(2)) - Integer.Parse(ver2.Split(splitS)(2))
            End If
        Else   '旧対応
            ' Any other shape is compared as plain strings with VB's comparison operators.
            ' Ordering is then by character, so "9" ranks above "10".
            If ver1 > ver2 Then
                iCmpStatus = 1
            ElseIf ver1 = ver2 Then
                iCmpStatus = 0
            Else
                iCmpStatus = -1
            End If
        End If

        ' Integer division by the absolute value keeps only the sign. For example 5 \ 5 = 1 and -3
        ' \ 3 = -1, so the Select below always finds a matching case.
        If iCmpStatus <> 0 Then
            iCmpStatus = iCmpStatus \ Math.Abs(iCmpStatus)
        End If

        Select Case iCmpStatus
            Case -1
                rCmpStatus = VerCmpStatus.VerLower
            Case 0
                rCmpStatus = VerCmpStatus.VerEqual
            Case 1
                rCmpStatus = VerCmpStatus.VerUpper
        End Select
        Return rCmpStatus
    End Function

    ''' <summary>
    ''' Zドライブにコピー
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function CopyTozDrv() As Boolean
        ' The default result is False. It becomes True only if every zip, copy and delete below
        ' completes; any exception is logged and swallowed.
        CopyTozDrv = False
        Try
            'PrgNewフォルダがなければ作成する
            If Not System.IO.Directory.Exists(zDrvFolder) Then
                System.IO.Directory.CreateDirectory(zDrvFolder)
            End If
            ' Each subfolder of the local verapp folder is zipped beside itself as <name>.zip. The
            ' zip then replaces any same-named zip in PrgNew, and the local subfolder is deleted.
            Dim diFrom As New System.IO.DirectoryInfo(LocalFolder)
            'フォルダごとzipにしてZドライブにコピー(Vドライブにすでにある場合は削除後コピー）
            For Each fol As System.IO.DirectoryInfo In diFrom.GetDirectories("*")
                Dim zipFile As New C1.C1Zip.C1ZipFile()
                zipFile.Create(fol.FullName & ".zip")
                Try
                    zipFile.Entries.AddFolder(fol.FullName, "*.*", True)
                Finally
                    ' Closing in Finally releases the zip even if AddFolder fails. It must be
                    ' closed before CopyFile reads it.
                    zipFile.Close()
                End Try
                ' An existing zip in PrgNew is deleted first, so the copy never has to overwrite
                ' it.
                If System.IO.File.Exists(System.IO.Path.Combine(zDrvFolder, fol.Name & ".zip")) Then
                    If Not Utility.Core.DeleteFile(System.IO.Path.Combine(zDrvFolder, fol.Name & ".zip")) Then
                        Throw New System.Exception("ファイル削除失敗:" & System.IO.Path.Combine(zDrvFolder, fol.Name & ".zip"))
                    End If
                End If
                If Not Utility.Core.CopyFile(fol.FullName & ".zip", System.IO.Path.Combine(zDrvFolder, fol.Name & ".zip")) Then
                    Throw New System.Exception("ファイルコピー失敗:" & fol.FullName & ".zip → " & System.IO.Path.Combine(zDrvFolder, fol.Name & ".zip"))
                End If
                ' The source folder is removed only after its zip was copied. A failure throws and
                ' leaves the remaining folders unprocessed.
                Call DirectoryDelete(fol)
            Next

            ' Every file left directly in the local folder is then deleted. This includes the zips
            ' just created there and the empty version file that CopyToLocal writes.
            For Each fi As System.IO.FileInfo In diFrom.GetFiles("*")
                Call FileDelete(fi)
            Next

            'zDrvFolderに正常にコピーできた場合True
            Return True
        Catch ex As Exception
            '例外が発生
            Call Utility.WriteErrLog.WriteErrLog(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' ローカルにコピー
    ''' </summary>
    ''' <param name="sNowVer"></param>
    ''' <param name="sNewVer"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function CopyToLocal(ByVal sNowVer As String, ByVal sNewVer As String) As Boolean
        ' The default result is False. It becomes True only after every selected zip is applied
        ' and the version file is written.
        CopyToLocal = False
        Try

            If Not System.IO.Directory.Exists(zDrvFolder) Then
                System.IO.Directory.CreateDirectory(zDrvFolder)
            End If

            ' This is the path of the updater executable in the application folder. It is
            ' overwritten below when an extracted copy is newer.
            Dim sExeTmp As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "420107K01P01V02.exe")
            Dim diFrom As New System.IO.DirectoryInfo(zDrvFolder)
            Dim sFolder As String

            ' Each file in PrgNew is treated as a version: its name with ".zip" removed. A file is
            ' applied only when sNowVer < name ≤ sNewVer. For example, with now "1.0.3" and new
            ' "1.0.5", the zips 1.0.4 and 1.0.5 are applied, while 1.0.3 and 1.0.6 are skipped.
            For Each flZ In diFrom.GetFiles("*")
                ' A fresh FileInfo is made on each pass because FileInfo loads its data on first
                ' use. A new one therefore sees an executable that an earlier pass already
                ' replaced.
                Dim fiExe As New System.IO.FileInfo(sExeTmp)
                sFolder = flZ.Name.Replace(".zip", String.Empty)
                '起動すべきバージョンがあり、起動中VP経由で更新時ふたつ差分バージョンがある場合（aVp経由で更新したがまたさらにVPアップされている場合）にGVになる時以上であればコピー
                If VersionComp(sFolder, sNowVer) = VerCmpStatus.VerUpper AndAlso (VersionComp(sFolder, sNewVer) = VerCmpStatus.VerLower _
                    Or VersionComp(sFolder, sNewVer) = VerCmpStatus.VerEqual) Then
                    ' An existing target folder is deleted first, so files from an older
                    ' extraction do not mix with the new ones.
                    Dim diTo As New System.IO.DirectoryInfo(System.IO.Path.Combine(LocalFolder, sFolder))
                    If diTo.Exists Then
                        Call DirectoryDelete(diTo)
                    End If
                    diTo.Create()

                    ' The zip is copied into the target folder and extracted there.
                    If Not Utility.Core.CopyFile(flZ.FullName, System.IO.Path.Combine(diTo.FullName, flZ.Name)) Then
                        Throw New System.Exception("ファイルコピー失敗:" & flZ.FullName & " → " & System.IO.Path.Combine(diTo.FullName, flZ.Name))
                    End If

                    Dim objZip As New C1.C1Zip.C1ZipFile
                    objZip.Open(System.IO.Path.Combine(diTo.FullName, flZ.Name))
                    Try
                        objZip.Entries.ExtractFolder(diTo.FullName)
                    Finally
                        objZip.Close()
                    End Try

                    ' Without a SearchOption, only the top level of the target folder is searched.
                    ' On a 64-bit machine, only paths containing "\x64\" are used; otherwise only
                    ' paths without it are used.
                    For Each fiNewExe In diTo.GetFiles("420107K01P01V02.exe")
                        '新バージョンのCPUが32bitの場合、x64フォルダ以外
                        If Configuration.SystemContext.SysInfo.CPUMode.Equals(Configuration.SystemContext.CPUMode.CPUMode_X64) Then
                            If fiNewExe.FullName.IndexOf("\x64\") = -1 Then
                                Continue For
                            End If
                        Else
                            If fiNewExe.FullName.IndexOf("\x64\") <> -1 Then
                                Continue For
                            End If
                        End If
                        ' The updater is replaced only when the extracted file has a later write
                        ' time. Read-only is cleared first so the overwrite can succeed.
                        If fiNewExe.LastWriteTime > fiExe.LastWriteTime Then
                            fiExe.IsReadOnly = False
                            If Not Utility.Core.CopyFile(fiNewExe.FullName, fiExe.FullName, True) Then
                                Throw New System.Exception("ファイルコピー失敗:" & fiNewExe.FullName & " → " & fiExe.FullName)
                            End If
                        End If
                    Next
                    '一時利用したzipを削除
                    If System.IO.File.Exists(System.IO.Path.Combine(diTo.FullName, flZ.Name)) Then
                        If Not Utility.Core.DeleteFile(System.IO.Path.Combine(diTo.FullName, flZ.Name)) Then
                            Throw New System.Exception("ファイル削除失敗:" & System.IO.Path.Combine(diTo.FullName, flZ.Name))
                        End If
                    End If
                End If
            Next

            'ローカルフォルダのバージョンファイル更新
            Dim fs As System.IO.FileStream = System.IO.File.Open(System.IO.Path.Combine(LocalFolder, sNowVer), System.IO.FileMode.Create)
            ' The Open with FileMode.Create makes an empty file named sNowVer in the local folder,
            ' truncating it if it exists, and it is closed at once.
            fs.Close()

            Return True
        Catch ex As Exception
            ' The error is logged and False is returned. Folders already copied or extracted stay
            ' as they are.
            Call Utility.WriteErrLog.WriteErrLog(ex, False)
        End Try
    End Function

    ''' <summary>
    ''' ディレクトリ削除
    ''' </summary>
    ''' <param name="dirInfo">削除するディレクトリ(フォルダ)情報</param>
    ''' <remarks></remarks>
    Private Shared Sub DirectoryDelete(ByVal dirInfo As System.IO.DirectoryInfo)
        ' Read-only is cleared on every nested file, and below on every nested folder, so the
        ' recursive delete is not blocked by them.
        For Each fiChild As System.IO.FileInfo In dirInfo.GetFiles("*", IO.SearchOption.AllDirectories)
            fiChild.IsReadOnly = False
        Next
        For Each diChild As System.IO.DirectoryInfo In dirInfo.GetDirectories("*", IO.SearchOption.AllDirectories)
            diChild.Attributes = diChild.Attributes And Not IO.FileAttributes.ReadOnly
        Next
        ' A failed delete is raised as an exception. Both callers catch it in their Try blocks and
        ' log it.
        If Not Utility.Core.DeleteDirectory(dirInfo.FullName, True) Then
            Throw New System.Exception("フォルダ削除失敗:" & dirInfo.FullName)
        End If
    End Sub

    ''' <summary>
    ''' ファイル削除
    ''' </summary>
    ''' <param name="flInfo">削除するファイル情報</param>
    ''' <remarks></remarks>
    Private Shared Sub FileDelete(ByVal flInfo As System.IO.FileInfo)
        ' Read-only is cleared first so the delete is not refused. A failure throws, as in
        ' DirectoryDelete.
        flInfo.IsReadOnly = False
        If Not Utility.Core.DeleteFile(flInfo) Then
            Throw New System.Exception("ファイル削除失敗:" & flInfo.FullName)
        End If
    End Sub

End Class
