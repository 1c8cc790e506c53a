''' <summary>
''' Sends the newest capture (lastFile) to UploadTo; closes with OK once the server took it, else
''' with Cancel.
''' </summary>
Public Class upload
    Public UploadTo As String

    Private Sub upload_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        If lastFile = "" OrElse Not System.IO.File.Exists(lastFile) Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Exit Sub
        End If
        Label1.Text = "Sending " & lastFile & " to " & UploadTo
        Label1.Refresh()
        Try
            Dim WC As New System.Net.WebClient
            WC.UploadFile(UploadTo, lastFile)
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MsgBox("The upload failed: " & ex.Message)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Try
    End Sub
End Class
