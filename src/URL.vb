''' <summary>
''' Asks for the server address; OK puts it into the owner's Address, Cancel leaves it.
''' </summary>
Public Class URL

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        CType(Me.Owner, Form1).Address = TextBox1.Text
    End Sub
End Class
