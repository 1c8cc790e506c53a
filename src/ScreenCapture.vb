' Captures screen pixels through GDI. CaptureScreen picks a source from the shared Area setting.
' CaptureWindow and CaptureRectArea copy from a window's device context into a memory bitmap and
' wrap it as a GDI+ Image. The ToFile methods save that image and then call Form1.Button1_Click.
' Each capture acquires a window DC, a memory DC and a bitmap and releases all three before
' returning, so only the returned Image is left for the caller to dispose.
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Public Class ScreenCapture

    Public Function CaptureScreen(Optional ByVal theArea As Integer = 0) As Drawing.Image
        ' Zero means use the shared Area setting, so with Area = 2 and no argument the whole
        ' desktop window is captured.
        If theArea = 0 Then theArea = Area
        Select Case theArea
            Case 1 ' Capture active window area
                Return CaptureWindow(User32.GetForegroundWindow())
            Case 2 ' Capture desktop area
                Return CaptureWindow(User32.GetDesktopWindow())
            Case 3 ' Capture rectangle
                Return CaptureRectArea(User32.GetDesktopWindow(), _
                                        imgRect)
        Case Else
            ' Any other area number gives Nothing rather than an image.
            Return Nothing
        End Select
    End Function

    Public Function CaptureRectArea(ByVal handle As IntPtr, _
                                     ByVal capRect As System.Drawing.Rectangle) As Drawing.Image
        Dim hdcSrc As IntPtr = User32.GetWindowDC(handle)
        Dim hdcDest As IntPtr = GDI32.CreateCompatibleDC(hdcSrc)
        Dim hBitmap As IntPtr = GDI32.CreateCompatibleBitmap(hdcSrc, capRect.Width, _
                                                              capRect.Height)
        ' The bitmap must be selected into the memory DC for BitBlt to draw into it, and the
        ' previous object is kept so it can be put back.
        Dim hOld As IntPtr = GDI32.SelectObject(hdcDest, hBitmap)

        ' The source offset comes from capRect and the destination starts at 0,0. A rectangle at
        ' X=100, Y=50 of size 200x150 copies desktop pixels 100 to 299 across and 50 to 199 down.
        GDI32.BitBlt(hdcDest, 0, 0, capRect.Width, capRect.Height, _
                    hdcSrc, capRect.X, capRect.Y, GDI32.SRCCOPY)

        ' Putting the old object back frees the bitmap from the DC, so the DC can be deleted while
        ' the bitmap survives for FromHbitmap.
        GDI32.SelectObject(hdcDest, hOld)
        GDI32.DeleteDC(hdcDest)
        User32.ReleaseDC(handle, hdcSrc)
        Dim img As Image = Image.FromHbitmap(hBitmap)
        ' FromHbitmap builds its own GDI+ copy, so the GDI bitmap can be deleted straight after.
        GDI32.DeleteObject(hBitmap)
        Return img
    End Function
    Public Function CaptureWindow(ByVal handle As IntPtr) As Drawing.Image
        Dim hdcSrc As IntPtr = User32.GetWindowDC(handle)

        Dim hBitmap As IntPtr
        Dim w, h As Int32

        Dim wRect As New User32.RECT()
        User32.GetWindowRect(handle, wRect)

        ' Size comes from the window rectangle in screen coordinates, so a window spanning left 10
        ' to right 810 gives w = 800.
        w = wRect.right - wRect.left
        h = wRect.bottom - wRect.top

        Dim hdcDest As IntPtr = GDI32.CreateCompatibleDC(hdcSrc)
        hBitmap = GDI32.CreateCompatibleBitmap(hdcSrc, w, h)

        Dim hOld As IntPtr = GDI32.SelectObject(hdcDest, hBitmap)

        ' Copying starts at 0,0 of the window DC, which covers the whole window including its
        ' frame.
        GDI32.BitBlt(hdcDest, 0, 0, w, h, hdcSrc, 0, 0, GDI32.SRCCOPY)

        GDI32.SelectObject(hdcDest, hOld)
        GDI32.DeleteDC(hdcDest)
        User32.ReleaseDC(handle, hdcSrc)
        Dim img As Image = Image.FromHbitmap(hBitmap)
        GDI32.DeleteObject(hBitmap)
        Return img
    End Function
    Public Sub CaptureWindowToFile(ByVal handle As IntPtr, ByVal filename As String, _
                                   ByVal format As ImageFormat)
        Dim img As Image = CaptureWindow(handle)
        img.Save(filename, format)
        img.Dispose()
        Form1.Button1_Click(Nothing, Nothing)
    End Sub
    Public Sub CaptureScreenToFile(ByVal filename As String, ByVal format As ImageFormat)
        ' Argument 0 defers to Area, so the kind of capture follows the current setting.
        Dim img As Image = CaptureScreen(0)
        img.Save(filename, format)
        img.Dispose()
        Form1.Button1_Click(Nothing, Nothing)
    End Sub

    Private Class GDI32

        Public Declare Function BitBlt Lib "gdi32.dll" (ByVal hObject As IntPtr, ByVal nXDest As _
                                                        Integer, ByVal nYDest As Integer, ByVal nWidth _
                                                        As Integer, ByVal nHeight As Integer, ByVal _
                                                        hObjectSource As IntPtr, ByVal nXSrc As Integer, _
                                                        ByVal nYSrc As Integer, ByVal dwRop As Integer) _
                                                        As Boolean
        Public Declare Function CreateCompatibleBitmap Lib "gdi32.dll" (ByVal hDC As IntPtr, _
                                                                        ByVal nWidth As Integer, ByVal nHeight _
                                                                        As Integer) As IntPtr
        Public Declare Function CreateCompatibleDC Lib "gdi32.dll" (ByVal hDC As IntPtr) As IntPtr
        Public Declare Function DeleteDC Lib "gdi32.dll" (ByVal hDC As IntPtr) As Boolean
        Public Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As IntPtr) As Boolean
        Public Declare Function SelectObject Lib "gdi32.dll" (ByVal hDC As IntPtr, ByVal hObject _
                                                              As IntPtr) As IntPtr
        ''' <summary>
        ''' Raster operation code that makes BitBlt copy source pixels unchanged.
        ''' </summary>
        Public Shared SRCCOPY As Integer = &HCC0020

    End Class

    Private Class User32

        Public Declare Function GetDesktopWindow Lib "user32.dll" () As IntPtr
        Public Declare Function GetForegroundWindow Lib "user32.dll" () As IntPtr
        Public Declare Function GetWindowDC Lib "user32.dll" (ByVal hWnd As IntPtr) As IntPtr
        Public Declare Function ReleaseDC Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal hDC As _
                                                            IntPtr) As IntPtr

        Public Declare Function GetWindowRect Lib "user32.dll" (ByVal hWnd As System.IntPtr, ByRef rect As RECT) As System.IntPtr
        Public Declare Function GetClientRect Lib "user32.dll" (ByVal hWnd As System.IntPtr, ByRef rect As RECT) As System.IntPtr

        ''' <summary>
        ''' Field order matches the native left, top, right, bottom layout that GetWindowRect fills
        ''' through ByRef.
        ''' </summary>
        Public Structure RECT
            Dim left As Integer
            Dim top As Integer
            Dim right As Integer
            Dim bottom As Integer
        End Structure

    End Class

End Class
