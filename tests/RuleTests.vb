Imports System.Text.RegularExpressions

''' <summary>The rules that the jobs rest on, in IOjpg, general and HotkeyEventArgs.</summary>
<Collection("Program")>
Public Class RuleTests

    <Fact>
    Sub MakeRectangleTakesEitherCornerFirst()
        ' The same corners are given in three orders, (50, 40) with (10, 10) and mixed ones. Each
        ' gives left 10, top 10, width 50 - 10 = 40, height 40 - 10 = 30.
        Assert.Equal(New Rectangle(10, 10, 40, 30), makeRectangle(50, 40, 10, 10))
        Assert.Equal(New Rectangle(10, 10, 40, 30), makeRectangle(10, 10, 50, 40))
        Assert.Equal(New Rectangle(10, 10, 40, 30), makeRectangle(50, 10, 10, 40))
    End Sub

    <Fact>
    Sub BreakLineSplitsAtTheEqualsSignAndRefusesHalfLines()
        Dim Vars As String = "kept", Values As String = "kept"
        ' With no = sign, the call returns False and leaves both ByRef outputs unchanged.
        Assert.False(Break_line("no sign", Vars, Values))
        Assert.Equal("kept", Vars)
        Assert.Equal("kept", Values)
        ' Splits at the first = only and trims both parts.
        Assert.True(Break_line(" key = a=b ", Vars, Values))
        Assert.Equal("key", Vars)
        Assert.Equal("a=b", Values)
        ' An empty value returns False, yet Vars has already been set to name.
        Assert.False(Break_line("name=", Vars, Values))
        Assert.Equal("name", Vars)
    End Sub

    <Fact>
    Sub IsFilenameRefusesEmptyNamesAndReservedLetters()
        Assert.True(isFilename(" 123-12152026-101010.png "))
        Assert.False(isFilename(""))
        ' Each reserved letter is tried alone, and the name is passed as the failure message.
        For Each Name As String In {"a\b", "a/b", "c:", "a*", "a?", "a""", "a<", "a>", "a|"}
            Assert.False(isFilename(Name), Name)
        Next
    End Sub

    <Fact>
    Sub StandardizePathEndsWithOneBackslash()
        Assert.Equal("\pics\", Standardize_path("\pics"))
        Assert.Equal("\pics\", Standardize_path("\pics\"))
    End Sub

    <Fact>
    Sub MakeupFilenameNamesAFreshPngInTheCurrentDirectoryAndPutsItsAddressOnTheClipboard()
        OnUI(Sub()
                 Dim Dir_Path As String = Path.Combine(Folder, "made")
                 Dim Scr_num As Integer = 7
                 ' Scr_num is ByRef: 7 goes in and 1 comes out, then the next call makes it 2.
                 ' Whatever extension is passed, the name ends in .png, and lastFile uses the
                 ' current directory, not Dir_Path.
                 Dim Name As String = makeup_Filename(Scr_num, Dir_Path, "pic", "jpg")
                 Assert.True(Directory.Exists(Dir_Path))
                 Assert.Equal(1, Scr_num)
                 Assert.Matches("^[1-9]\d\d-\d{8}-\d{6}\.png$", Name)
                 Assert.False(File.Exists(Name))
                 Assert.Equal(Environment.CurrentDirectory & "\" & Name, lastFile)
                 Assert.Equal("http://dalneno.example/uploads/" & Name, Clipboard.GetText())
                 makeup_Filename(Scr_num, Dir_Path, "pic", "jpg")
                 Assert.Equal(2, Scr_num)
             End Sub)
    End Sub

    <Fact>
    Sub HotkeyEventArgsKeepsOnlyTheBaseKey()
        ' Control Or Alt Or D1 comes back as D1 alone.
        Dim Args As New HotkeyEventArgs(Keys.Control Or Keys.Alt Or Keys.D1, HotkeyModifierDefinition.Control)
        Assert.Equal(Keys.D1, Args.Key)
        Assert.Equal(HotkeyModifierDefinition.Control, Args.Modifier)
    End Sub
End Class
