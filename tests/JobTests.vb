Imports System.Reflection
Imports AldaTor.My

''' <summary>
''' One test a job, through the program's own forms and modules as the program joins them, on the
''' Win32 stand-in, the upload server stand-in and the X display of the test run.
''' </summary>
<Collection("Program")>
Public Class JobTests

    ''' <summary>
    ''' Shows the address dialog modally and answers it from a one-shot timer. ShowDialog blocks
    ''' this thread, so the Tick handler runs inside the dialog's own message loop about 300 ms
    ''' later. The result is whatever the clicked button closes the dialog with.
    ''' </summary>
    Private Shared Function Answer(ByVal Owner As Form1, ByVal Typed As String, ByVal Ok As Boolean) As DialogResult
        Dim Dialog As New URL With {.Owner = Owner}
        Dim Timer As New Timer With {.Interval = 300}
        AddHandler Timer.Tick, Sub()
                                   ' Stops first so the handler runs only once, and never acts on
                                   ' a dialog that is already closed.
                                   Timer.Stop()
                                   Dialog.TextBox1.Text = Typed
                                   If Ok Then Dialog.OK_Button.PerformClick() Else Dialog.Cancel_Button.PerformClick()
                               End Sub
        Timer.Start()
        Return Dialog.ShowDialog()
    End Function

    <Fact>
    Sub AddressDialogFillsTheOwnersAddressOnOkAndLeavesItOnCancel()
        OnUI(Sub()
                 Dim Owner As Form1 = MyProject.Forms.Form1
                 Owner.Address = "http://before"
                 ' Cancel comes first, so Address must still hold the value set above; this shows
                 ' that only OK writes TextBox1 into it.
                 Assert.Equal(DialogResult.Cancel, Answer(Owner, "http://typed", False))
                 Assert.Equal("http://before", Owner.Address)
                 Assert.Equal(DialogResult.OK, Answer(Owner, "http://typed", True))
                 Assert.Equal("http://typed", Owner.Address)
             End Sub)
    End Sub

    <Fact>
    Sub UploadSendsTheNewestCaptureAndCancelsWithoutOne()
        OnUI(Sub()
                 MyProject.Forms.Form1.Address = ServerAddress
                 ' lastFile names a file that is never written, so upload_Shown cancels before any
                 ' request is made.
                 lastFile = Path.Combine(Folder, "not-taken.png")
                 Dim Dialog As New upload With {.UploadTo = ServerAddress & "/application.php?sa=upload"}
                 Assert.Equal(DialogResult.Cancel, Dialog.ShowDialog())
                 Assert.False(File.Exists(Path.Combine(Uploads, "not-taken.png")))

                 ' Before lets WaitForUpload count only the file this test adds. The GUID bytes
                 ' make the content new on each run, so the byte comparison cannot pass on an old
                 ' upload.
                 Dim Before As String() = Directory.GetFiles(Folder, "*.png")
                 lastFile = Path.Combine(Folder, "taken.png")
                 File.WriteAllBytes(lastFile, Guid.NewGuid().ToByteArray())
                 ' Called directly with no sender or event. The test expects lastFile to reach
                 ' Address within five seconds.
                 MyProject.Forms.Form1.Button1_Click(Nothing, Nothing)
                 Assert.Equal("taken.png", WaitForUpload(Folder, Before, 5000))
             End Sub)
    End Sub

    <Fact>
    Sub CtrlAlt1AfterMainLoadsCapturesTheDesktopWithItsAddressOnTheClipboard()
        OnUI(Sub()
                 MyProject.Forms.Form1.Address = ServerAddress
                 MyProject.Forms.Main.Show()
                 Try
                     Dim Before As String() = Directory.GetFiles(Folder, "*.png")
                     ' Half a second of pumping lets Main's load run before xdotool sends the key
                     ' through the X display, as a user's key press would arrive.
                     Pump(500)
                     Xdotool("key ctrl+alt+1")
                     Dim Name As String = WaitForUpload(Folder, Before, 10000)
                     ' Area must read 2, and the clipboard must hold the fixed uploads prefix
                     ' followed by the new capture's name.
                     Assert.Equal(2, Area)
                     Assert.Equal("http://dalneno.example/uploads/" & Name, Clipboard.GetText())
                     Using Capture As New Bitmap(Name)
                         Assert.Equal(Screen.PrimaryScreen.Bounds.Size, Capture.Size)
                     End Using
                 Finally
                     ' Runs even when an assertion fails, because every test in the collection
                     ' shares the same forms.
                     MyProject.Forms.inVisibleHotkey.hotkey_unload()
                 End Try
             End Sub)
    End Sub

    ''' <summary>Hands the hotkey window a WM_HOTKEY message, as Windows does.</summary>
    Private Shared Sub PressHotkey(ByVal LParam As Integer)
        Dim Window As inVisibleHotkey = MyProject.Forms.inVisibleHotkey
        ' WndProc is protected, so it is reached by reflection. The handler then runs at once on
        ' this thread, with no message queue in between.
        Dim WndProc As MethodInfo = GetType(inVisibleHotkey).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
        WndProc.Invoke(Window, {Message.Create(Window.Handle, &H312, IntPtr.Zero, New IntPtr(LParam))})
    End Sub

    <Fact>
    Sub CtrlAlt2CapturesTheDraggedRectangle()
        OnUI(Sub()
                 MyProject.Forms.Form1.Address = ServerAddress
                 Dim Before As String() = Directory.GetFiles(Folder, "*.png")
                 ' The WM_HOTKEY lParam has &H32, the virtual key for 2, in its high word, and 3 =
                 ' Alt (1) Or Control (2) in its low word. Area can be checked at once because the
                 ' handler has already run.
                 PressHotkey(&H320003)
                 Assert.Equal(3, Area)
                 Pump(1500)
                 ' The drag goes from (100, 100) to (300, 250), so the picture must be 300 - 100 =
                 ' 200 wide and 250 - 100 = 150 high. Each pause lets the UI thread take one mouse
                 ' event before the next.
                 For Each Step_ As String In {"mousemove 100 100", "mousedown 1", "mousemove 200 150", "mousemove 300 250", "mouseup 1"}
                     Xdotool(Step_)
                     Pump(300)
                 Next
                 Using Capture As New Bitmap(WaitForUpload(Folder, Before, 10000))
                     Assert.Equal(New Size(200, 150), Capture.Size)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Sub CtrlAlt3CapturesTheActiveWindow()
        OnUI(Sub()
                 MyProject.Forms.Form1.Address = ServerAddress
                 ' A borderless form with fixed bounds makes the expected picture exactly 240 by
                 ' 160. It is shown, activated and given 1.5 s, so it is the active window when
                 ' the hotkey arrives.
                 Using Active As New Form With {.FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.Manual,
                                                .Bounds = New Rectangle(300, 200, 240, 160)}
                     Active.Show()
                     Active.Activate()
                     Pump(1500)
                     Dim Before As String() = Directory.GetFiles(Folder, "*.png")
                     PressHotkey(&H330003)
                     Assert.Equal(1, Area)
                     Using Capture As New Bitmap(WaitForUpload(Folder, Before, 10000))
                         Assert.Equal(Active.Size, Capture.Size)
                     End Using
                 End Using
             End Sub)
    End Sub
End Class

<Collection("Program")>
Public Class ExitTests
    ''' <summary>Answers the message box that the Exit item asks, once it is up.</summary>
    Private Shared Sub AnswerLater(ByVal Keys As String)
        ' The message box blocks the UI thread until it is answered, so the keys come from a pool
        ' thread after 1.5 s.
        Threading.Tasks.Task.Run(Sub()
                                     Threading.Thread.Sleep(1500)
                                     Xdotool("key " & Keys)
                                 End Sub)
    End Sub

    <Fact>
    Sub ExitAsksThenNoKeepsRunningAndYesDeletesTheCapturesAloneAndClosesTheForms()
        OnUI(Sub()
                 Dim Tray As Main = MyProject.Forms.Main
                 Tray.Show()
                 MyProject.Forms.inVisibleHotkey.hotkey_unload()
                 lastFile = Path.Combine(Folder, "last.png")
                 File.WriteAllText(lastFile, "capture")
                 File.WriteAllText(Path.Combine(Folder, "515-12152026-184656.png"), "capture")
                 File.WriteAllText(Path.Combine(Folder, "holiday.png"), "not a capture")
                 ' Tab moves off the default button before Return. The program must keep running,
                 ' with lastFile and Main left as they were.
                 AnswerLater("Tab Return")
                 Tray.ToolStripMenuItem1.PerformClick()
                 Assert.True(File.Exists(lastFile))
                 Assert.False(Tray.IsDisposed)
                 ' Return takes the default button. Afterwards only holiday.png may remain:
                 ' lastFile and the file with the capture-shaped name are deleted, and Main is
                 ' disposed.
                 AnswerLater("Return")
                 Tray.ToolStripMenuItem1.PerformClick()
                 Assert.Equal({Path.Combine(Folder, "holiday.png")}, Directory.GetFiles(Folder, "*.png"))
                 Assert.True(Tray.IsDisposed)
             End Sub)
    End Sub
End Class

<Collection("Program")>
Public Class StartTests
    Private Shared Sub Focus(ByVal Title As String)
        For i As Integer = 1 To 100
            ' The ^ and $ anchors make only an exact title match count. xdotool prints one window
            ' id per line, and the first one is used.
            Dim Found As String = Xdotool("search --onlyvisible --name ""^" & Title & "$""")
            If Found <> "" Then
                Xdotool("windowactivate --sync " & Found.Split(CChar(vbLf))(0))
                ' A dialog that has just come up may not take keys yet.
                Threading.Thread.Sleep(1000)
                Exit Sub
            End If
            ' Polls 100 times, 200 ms apart, for about 20 s in all.
            Threading.Thread.Sleep(200)
        Next
        Assert.Fail("no window " & Title)
    End Sub

    <Fact>
    Sub StartAsksForTheAddressAgainOnCancelThenCapturesOnCtrlAlt1()
        Dim Program As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AldaTor.exe")
        Dim Work As String = Directory.CreateDirectory(Path.Combine(Folder, "start")).FullName
        ' A fresh working folder lets the capture be found later with an empty Before list.
        Dim First As Process = Process.Start(New ProcessStartInfo("mono", """" & Program & """") With {.WorkingDirectory = Work, .UseShellExecute = False})
        Try
            Focus("Server address")
            ' Escape is sent up to five times, with a 5 s wait after each. The first process must
            ' then have exited, and a Server address window must still come up.
            For i As Integer = 1 To 5
                Xdotool("key Escape")
                If First.WaitForExit(5000) Then Exit For
            Next
            Assert.True(First.HasExited)
            Focus("Server address")
            Xdotool("type " & ServerAddress)
            Xdotool("key Return")
            Threading.Thread.Sleep(3000)
            Xdotool("key ctrl+alt+1")
            WaitForUpload(Work, {}, 20000)
        Finally
            ' pkill -f matches the program's path in any command line, so it also ends runs of the
            ' program other than First.
            Process.Start("pkill", "-f """ & Program & """").WaitForExit()
        End Try
    End Sub
End Class
