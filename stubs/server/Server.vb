''' <summary>
''' Stand-in for the upload server that AldaTor talks to (its application.php): a POST to
''' /application.php?sa=upload stores the uploaded file in the uploads folder, and a GET of
''' /application.php answers the folder's address, then the stored names, one a line.
''' Usage: mono server.exe PORT [UPLOADS-FOLDER]
''' </summary>
Module Server
    Sub Main(ByVal args() As String)
        Dim Address As String = "http://127.0.0.1:" & args(0) & "/"
        Dim Uploads As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "uploads"))
        Directory.CreateDirectory(Uploads)
        Dim Listener As New HttpListener
        Listener.Prefixes.Add(Address)
        Listener.Start()
        Console.WriteLine("Listening on " & Address & ", uploads go to " & Uploads)
        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Dim Request As HttpListenerRequest = Context.Request
            Dim Answer As String = ""
            If Request.Url.AbsolutePath <> "/application.php" Then
                Context.Response.StatusCode = 404
            ElseIf Request.HttpMethod = "POST" And Request.QueryString("sa") = "upload" Then
                Dim Name As String = SaveUpload(Request, Uploads)
                If Name Is Nothing Then Context.Response.StatusCode = 400
            ElseIf Request.HttpMethod = "GET" Then
                Dim Lines As New List(Of String) From {Address & "uploads/"}
                For Each File As String In Directory.GetFiles(Uploads)
                    Lines.Add(Path.GetFileName(File))
                Next
                Answer = String.Join(vbCrLf, Lines)
            Else
                Context.Response.StatusCode = 405
            End If
            Dim Bytes() As Byte = Text.Encoding.UTF8.GetBytes(Answer)
            Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            Context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Stores the file part of a multipart form under its own name; returns that name, or Nothing
    ''' when the body holds no file.
    ''' </summary>
    Function SaveUpload(ByVal Request As HttpListenerRequest, ByVal Uploads As String) As String
        Dim Body As New MemoryStream
        Request.InputStream.CopyTo(Body)
        Dim Data() As Byte = Body.ToArray()
        Dim Boundary As String = "--" & Request.ContentType.Substring(Request.ContentType.IndexOf("boundary=") + 9).Trim(""""c)
        Dim HeaderStart As Integer = IndexOf(Data, Boundary, 0)
        Dim HeaderEnd As Integer = IndexOf(Data, vbCrLf & vbCrLf, HeaderStart)
        If HeaderStart < 0 Or HeaderEnd < 0 Then Return Nothing
        Dim Headers As String = Text.Encoding.UTF8.GetString(Data, HeaderStart, HeaderEnd - HeaderStart)
        Dim NameStart As Integer = Headers.IndexOf("filename=""")
        Dim ContentEnd As Integer = IndexOf(Data, vbCrLf & Boundary, HeaderEnd)
        If NameStart < 0 Or ContentEnd < 0 Then Return Nothing
        Dim Name As String = Headers.Substring(NameStart + 10, Headers.IndexOf(""""c, NameStart + 10) - NameStart - 10)
        ' The client may send its own path; only the last part, after / or \, names the file.
        Name = Name.Substring(Name.LastIndexOfAny({"/"c, "\"c}) + 1)
        Using Output As New FileStream(Path.Combine(Uploads, Name), FileMode.Create)
            Output.Write(Data, HeaderEnd + 4, ContentEnd - HeaderEnd - 4)
        End Using
        Return Name
    End Function

    Function IndexOf(ByVal Data() As Byte, ByVal Pattern As String, ByVal Start As Integer) As Integer
        Dim Bytes() As Byte = Text.Encoding.ASCII.GetBytes(Pattern)
        For i As Integer = Math.Max(Start, 0) To Data.Length - Bytes.Length
            Dim j As Integer = 0
            While j < Bytes.Length AndAlso Data(i + j) = Bytes(j)
                j += 1
            End While
            If j = Bytes.Length Then Return i
        Next
        Return -1
    End Function
End Module
