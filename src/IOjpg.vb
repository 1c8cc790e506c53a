Module IOjpg
    ' Load the default value, useful for development
    ' and can be used when the configuration is messed up.
    Public Sub load_default_if_needed()
        ' Area 2 makes CaptureScreen grab the whole desktop.
        Dir_Path = "\pics\"
        Prefix_fn = "pic"
        Subfix_fn = "jpg"
        ' Misc
        hotfsModifiers = HotkeyApi.HotkeyModifiers.Control
        hotVkey = Keys.G
        Area = 2

    End Sub

    ' Get startup path
    Public Sub get_Startup_path()
        Startup_path = Standardize_path(System.Windows.Forms.Application.StartupPath())
    End Sub

    ' Breaks a line to variables and values
    Public Function Break_line(ByVal Line As String, ByRef Vars As String, _
                               ByRef Values As String) As Boolean

        Dim Pos As Integer

        ' Search for the = sign, then extract from
        ' left up to = - 1
        Pos = InStr(Line, "=")
        ' Without an = sign the line is no setting, and Vars and Values keep what the caller
        ' passed in.
        If Pos = 0 Then
            Break_line = False
            Exit Function
        End If
        ' For "key = val" Pos is 5, so Vars becomes "key" and Values "val" once trimmed.
        Vars = Trim(Left(Line, Pos - 1))
        ' The = sign, then extract from left up to
        ' the end of Line
        Values = Trim(Right(Line, Len(Line) - Pos))
        ' A line such as "key=" still fills Vars but returns False.
        If Line = "" Or Vars = "" Or Values = "" Then
            Break_line = False
        Else
            Break_line = True
        End If
    End Function

    Public Function Standardize_path(ByVal aPath As String) As String
        If Right(aPath, 1) <> "\" Then
            Return aPath & "\"
        Else
            Return aPath
        End If
    End Function
    ''' <summary>
    ''' Scr_num rises once per attempt and restarts at 0 when the directory is created.
    ''' </summary>
    Public Function makeup_Filename(ByRef Scr_num As Integer, ByVal Dir_Path As String, _
                                    ByVal Prefix_fn As String, _
                                    ByVal Subfix_fn As String) As String
        Dim my_random As New Random()
        Dim rnd_num As Integer
        Dim s As String

        Dir_Path = Standardize_path(Dir_Path)
        If System.IO.Directory.Exists(Dir_Path) = False Then
            System.IO.Directory.CreateDirectory(Dir_Path)
            Scr_num = 0
        End If
LoopBack:
        If Scr_num < 0 Then
            Stop
        End If
        Scr_num = Scr_num + 1
        ' The upper bound is exclusive, so the number runs from 100 to 998.
        rnd_num = my_random.Next(100, 999)
        s = Dir_Path & Prefix_fn

        Dim theDate As String = DateString
        theDate = theDate.Replace(":", "")
        theDate = theDate.Replace("2008", "08")
        theDate = theDate.Replace("-", "")

        Dim theTime As String = TimeString
        theTime = theTime.Replace(":", "")

        Dim url As String

        ' The name holds no directory, so the existence check and the saved file both resolve
        ' against the current directory.
        s = rnd_num & "-" & theDate & "-" & theTime
        s = s & ".png"

        url = "http://dalneno.example/uploads/" & s
        Clipboard.SetDataObject(url)

        ' On a clash the loop draws a new random number and sets the clipboard again.
        If System.IO.File.Exists(s) Then
            GoTo LoopBack
        Else
            ' Save the file name
            lastFile = Environment.CurrentDirectory & "\" + s
            makeup_Filename = s
        End If
    End Function
    Public Function isFilename(ByVal Filename As String) As Boolean
        Dim LetterIndex As Integer
        Dim letter As Char

        ' Trim the filename, then check each letter
        ' If a letter is not acceptable, the function
        ' returns False
        Filename = Trim(Filename)
        ' An empty name skips the loop and returns the default False.
        For LetterIndex = 0 To Len(Filename) - 1
            letter = Filename(LetterIndex)
            Select Case letter
                ' Invalid letters
                Case "\", "/", ":", "*", "?", _
                     Chr(34), "<", ">", "|"
                    isFilename = False
                    Exit Function
            End Select
            ' All letters fine, is a Filename, full success
            isFilename = True
        Next LetterIndex
    End Function
End Module
