Imports System.IO

Namespace Utility

    ''' <summary>データベースの種類。MDB（Access）と SQL Server。</summary>
    Public Enum SqlType
        ''' <summary>
        ''' The explicit numbers keep stored or compared values stable if members are reordered.
        ''' </summary>
        MDB = 0
        SQL_SERVER = 1
    End Enum

    Public Class Consts
        ''' <summary>SqlType の別名（ACCESS は MDB と同じ種類）。</summary>
        Public NotInheritable Class SQLTYPE
            Public Const ACCESS As Utility.SqlType = Utility.SqlType.MDB
        End Class
    End Class

    Public Class Core

        Public Shared Function DeleteFile(ByVal file As FileInfo) As Boolean
            ' file must not be Nothing: FullName is read before Attempt, so that exception is not
            ' caught.
            Return DeleteFile(file.FullName)
        End Function

        Public Shared Function DeleteFile(ByVal path As String) As Boolean
            ' A file that does not exist counts as success.
            Return Attempt(Sub() If System.IO.File.Exists(path) Then System.IO.File.Delete(path))
        End Function

        Public Shared Function CopyFile(ByVal source As String, ByVal dest As String, Optional ByVal overwrite As Boolean = False) As Boolean
            ' With overwrite False, an existing destination makes Copy throw, so the result is
            ' False.
            Return Attempt(Sub() System.IO.File.Copy(source, dest, overwrite))
        End Function

        Public Shared Function DeleteDirectory(ByVal path As String, ByVal recursive As Boolean) As Boolean
            ' A missing folder counts as success. A non-empty folder with recursive False throws
            ' inside Attempt and gives False.
            Return Attempt(Sub() If Directory.Exists(path) Then Directory.Delete(path, recursive))
        End Function

        ''' <summary>work を実行する。失敗はエラーログに書いて False。</summary>
        Friend Shared Function Attempt(ByVal work As Action) As Boolean
            ' Every exception is logged without a dialog and turned into False, so callers only
            ' see the Boolean.
            Try
                work()
                Return True
            Catch ex As Exception
                WriteErrLog.WriteErrLog(ex, False)
                Return False
            End Try
        End Function

        Public Shared Function ReplaceNullValueAsString(ByVal value As Object, ByVal defaultValue As String) As String
            ' Nothing and DBNull both give defaultValue, and any other value gives its ToString.
            If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
            Return value.ToString()
        End Function

        Public Shared Function ReplaceNullValueAsInteger(ByVal value As Object, ByVal defaultValue As Integer) As Integer
            ' Blank or whitespace-only text gives defaultValue. Otherwise CInt converts, which
            ' throws on non-numeric text and rounds halves to even: "2.5" gives 2 and "3.5" gives
            ' 4.
            If value Is Nothing OrElse IsDBNull(value) OrElse value.ToString().Trim() = String.Empty Then Return defaultValue
            Return CInt(value)
        End Function

        Public Shared Function ReplaceNullValueAsLong(ByVal value As Object, ByVal defaultValue As Long) As Long
            ' Same rules as the Integer version, with CLng and the range of Long.
            If value Is Nothing OrElse IsDBNull(value) OrElse value.ToString().Trim() = String.Empty Then Return defaultValue
            Return CLng(value)
        End Function
    End Class

    ''' <summary>アプリケーションフォルダの log にエラーを書く。</summary>
    Public Class WriteErrLog
        ''' <summary>
        ''' The error is always logged; the dialog appears only when showMessage is True.
        ''' </summary>
        Public Shared Sub WriteErrLog(ByVal ex As Exception, ByVal showMessage As Boolean)
            LogFile.Append("error", ex.ToString())
            If showMessage Then MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub
    End Class

    ''' <summary>アプリケーションフォルダの log に処理の経過を書く。</summary>
    Public Class WriteTraceLog
        Public Shared Sub WriteTraceLog(ByVal message As String, ByVal kind As String)
            ' The line becomes "[kind] message" in the trace file.
            LogFile.Append("trace", "[" & kind & "] " & message)
        End Sub
    End Class

    Friend Class LogFile
        Friend Shared Sub Append(ByVal name As String, ByVal text As String)
            Try
                Dim dir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log")
                Directory.CreateDirectory(dir)
                ' There is one file per kind and day, such as error_yyyyMMdd.log, and each line
                ' starts with its local timestamp.
                File.AppendAllText(Path.Combine(dir, name & "_" & Now.ToString("yyyyMMdd") & ".log"),
                                   Now.ToString("yyyy/MM/dd HH:mm:ss ") & text & Environment.NewLine)
            Catch
            End Try
        End Sub
    End Class

    Public Class SqlHelper
        ''' <summary>文字列を SQL の文字列リテラルにする。</summary>
        Public Shared Function GetSqlCharForString(ByVal value As String) As String
            ' Nothing gives an unquoted NULL.
            If value Is Nothing Then Return "NULL"
            ' Single quotes are doubled, so a'b gives 'a''b'.
            Return "'" & value.Replace("'", "''") & "'"
        End Function

        Public Shared Function GetNowDateTime() As Date
            Return Now
        End Function

        Public Shared Function GetNowDate() As Date
            Return Today
        End Function
    End Class

    Public Class MessageManger
        Private Shared ReadOnly Messages As New Dictionary(Of String, String) From {
            {"E0742019001", "{0}を入力してください。"},
            {"E0742019014", "ログインユーザーが登録されていません。"},
            {"E0742019015", "グループまたはパスワードが正しくありません。"},
            {"E0742019017", "グループに属さないログインユーザーが登録されていません。"},
            {"E0742019028", "パソコンの時刻がセンターの時刻と1時間以上ずれています。時刻を確認してください。"},
            {"E0742019047", "ご利用が停止されています。"},
            {"E0742019056", "{0}で処理中です。しばらくしてから起動してください。"},
            {"E0742019059", "プログラムを{0}から{1}へコピーできませんでした。"},
            {"E0742019072", "センターとの通信のタイムアウトが続いているため終了します。"},
            {"E0742019073", "センターとの通信がタイムアウトしました。"},
            {"E0742019074", "センターとの通信エラーが続いているため終了します。"},
            {"E0742019075", "センターとの通信でエラーが発生しました。"}
        }

        Public Shared Function GetMessage(ByVal id As String, ByVal ParamArray args() As Object) As String
            ' An unknown id throws KeyNotFoundException, and fewer args than the message's {n}
            ' placeholders throw FormatException. E0742019059 with two folders fills {0} and {1}.
            Return String.Format(Messages(id), args)
        End Function
    End Class
End Namespace
