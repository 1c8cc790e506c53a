' Runs the capture workflow from the main form. On load it sets defaults, the startup path and the
' hotkey. A hotkey press or button click hands off to the rectangle window when Area is 3;
' otherwise it builds a name with makeup_Filename and captures the screen to that file. The
' lastFile path set by makeup_Filename is deleted before a clipboard capture and again on exit.
Imports System.Drawing.Imaging
Public Class Main
    Public Function SaveScreen(ByVal theFile As String) As Boolean

        Dim data As IDataObject
        Dim bmap As Bitmap

        If lastFile <> "" Then
            Try
                ' The one-second pause gives the previous capture time to be released before
                ' deletion, and any delete failure is ignored so the new capture still goes ahead.
                Threading.Thread.Sleep(1000)
                Dim fi As System.IO.FileInfo = New System.IO.FileInfo(lastFile)
                fi.Delete()
            Catch
            End Try
        End If
        Try
            SendKeys.Send("{PRTSC}")

            ' DoEvents lets the simulated Print Screen key be processed so the bitmap is on the
            ' clipboard before it is read.
            Application.DoEvents()
            data = Clipboard.GetDataObject
            If data.GetDataPresent(GetType(Bitmap)) Then
                bmap = data.GetData(GetType(Bitmap))
                bmap.Save(theFile, ImageFormat.Png)
                bmap.Dispose()
            Else
                Return False
            End If

            ' Replaces the screenshot on the clipboard so the bitmap is not left there after
            ' saving.
            Clipboard.SetDataObject(0)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Defaults come first so Area, the path fields and the hotkey values are set before
        ' anything else reads them.
        load_default_if_needed()
        get_Startup_path()
        inVisibleHotkey.Hotkey_Load()
    End Sub

    ' Capture the screen and save to file
    Public Sub Cap_screen(ByVal Filename As String, ByVal Subfix_fn As String)
        Dim Capper As New ScreenCapture

        Capper.CaptureScreenToFile(Filename, System.Drawing.Imaging.ImageFormat.Png)
    End Sub
    Public Sub HotKey_Press()

        If Area = 3 Then
            inVisibleCapWin.PrepareCap(True)
        Else
            ' Scr_num is passed ByRef, so the shared counter advances with each name made.
            Dim newFn As String = makeup_Filename(Scr_num, Dir_Path, Prefix_fn, Subfix_fn)
            Cap_screen(newFn, Subfix_fn)
        End If

    End Sub
    Private Sub Cap_Now_btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Visible = False

        If Area = 3 Then
            inVisibleCapWin.PrepareCap(False)
        Else
            Dim newFn As String = makeup_Filename(Scr_num, Dir_Path, Prefix_fn, Subfix_fn)
            Cap_screen(newFn, Subfix_fn)
            waitForCapFinished()
        End If
    End Sub
    Public Sub waitForCapFinished()
        ' The first tick restores the form to normal and turns the timer off, so the window comes
        ' back once after the capture.
        Timer1.Enabled = True
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.WindowState = FormWindowState.Normal
        Timer1.Enabled = False
    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        If MsgBox("Do you really want to exit?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            If lastFile <> "" Then
                Try
                    Threading.Thread.Sleep(1000)
                    Dim fi As System.IO.FileInfo = New System.IO.FileInfo(lastFile)
                    fi.Delete()
                Catch
                End Try
            End If
            Me.NotifyIcon1.Dispose()
            URL.Close()
            upload.Close()
            inVisibleCapWin.Close()
            inVisibleHotkey.Close()
            Form1.Close()
            Try
                ' Captures are saved by bare name in the current directory; the pattern matches
                ' their number-date-time names alone, so other .png files stay.
                Kill("???-????????-??????.png")
            Catch
            End Try
            Me.Close()
        End If
    End Sub
End Class
