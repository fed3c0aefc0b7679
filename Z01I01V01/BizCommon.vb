Imports System.IO
Imports System.IO.Compression
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Configuration

Namespace Biz

    Public Class BizCommon

        ''' <summary>
        ''' データベースを backup_path に yyyyMMddHHmmss_種別.zip として圧縮保存する。
        ''' 起動時のバックアップ整理はファイル名の先頭 8 桁を日付として読む。
        ''' </summary>
        Public Shared Function BackUpDatabase(ByVal setting As Hashtable, ByVal kind As String) As Boolean
            ' The name starts with a yyyyMMddHHmmss stamp, so its first 8 characters are the date
            ' that the startup cleanup reads.
            Return Utility.Core.Attempt(
                Sub()
                    Dim backupPath As String = setting("backup_path").ToString()
                    Directory.CreateDirectory(backupPath)
                    ' FileMode.CreateNew throws if the name already exists, for example two
                    ' backups of the same kind within one second.
                    Using target As New FileStream(Path.Combine(backupPath, Now.ToString("yyyyMMddHHmmss") & "_" & kind & ".zip"), FileMode.CreateNew)
                        ZipDatabase(target)
                    End Using
                End Sub)
        End Function

        ''' <summary>データベースのファイルを zip にして target に書く。</summary>
        Friend Shared Sub ZipDatabase(ByVal target As Stream)
            Dim dbFile As String = SystemContext.SysInfo.DatabaseFile
            ' leaveOpen True leaves target open for the caller, which is how DBBackup can read its
            ' MemoryStream afterwards. FileShare.ReadWrite lets the file be read while this
            ' program's own SQLite connection holds it open. The resources are disposed in reverse
            ' order: the entry closes before the archive writes its directory.
            Using archive As New ZipArchive(target, ZipArchiveMode.Create, True),
                  source As New FileStream(dbFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
                  entry As Stream = archive.CreateEntry(Path.GetFileName(dbFile)).Open()
                source.CopyTo(entry)
            End Using
        End Sub
    End Class
End Namespace
