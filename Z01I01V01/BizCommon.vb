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
            Try
                Dim backupPath As String = setting("backup_path").ToString()
                Directory.CreateDirectory(backupPath)
                Dim dbFile As String = SystemContext.SysInfo.DatabaseFile
                Dim zipName As String = Path.Combine(backupPath, Now.ToString("yyyyMMddHHmmss") & "_" & kind & ".zip")
                Using archive As ZipArchive = ZipFile.Open(zipName, ZipArchiveMode.Create)
                    Using source As New FileStream(dbFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
                          entry As Stream = archive.CreateEntry(Path.GetFileName(dbFile)).Open()
                        source.CopyTo(entry)
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Utility.WriteErrLog.WriteErrLog(ex, False)
                Return False
            End Try
        End Function
    End Class
End Namespace
