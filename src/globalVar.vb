''' <summary>
''' State shared between forms: the capture window writes imgRect, the hotkey window sets Area to 1,
''' 2 or 3, and Scr_num and the path parts go to makeup_Filename.
''' </summary>
Module GlobalVar
    Public Prefix_fn As String
    Public Dir_Path As String
    Public Subfix_fn As String
    Public hotfsModifiers As Integer
    Public hotVkey As Integer
    Public Area As Integer
    Public imgRect As Rectangle
    Public hotfsModifiers_reg As Integer
    Public hotVkey_reg As Integer
    Public Startup_path As String
    Public Scr_num As Integer = 0
    Public hotId As Integer
    Public hotId1 As Integer
    Public hotId2 As Integer
    Public lastFile As String = Nothing

End Module
