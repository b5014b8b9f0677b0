''' <summary>
''' Fills a label with the current user name on load, closes on one button and opens a web page on
''' the other.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Label2.Text = Environment.UserName
    End Sub

    Private Sub XpButton1_Click(sender As Object, e As EventArgs) Handles XpButton1.Click
        Me.Close()
    End Sub

    Private Sub XpButton2_Click(sender As Object, e As EventArgs) Handles XpButton2.Click
        Process.Start("https://contoso-studio.example/batteryinfo.htm")
    End Sub
End Class
