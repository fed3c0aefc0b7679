Imports System.IO
Imports jp.pelrora.LabelPrintClient.Z01I01V01.Utility

Namespace Configuration

    ''' <summary>
    ''' 実行中の共通情報。設定はアプリケーションフォルダの labelprint.ini（キー=値の行）から読む。
    ''' </summary>
    Public Class SystemContext

        Public Const SettingsFile As String = "labelprint.ini"

        Public Enum CPUMode
            CPUMode_X86
            CPUMode_X64
        End Enum

        ''' <summary>
        ''' Replaced only once Initialize has read everything, so a failed read leaves the empty
        ''' default instead of half-filled settings.
        ''' </summary>
        Public Shared Property SysInfo As New SystemInfo
        Public Shared Property ComMemberID As String = String.Empty
        Public Shared Property ComPcID As String = String.Empty
        Public Shared Property LoginUserID As String = String.Empty
        Public Shared Property LoginGroupID As String = String.Empty
        Public Shared Property LoginGroupNM As String = String.Empty
        Public Shared Property Password As String = String.Empty
        Public Shared Property CommonCust As Boolean
        Public Shared Property CommonPdt As Boolean
        Public Shared Property CommonKiji As Boolean
        Public Shared Property USBDrive As String = String.Empty
        Public Shared Property CenterIFMode As String = String.Empty
        Public Shared Property AddressExcludeFlg As Boolean
        ''' <summary>会員台帳の現在の行（GetCurrentComMemberInfo が読み込む）。</summary>
        Public Shared Property MemberDic As MemberDicInfo

        ''' <summary>
        ''' 設定を読み、データベースを開く。どちらかができなければメッセージを出して False を返す。
        ''' </summary>
        Public Shared Function Initialize() As Boolean
            Dim appDir As String = AppDomain.CurrentDomain.BaseDirectory
            Dim iniPath As String = Path.Combine(appDir, SettingsFile)
            Try
                If Not File.Exists(iniPath) Then
                    Throw New FileNotFoundException("設定ファイルがありません。" & iniPath)
                End If
                ' Keys match regardless of case, and a key that appears twice keeps its last
                ' value.
                Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each line As String In File.ReadAllLines(iniPath)
                    ' The split is at the first "=", so values may themselves contain "=".
                    Dim pos As Integer = line.IndexOf("="c)
                    ' pos > 0 skips lines with no "=" or one starting with "=", and lines whose
                    ' first non-blank character is "#" are comments.
                    If pos > 0 AndAlso Not line.TrimStart().StartsWith("#") Then
                        values(line.Substring(0, pos).Trim()) = line.Substring(pos + 1).Trim()
                    End If
                Next
                Dim info As New SystemInfo
                ' Any value other than SQL_SERVER, in any case, selects MDB. A missing key here or
                ' below throws KeyNotFoundException, which the Catch turns into the message and
                ' False.
                info.SQLType = If(values("SQLType").ToUpper() = "SQL_SERVER", SqlType.SQL_SERVER, SqlType.MDB)
                ' Path.Combine returns the Database value unchanged when it is an absolute path,
                ' and otherwise puts it under the application folder.
                info.DatabaseFile = Path.Combine(appDir, values("Database"))
                info.ApplicationDrive = values("ApplicationDrive")
                info.AccessPassword = values("AccessPassword")
                info.ClientVersion = values("ClientVersion")
                info.CenterAddress = values("CenterAddress")
                ' Taken from the bitness of this process, not of the operating system.
                info.CPUMode = If(Environment.Is64BitProcess, CPUMode.CPUMode_X64, CPUMode.CPUMode_X86)
                If Not File.Exists(info.DatabaseFile) Then
                    Throw New FileNotFoundException("データベースがありません。" & info.DatabaseFile)
                End If
                SysInfo = info
                ' Runs only after SysInfo holds the new settings.
                Byd.Connection.DataAccess.GetInstance()
                Return True
            Catch ex As Exception
                ' The log call passes False so that the only dialog shown is the one on the next
                ' line.
                WriteErrLog.WriteErrLog(ex, False)
                MessageBox.Show("システムの初期化に失敗しました。" & Environment.NewLine & ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function
    End Class

    Public Class SystemInfo
        Public Property SQLType As SqlType
        Public Property DatabaseFile As String
        Public Property ApplicationDrive As String = String.Empty
        Public Property AccessPassword As String = String.Empty
        Public Property ClientVersion As String = String.Empty
        Public Property CenterAddress As String = String.Empty
        Public Property CPUMode As SystemContext.CPUMode
    End Class

    Public Class MemberDicInfo
        Public Property pc_discrm_cd As String = String.Empty
        Public Property env_kbn As String = String.Empty
    End Class
End Namespace
