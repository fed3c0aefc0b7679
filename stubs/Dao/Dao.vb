' Stand-in for the Access database engine's DAO library (Microsoft.Office.Interop.Access.Dao), which
' can't be had here. It keeps only the link table definitions (name, connect string, source file)
' in a file beside the database, "<database>.links", so that a later run finds the links it made.
Imports System.IO

Namespace Microsoft.Office.Interop.Access.Dao

    Public Class DBEngineClass
        Public ReadOnly Property Workspaces As New Workspaces
    End Class

    Public Class Workspaces
        Default Public ReadOnly Property Item(ByVal index As Integer) As Workspace
            Get
                Return New Workspace
            End Get
        End Property
    End Class

    Public Class Workspace
        ''' <summary>
        ''' The options, read-only and connect arguments are ignored in this stub, unlike DAO, which
        ''' applies them, for example a password in the connect string.
        ''' </summary>
        Public Function OpenDatabase(ByVal name As String, ByVal options As Object, ByVal [readOnly] As Object, ByVal connect As Object) As Database
            If Not File.Exists(name) Then Throw New FileNotFoundException("データベースがありません。", name)
            Return New Database(name & ".links")
        End Function
    End Class

    Public Class Database
        Public ReadOnly Property TableDefs As TableDefs

        Friend Sub New(ByVal linkFile As String)
            TableDefs = New TableDefs(linkFile)
        End Sub

        Public Function CreateTableDef(ByVal name As String) As TableDef
            Return New TableDef With {.Name = name}
        End Function

        ''' <summary>
        ''' Close does nothing in this stub, unlike DAO, which closes the database.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class TableDef
        Public Property Name As String
        Public Property Connect As String
        Public Property SourceTableName As String
    End Class

    Public Class TableDefs
        Implements IEnumerable

        Private ReadOnly _file As String
        Private ReadOnly _items As New List(Of TableDef)

        Friend Sub New(ByVal file As String)
            _file = file
            Refresh()
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As TableDef
            Get
                Return _items.First(Function(t) String.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public Sub Append(ByVal def As TableDef)
            If _items.Any(Function(t) String.Equals(t.Name, def.Name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New InvalidOperationException("テーブル " & def.Name & " は既にあります。")
            End If
            _items.Add(def)
            Save()
        End Sub

        Public Sub Delete(ByVal name As String)
            _items.Remove(Item(name))
            Save()
        End Sub

        Public Sub Refresh()
            _items.Clear()
            If File.Exists(_file) Then
                For Each line As String In File.ReadAllLines(_file)
                    Dim f() As String = line.Split(ControlChars.Tab)
                    _items.Add(New TableDef With {.Name = f(0), .Connect = f(1), .SourceTableName = f(2)})
                Next
            End If
        End Sub

        Private Sub Save()
            File.WriteAllLines(_file, _items.Select(Function(t) t.Name & ControlChars.Tab & t.Connect & ControlChars.Tab & t.SourceTableName))
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.ToList().GetEnumerator()
        End Function
    End Class
End Namespace
