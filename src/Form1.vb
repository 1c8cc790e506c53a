''' <summary>
''' Gets a server address from the URL dialog, shows Main, then opens the upload dialog aimed at
''' that server's application.php. After an OK upload it reloads the listing from the same script:
''' the first line goes to ImgAddress and the remaining lines go to SImgList.
''' </summary>
Public Class Form1
    Public Address As String
    Dim ImgAddress As String
    Dim SImgList As Generic.List(Of String)
    Dim WC As New System.Net.WebClient

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim NewGotoURL As New URL

        NewGotoURL.Owner = Me
        NewGotoURL.ShowDialog()
        ' An OK with an empty Address also restarts the application.
        If (NewGotoURL.DialogResult <> Windows.Forms.DialogResult.OK) Or (Address = "") Then
            Application.Restart()
            End
        End If
        Main.Show()


        Button1_Click(Nothing, Nothing)
    End Sub


    Private Sub RefreshServerData()
        SImgList = New Generic.List(Of String)

        Dim Data() As String
        ' Blank lines are dropped, so a reply of "x", "", "y" gives ImgAddress "x" and SImgList
        ' [y].
        Data = New System.Net.WebClient().DownloadString(Address & "/application.php").Split(New String() {vbNewLine}, StringSplitOptions.RemoveEmptyEntries)
        ImgAddress = Data(0)
        For i = 1 To Data.GetUpperBound(0)
            SImgList.Add(Data(i))
        Next

    End Sub

    Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim uploadForm As New upload

        uploadForm.UploadTo = Address & "/application.php?sa=upload"
        uploadForm.ShowDialog()
        If uploadForm.DialogResult = Windows.Forms.DialogResult.OK Then
            RefreshServerData()
        End If
    End Sub
End Class
