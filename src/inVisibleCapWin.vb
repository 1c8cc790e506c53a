' Lets the user drag out a screen region with the mouse. A press records the start point, and each
' move rebuilds the rectangle and repaints its outline. The release hides the window, stores the
' rectangle in imgRect and asks Main to capture to a generated file name. PrepareCap shows the
' window on top first, and FinishCap calls Main.waitForCapFinished only when the capture was not
' started from a hotkey.
Imports System.Windows.Forms

Public Class inVisibleCapWin
    Dim start As Boolean = False
    Dim startX, startY As Integer
    Dim FromHotkey As Boolean
    Dim drawRect As Rectangle
    Private Sub inVisibleCapWin_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        start = True
        Dim mousePos As Point = Cursor.Position
        startX = mousePos.X
        startY = mousePos.Y
    End Sub

    Private Sub inVisibleCapWin_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If start Then
            Dim mousePos As Point = Cursor.Position
            drawRect = makeRectangle(startX, startY, mousePos.X, mousePos.Y)
            ' Invalidating the whole form erases the previous outline before Paint draws the new
            ' one.
            Me.Invalidate(New Rectangle(0, 0, Me.Width, Me.Height))
            Me.Invalidate(drawRect)
        End If
    End Sub

    Private Sub inVisibleCapWin_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        start = False

        FinishCap()

        Dim Fullpath As String = makeup_Filename(GlobalVar.Scr_num, GlobalVar.Dir_Path, GlobalVar.Prefix_fn, GlobalVar.Subfix_fn)

        ' imgRect is set after FinishCap has hidden the window and before Main.Cap_screen is
        ' called.
        imgRect = drawRect

        Main.Cap_screen(Fullpath, GlobalVar.Subfix_fn)

    End Sub

    Private Sub inVisibleCapWin_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Using myPen As New Pen(Drawing.Color.Black, 2)

            e.Graphics.DrawRectangle(myPen, drawRect)
        End Using

    End Sub

    Public Sub PrepareCap(Optional ByVal isFromHotkey As Boolean = True)
        FromHotkey = isFromHotkey
        Me.Visible = True
        TopMost = True
        Activate()
    End Sub

    Public Sub FinishCap()
        TopMost = False
        Me.Visible = False
        Close()

        If FromHotkey = False Then
            Main.waitForCapFinished()
        End If

    End Sub
End Class
