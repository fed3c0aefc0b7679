' Stand-in for the C1Zip library (C1.C1Zip.C1ZipFile), which can't be had here: the members the
' client calls, making and reading real zip files through System.IO.Compression.
Imports System.IO
Imports System.IO.Compression

Namespace C1.C1Zip

    Public Class C1ZipFile
        Private _path As String
        Public ReadOnly Property Entries As New C1ZipEntryCollection(Me)

        ''' <summary>Starts a new, empty zip file.</summary>
        Public Sub Create(ByVal fileName As String)
            _path = fileName
            Using ZipFile.Open(fileName, ZipArchiveMode.Create)
            End Using
        End Sub

        Public Sub Open(ByVal fileName As String)
            If Not File.Exists(fileName) Then Throw New FileNotFoundException(fileName)
            _path = fileName
        End Sub

        Public Sub Close()
        End Sub

        Friend ReadOnly Property FilePath As String
            Get
                Return _path
            End Get
        End Property
    End Class

    Public Class C1ZipEntryCollection
        Private ReadOnly _zip As C1ZipFile

        Friend Sub New(ByVal zip As C1ZipFile)
            _zip = zip
        End Sub

        ''' <summary>Adds the files of folder that match pattern (and its subfolders' when includeSubfolders), paths relative to folder.</summary>
        Public Sub AddFolder(ByVal folder As String, ByVal pattern As String, ByVal includeSubfolders As Boolean)
            Using archive As ZipArchive = ZipFile.Open(_zip.FilePath, ZipArchiveMode.Update)
                For Each f As String In Directory.GetFiles(folder, pattern, If(includeSubfolders, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
                    archive.CreateEntryFromFile(f, f.Substring(folder.TrimEnd(Path.DirectorySeparatorChar).Length + 1).Replace(Path.DirectorySeparatorChar, "/"c))
                Next
            End Using
        End Sub

        ''' <summary>Extracts every entry under folder, overwriting files that are there.</summary>
        Public Sub ExtractFolder(ByVal folder As String)
            Using archive As ZipArchive = ZipFile.OpenRead(_zip.FilePath)
                For Each entry As ZipArchiveEntry In archive.Entries
                    Dim target As String = Path.Combine(folder, entry.FullName)
                    Directory.CreateDirectory(Path.GetDirectoryName(target))
                    If entry.Name <> String.Empty Then entry.ExtractToFile(target, True)
                Next
            End Using
        End Sub
    End Class
End Namespace
