''' <summary>
''' The Windows calls that register the global hotkeys; the atom from GlobalAddAtom is the hotkey's id.
''' </summary>
Public Class HotkeyApi

    ''' <summary>
    ''' The modifiers at the values RegisterHotKey takes (MOD_ALT, MOD_CONTROL).
    ''' </summary>
    Public Enum HotkeyModifiers
        Alt = 1
        Control = 2
    End Enum

    Public Declare Function GlobalAddAtom Lib "kernel32.dll" (ByVal lpString As String) As UShort
    Public Declare Function RegisterHotkey Lib "user32.dll" Alias "RegisterHotKey" (ByVal hWnd As IntPtr, ByVal id As Integer, _
                                                                                    ByVal fsModifiers As Integer, ByVal vk As Integer) As Boolean
    Public Declare Function UnregisterHotkey Lib "user32.dll" Alias "UnregisterHotKey" (ByVal hWnd As IntPtr, ByVal id As Integer) As Boolean

End Class

''' <summary>
''' The modifier of a hotkey.
''' </summary>
Public Enum HotkeyModifierDefinition
    Alt = HotkeyApi.HotkeyModifiers.Alt
    Control = HotkeyApi.HotkeyModifiers.Control
End Enum
