''' <summary>
''' Builds a normalized rectangle from two corner points given in either order, using the smaller
''' coordinates as its origin.
''' </summary>
Module general
    Function makeRectangle(ByVal stX As Integer, ByVal stY As Integer, ByVal endX As Integer, ByVal endY As Integer) As Rectangle
        Dim tempRect As New Rectangle()
        If stX > endX Then
            tempRect.X = endX
        Else
            tempRect.X = stX
        End If
        If stY > endY Then
            tempRect.Y = endY
        Else
            tempRect.Y = stY
        End If

        ' For example, (50,80) to (10,20) gives X 10, Y 20, Width 40, Height 60.
        tempRect.Width = Math.Abs(endX - stX)
        tempRect.Height = Math.Abs(endY - stY)

        Return tempRect
    End Function
End Module
