' Stand-in for the program updater 420107K01P01V02, which can't be had here. The start program hands
' it "member,PC,group ID,group name,cust,pdt,kiji,version,previous version"; it applies nothing and
' starts 420107K01P01V01 again with the 10 fields the start program reads: the first seven as
' given, the version in field 7, the result code 0000 in field 8 and an empty error text in field 9.
Imports System.IO

Public Module Program
    Public Sub Main(ByVal args() As String)
        Dim f() As String = If(args.Length > 0, args(0), String.Empty).Split(","c)
        ReDim Preserve f(7)
        Dim restart As String = String.Join(",", f.Select(Function(x) If(x, String.Empty))) & ",0000,"
        Process.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "420107K01P01V01.exe"), restart)
    End Sub
End Module
