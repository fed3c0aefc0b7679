Imports Mono.Data.Sqlite

Namespace Global.Byd.Connection

    ''' <summary>
    ''' データベース接続。SQLite（Mono.Data.Sqlite）が Access と SQL Server の両方を受け持つ。
    ''' 一つの接続を共有し、開いているトランザクションがあれば各クエリはその中で実行される。
    ''' </summary>
    Public Class DataAccess

        ''' <summary>
        ''' One instance per process, created on first use from the DatabaseFile set at that time.
        ''' Later changes to the setting are not picked up.
        ''' </summary>
        Private Shared _instance As DataAccess
        Private _connection As SqliteConnection
        Private _transaction As SqliteTransaction

        Private Sub New(ByVal dbFile As String)
            ' The connection is opened here, and no member of this class closes it.
            _connection = New SqliteConnection("Data Source=" & dbFile & ";Version=3;")
            _connection.Open()
        End Sub

        ''' <summary>設定のデータベースへの接続を返す。</summary>
        Public Shared Function GetInstance() As DataAccess
            If _instance Is Nothing Then
                _instance = New DataAccess(jp.pelrora.LabelPrintClient.Z01I01V01.Configuration.SystemContext.SysInfo.DatabaseFile)
            End If
            Return _instance
        End Function

        Public Function CreatePreparedQuery(ByVal sql As String) As PreparedQuery
            Dim cmd As New SqliteCommand(sql, _connection)
            ' The transaction is bound when the query is created, so a query created before
            ' BeginTransaction runs outside the transaction.
            cmd.Transaction = _transaction
            Return New PreparedQuery(cmd)
        End Function

        Public Sub BeginTransaction()
            ' A second BeginTransaction reuses the open transaction, and a single Commit or
            ' Rollback ends it.
            If _transaction Is Nothing Then _transaction = _connection.BeginTransaction()
        End Sub

        Public Sub Commit()
            If _transaction IsNot Nothing Then
                _transaction.Commit()
                _transaction = Nothing
            End If
        End Sub

        Public Sub Rollback()
            If _transaction IsNot Nothing Then
                _transaction.Rollback()
                _transaction = Nothing
            End If
        End Sub
    End Class

    Public Class PreparedQuery
        Implements IDisposable

        Private _command As SqliteCommand

        Friend Sub New(ByVal command As SqliteCommand)
            _command = command
        End Sub

        ''' <summary>パラメータ（@name）に値を渡す。</summary>
        Public Sub AddParameter(ByVal name As String, ByVal value As Object)
            ' Nothing is sent as DBNull.Value.
            _command.Parameters.AddWithValue(name, If(value, DBNull.Value))
        End Sub

        Public Function Fill(ByVal table As DataTable) As Integer
            Using adapter As New SqliteDataAdapter(_command)
                ' Returns the number of rows added to the table.
                Return adapter.Fill(table)
            End Using
        End Function

        Public Function ExecuteNoQuery() As Integer
            Return _command.ExecuteNonQuery()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _command.Dispose()
        End Sub
    End Class

    Public Class DBHelper
        Public Shared Function GetString(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty
            Return value.ToString()
        End Function
    End Class
End Namespace
