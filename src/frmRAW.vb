''' <summary>
''' Clears the active control on load so nothing starts focused.
''' </summary>
Public Class frmRAW

    Private Sub frmRAW_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.ActiveControl = Nothing
    End Sub
End Class
