' NativeWindow subclass holding a window handle and a ManualResetEvent; its constructor takes a
' hotkey id, modifier flags, key code and an event.
Imports System.Threading
Imports System.Windows.Forms

Public Class GlobalHotkeyListener
    Inherits System.Windows.Forms.NativeWindow

    Private windowHandle As Integer
    Dim mwh As ManualResetEvent

    Public Sub New(ByVal Id As Integer, ByVal fsModifiers As Integer, ByVal vkey As Integer, ByRef wh As ManualResetEvent)

    End Sub


End Class
