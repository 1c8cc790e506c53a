' Registers Ctrl+Alt+1, Ctrl+Alt+2 and Ctrl+Alt+3 as global hotkeys on this window's handle and
' handles them by setting Area and calling Main.HotKey_Press. hotkey_unload releases them with the
' same atom ids, so Hotkey_Load must run first.
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing.Point
Imports System

Public Class inVisibleHotkey

    Public Sub hotkey_unload()
        HotkeyApi.UnregisterHotkey(Me.Handle, hotId)
        HotkeyApi.UnregisterHotkey(Me.Handle, hotId1)
        HotkeyApi.UnregisterHotkey(Me.Handle, hotId2)
    End Sub

    Public Sub Hotkey_Load()
        hotId = HotkeyApi.GlobalAddAtom("a")
        hotId1 = HotkeyApi.GlobalAddAtom("b")
        hotId2 = HotkeyApi.GlobalAddAtom("c")


        HotkeyApi.RegisterHotkey(Me.Handle, hotId, HotkeyApi.HotkeyModifiers.Alt Or HotkeyApi.HotkeyModifiers.Control, Keys.D1)
        HotkeyApi.RegisterHotkey(Me.Handle, hotId1, HotkeyApi.HotkeyModifiers.Alt Or HotkeyApi.HotkeyModifiers.Control, Keys.D2)
        HotkeyApi.RegisterHotkey(Me.Handle, hotId2, HotkeyApi.HotkeyModifiers.Alt Or HotkeyApi.HotkeyModifiers.Control, Keys.D3)

    End Sub


    <PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
    Protected Overrides Sub WndProc(ByRef m As Message)
        Const WM_HOTKEY As Integer = 786
        Select Case m.Msg
            Case WM_HOTKEY
                ' The WM_HOTKEY lParam holds the modifiers in its low word and the key code in its
                ' high word, so Ctrl+Alt (3) with D1 (0x31) shows up as 310003 in the message
                ' text. The 1, 2 and 3 keys set Area to 2, 3 and 1.
                If m.ToString.Contains("310003") Then
                    Area = 2

                End If
                If m.ToString.Contains("320003") Then
                    Area = 3


                End If
                If m.ToString.Contains("330003") Then
                    Area = 1
                End If
                Main.HotKey_Press()
        End Select
        MyBase.WndProc(m)
    End Sub

End Class
