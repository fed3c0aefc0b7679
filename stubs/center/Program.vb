' Stand-in for the center server, which can't be had here. A small HTTP server on 127.0.0.1 that
' answers the label print client from the data folder beside it (data/: members.csv, masters.csv
' with masters/*.csv, modules/<version>/, frames.csv, collect.csv) and records what it receives in
' data/received/. Request: POST /<action>, body "key=value" and data lines; answer: "0000" and data
' lines, or "code<TAB>error text".
'   center <port>                     serve on http://127.0.0.1:<port>/
'   center export <member> <folder>   write the member's offline response files to <folder>/yprdata/<member>/
Imports System.Net
Imports System.IO.Compression
Imports System.Security.Cryptography

''' <summary>
''' Answers the client one request at a time. Main reads the POST body, hands the path and the body
''' lines to Handle, and writes back whatever text comes out; any exception becomes an E999 line.
''' Handle turns the key=value lines into fields, logs them to received/&lt;action&gt;.log without
''' the data= lines, and checks the member and PC against members.csv. It then either issues a PC
''' code or, for every action but pccode and login, requires the code stored in received/pccodes.csv
''' before dispatching. NextFrames records each frame it gives in frames_given.csv, so the frames
''' action and Export share one record of handed-out frames.
''' </summary>
Public Module Program
    Private ReadOnly Data As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
    Private ReadOnly Received As String = Path.Combine(Data, "received")

    Public Function Main(ByVal args() As String) As Integer
        Directory.CreateDirectory(Received)
        If args.Length = 3 AndAlso args(0) = "export" Then
            Export(args(1), args(2))
            Return 0
        End If
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("center stand-in on http://127.0.0.1:" & args(0) & "/, data in " & Data)
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim answer As String
            Try
                Dim body As String
                Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
                    body = reader.ReadToEnd()
                End Using
                answer = Handle(context.Request.Url.AbsolutePath.Trim("/"c), body.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
            Catch ex As Exception
                answer = "E999" & vbTab & ex.Message
            End Try
            Dim bytes() As Byte = Encoding.UTF8.GetBytes(answer)
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Function

    Private Function Handle(ByVal action As String, ByVal lines() As String) As String
        Dim fields As New Dictionary(Of String, String)
        For Each line As String In lines.Where(Function(l) l.Contains("="))
            fields(line.Substring(0, line.IndexOf("="c))) = line.Substring(line.IndexOf("="c) + 1)
        Next
        Dim member As String = fields("member"), pc As String = fields("pc")
        File.AppendAllText(Path.Combine(Received, action & ".log"), Now.ToString("yyyyMMddHHmmss") & vbTab &
                           String.Join(vbTab, lines.Where(Function(l) Not l.StartsWith("data="))) & vbLf)
        Dim m() As String = Members().FirstOrDefault(Function(r) r(0) = member)
        If m Is Nothing Then Return "E001" & vbTab & "会員番号が登録されていません。"
        If Not m(1).Split(";"c).Contains(pc) Then Return "E002" & vbTab & "パソコンIDが登録されていません。"
        Dim registered As String = PcCodes().Where(Function(r) r(0) = member AndAlso r(1) = pc).Select(Function(r) r(2)).FirstOrDefault()
        Dim out As New List(Of String) From {"0000"}
        If action = "pccode" AndAlso fields.ContainsKey("password") Then
            Dim password As String = fields("password")
            If password.Length <> 10 OrElse Not {"ro", "rf"}.Contains(password.Substring(0, 2)) OrElse password.Substring(2) <> Hash(member & member & member & member).Substring(0, 8) Then
                Return "E003" & vbTab & "初回認証用のパスワードが正しくありません。"
            End If
            If m(3) = "1" Then Return "E004" & vbTab & "ご利用が停止されています。"
            registered = Guid.NewGuid().ToString("N").Substring(0, 16).ToUpper()
            File.WriteAllLines(Path.Combine(Received, "pccodes.csv"),
                PcCodes().Where(Function(r) Not (r(0) = member AndAlso r(1) = pc)).Select(Function(r) String.Join(",", r)).Concat({member & "," & pc & "," & registered}))
            out.Add(registered)
        ElseIf action = "pccode" Then
            If registered Is Nothing Then Return "E005" & vbTab & "PC判別コードが登録されていません。"
            out.Add(registered)
        ElseIf action = "login" Then
        ElseIf registered Is Nothing OrElse registered <> fields("pccode") Then
            Return "E006" & vbTab & "PC判別コードが一致しません。"
        Else
            Select Case action
                Case "version" : out.AddRange(Versions(member, lines))
                Case "master" : out.AddRange(MasterRows(fields("category"), member))
                Case "module" : out.Add(ModuleZip(fields("version")))
                Case "frames" : out.AddRange(NextFrames(member, 1))
                Case "send"
                    File.AppendAllLines(Path.Combine(Received, "shipments.csv"), lines.Where(Function(l) l.StartsWith("D,")).Select(Function(l) member & "," & l.Substring(2)))
                Case "status"
                    Dim sent As String() = ReadCsv(Path.Combine(Received, "shipments.csv")).Where(Function(r) r(0) = member).Select(Function(r) r(1)).ToArray()
                    out.AddRange(lines.Where(Function(l) l.StartsWith("S,") AndAlso sent.Contains(l.Substring(2))).Select(Function(l) l & ",引受"))
                Case "collect"
                    Dim amounts = ReadCsv(Path.Combine(Data, "collect.csv"))
                    For Each l As String In lines.Where(Function(x) x.StartsWith("C,"))
                        Dim a As String() = amounts.FirstOrDefault(Function(r) r(0) = l.Substring(2))
                        If a IsNot Nothing Then out.Add(l & "," & a(1))
                    Next
                Case "backup"
                    File.WriteAllBytes(Path.Combine(Received, "backup_" & member & "_" & pc & "_" & Now.ToString("yyyyMMddHHmmss") & ".zip"), Convert.FromBase64String(fields("data")))
            End Select
        End If
        Return String.Join(vbLf, out)
    End Function

    ''' <summary>The center's time, the masters newer than the client's, a newer module and newer terms.</summary>
    Private Function Versions(ByVal member As String, ByVal lines() As String) As List(Of String)
        Dim out As New List(Of String) From {"T," & Now.ToString("yyyyMMddHHmmss")}
        For Each line As String In lines
            Dim f() As String = line.Split(","c)
            If f(0) = "M" Then
                Dim master As String() = ReadCsv(Path.Combine(Data, "masters.csv")).FirstOrDefault(Function(r) r(1) = f(1))
                If master IsNot Nothing AndAlso Newer(master(2), f(2)) Then out.Add("M," & master(0) & "," & master(1) & "," & master(2))
            ElseIf f(0) = "V" Then
                Dim newest As String = Directory.GetDirectories(Path.Combine(Data, "modules")).Select(Function(d) Path.GetFileName(d)).
                    Aggregate(f(1), Function(a, b) If(Newer(b, a), b, a))
                If newest <> f(1) Then out.Add("D," & newest)
            ElseIf f(0) = "AC" Then
                Dim terms As String() = ReadCsv(Path.Combine(Data, "masters.csv")).FirstOrDefault(Function(r) r(0) = "AC")
                If terms IsNot Nothing AndAlso Newer(terms(2), f(1)) Then out.Add("AC," & terms(2))
            End If
        Next
        Return out
    End Function

    ''' <summary>Compares dotted or plain numbers part by part.</summary>
    Private Function Newer(ByVal a As String, ByVal b As String) As Boolean
        Dim pa() As String = a.Split("."c), pb() As String = b.Split("."c)
        For i As Integer = 0 To Math.Max(pa.Length, pb.Length) - 1
            Dim x As Long = If(i < pa.Length, CLng(Val(pa(i))), 0), y As Long = If(i < pb.Length, CLng(Val(pb(i))), 0)
            If x <> y Then Return x > y
        Next
        Return False
    End Function

    ''' <summary>A master's rows: the member ledger is made from members.csv, T070 masters hold the member's rows only.</summary>
    Private Function MasterRows(ByVal category As String, ByVal member As String) As IEnumerable(Of String)
        If category = "T070MemberDic" Then
            Dim m() As String = Members().First(Function(r) r(0) = member)
            Return m(1).Split(";"c).Select(Function(pc) String.Join(",", member, pc, m(4), m(5),
                PcCodes().Where(Function(r) r(0) = member AndAlso r(1) = pc).Select(Function(r) r(2)).FirstOrDefault(), m(2), m(3)))
        End If
        Dim rows = File.ReadAllLines(Path.Combine(Data, "masters", category & ".csv"), Encoding.UTF8).Where(Function(l) l <> String.Empty)
        If category.StartsWith("T070") Then rows = rows.Where(Function(l) l.Split(","c)(0) = member)
        Return rows
    End Function

    Private Function ModuleZip(ByVal version As String) As String
        Dim zip As String = Path.Combine(Received, "module_" & version & ".zip")
        If File.Exists(zip) Then File.Delete(zip)
        ZipFile.CreateFromDirectory(Path.Combine(Data, "modules", version), zip)
        Return Convert.ToBase64String(File.ReadAllBytes(zip))
    End Function

    ''' <summary>The member's frames not yet handed out, at most count of them; each is recorded as given.</summary>
    Private Function NextFrames(ByVal member As String, ByVal count As Integer) As List(Of String)
        Dim givenFile As String = Path.Combine(Received, "frames_given.csv")
        Dim given = ReadCsv(givenFile).Select(Function(r) r(0) & "," & r(1)).ToList()
        Dim out As New List(Of String)
        For Each f In ReadCsv(Path.Combine(Data, "frames.csv")).Where(Function(r) r(0) = member AndAlso Not given.Contains(r(0) & "," & r(1))).Take(count)
            out.Add("F," & f(1) & "," & f(2))
            File.AppendAllText(givenFile, f(0) & "," & f(1) & vbLf)
        Next
        Return out
    End Function

    ''' <summary>Writes the member's offline response files: master list, master CSVs and one file a frame.</summary>
    Private Sub Export(ByVal member As String, ByVal drive As String)
        Dim folder As String = Path.Combine(drive, "yprdata", member)
        Directory.CreateDirectory(folder)
        Dim list As New List(Of String) From {"T," & Now.ToString("yyyyMMddHHmmss")}
        For Each master In ReadCsv(Path.Combine(Data, "masters.csv")).Where(Function(r) r(0) <> "AC")
            list.Add("M," & master(0) & "," & master(1) & "," & master(2))
            File.WriteAllLines(Path.Combine(folder, "_" & master(1) & ".csv"), MasterRows(master(1), member))
        Next
        File.WriteAllLines(Path.Combine(folder, "master.txt"), list)
        Dim n As Integer = 0
        For Each frame As String In NextFrames(member, Integer.MaxValue)
            n += 1
            File.WriteAllText(Path.Combine(folder, "frames_" & n.ToString("000") & ".csv"), frame & vbLf)
        Next
        Console.WriteLine("exported " & member & " to " & folder)
    End Sub

    Private Function Members() As List(Of String())
        Return ReadCsv(Path.Combine(Data, "members.csv"))
    End Function

    Private Function PcCodes() As List(Of String())
        Return ReadCsv(Path.Combine(Received, "pccodes.csv"))
    End Function

    Private Function ReadCsv(ByVal file As String) As List(Of String())
        If Not IO.File.Exists(file) Then Return New List(Of String())
        Return IO.File.ReadAllLines(file, Encoding.UTF8).Where(Function(l) l <> String.Empty AndAlso Not l.StartsWith("#")).Select(Function(l) l.Split(","c)).ToList()
    End Function

    Private Function Hash(ByVal text As String) As String
        Using h As MD5 = System.Security.Cryptography.MD5.Create()
            Return String.Concat(h.ComputeHash(Encoding.UTF8.GetBytes(text)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function
End Module
