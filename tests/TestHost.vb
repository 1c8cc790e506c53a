Imports System.Collections.Concurrent
Imports System.Runtime.ExceptionServices
Imports System.Threading

''' <summary>
''' All tests are in one collection, so they run one at a time, and share the upload server
''' stand-in, which stops after the last of them.
''' </summary>
<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of ServerStandIn)
End Class

Public Class ServerStandIn
    Implements IDisposable
    Private ReadOnly Server As Process

    Public Sub New()
        Dim Free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Free.Start()
        Dim Port As Integer = CType(Free.LocalEndpoint, Net.IPEndPoint).Port
        Free.Stop()
        ServerAddress = "http://127.0.0.1:" & Port
        Server = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "server.exe") & """ " & Port & " """ & Uploads & """") With {.UseShellExecute = False})
        For i As Integer = 1 To 50
            Try
                Call New Net.WebClient().DownloadString(ServerAddress & "/application.php")
                Exit For
            Catch ex As Net.WebException
                Thread.Sleep(200)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Stops the server, and takes Main's tray icon away on the UI thread: Mono's NotifyIcon does not
    ''' join the container it is given, so it outlives Main, and its finalizer would wait for the UI
    ''' thread for ever.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        OnUI(Sub() AldaTor.My.MyProject.Forms.Main.NotifyIcon1.Dispose())
    End Sub
End Class

''' <summary>
''' What the tests share: one thread that runs the program's forms, as the program's own UI thread
''' does, and a working directory for the captures.
''' </summary>
Friend Module TestHost
    Public ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "aldator-" & Guid.NewGuid().ToString("N"))).FullName
    Public ReadOnly Uploads As String = Path.Combine(Folder, "uploads")
    Public ServerAddress As String
    Private ReadOnly Work As New BlockingCollection(Of Action)

    Sub New()
        Environment.CurrentDirectory = Folder
        load_default_if_needed()
        Dim UI As New Thread(Sub()
                                 For Each Job As Action In Work.GetConsumingEnumerable()
                                     Job()
                                 Next
                             End Sub) With {.IsBackground = True}
        UI.SetApartmentState(ApartmentState.STA)
        UI.Start()
    End Sub

    ''' <summary>Runs a test's body on the UI thread and hands back what it threw.</summary>
    Sub OnUI(ByVal Body As Action)
        Dim Failure As ExceptionDispatchInfo = Nothing
        Dim Done As New ManualResetEventSlim
        Work.Add(Sub()
                     Try
                         Body()
                     Catch ex As Exception
                         Failure = ExceptionDispatchInfo.Capture(ex)
                     End Try
                     Done.Set()
                 End Sub)
        Done.Wait()
        If Failure IsNot Nothing Then Failure.Throw()
    End Sub

    ''' <summary>Lets the UI thread handle its messages for a while, or until Condition holds.</summary>
    Function Pump(ByVal Milliseconds As Integer, Optional ByVal Condition As Func(Of Boolean) = Nothing) As Boolean
        Dim Until As Date = Date.Now.AddMilliseconds(Milliseconds)
        Do
            Application.DoEvents()
            If Condition IsNot Nothing AndAlso Condition() Then Return True
            Thread.Sleep(20)
        Loop While Date.Now < Until
        Return False
    End Function

    Function Xdotool(ByVal Arguments As String) As String
        Dim Tool As Process = Process.Start(New ProcessStartInfo("xdotool", Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Output As String = Tool.StandardOutput.ReadToEnd()
        Tool.WaitForExit()
        Return Output.Trim()
    End Function

    ''' <summary>
    ''' Waits for a new capture in Directory that the server also holds; returns its name.
    ''' </summary>
    Function WaitForUpload(ByVal Directory As String, ByVal Before As String(), ByVal Milliseconds As Integer) As String
        Dim Name As String = Nothing
        Pump(Milliseconds, Function()
                               Dim Fresh = System.IO.Directory.GetFiles(Directory, "*.png").Except(Before)
                               Name = If(Fresh.Any(), Path.GetFileName(Fresh.First()), Nothing)
                               Return Name IsNot Nothing AndAlso File.Exists(Path.Combine(Uploads, Name)) AndAlso
                                   New FileInfo(Path.Combine(Uploads, Name)).Length = New FileInfo(Path.Combine(Directory, Name)).Length
                           End Function)
        Assert.NotNull(Name)
        Assert.Equal(File.ReadAllBytes(Path.Combine(Directory, Name)), File.ReadAllBytes(Path.Combine(Uploads, Name)))
        Return Name
    End Function
End Module
