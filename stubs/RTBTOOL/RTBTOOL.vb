' Stand-in for the database tool RTBTOOL.exe, which can't be had here. With argument 100 (refresh the
' database links) it only checks that the database named in labelprint.ini beside it is there:
' exit code 0 if so, 1 if not, 2 for any other argument.
Imports System.IO

Public Module Program
    Public Function Main(ByVal args() As String) As Integer
        If args.Length <> 1 OrElse args(0) <> "100" Then Return 2
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim ini As String = Path.Combine(dir, "labelprint.ini")
        If Not File.Exists(ini) Then Return 1
        Dim db As String = File.ReadAllLines(ini).Where(Function(l) l.StartsWith("Database=")).Select(Function(l) l.Substring(9).Trim()).FirstOrDefault()
        Return If(db IsNot Nothing AndAlso File.Exists(Path.Combine(dir, db)), 0, 1)
    End Function
End Module
