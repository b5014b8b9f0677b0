''' <summary>
''' On load the combo box is filled with the batteries GetBatteries finds, and the first one is
''' selected. The raw-value button is enabled only when there is at least one battery, which ensures
''' SelectedItem is set when it shows that battery's ReadRawValues text in frmRAW.
''' </summary>
Public Class frmMain

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Lists each battery by its device name; with none, R.A.W Value stays disabled.
        For Each battery As Battery In Battery.GetBatteries()
            Me.XpComboBox1.Items.Add(battery)
        Next
        If Me.XpComboBox1.Items.Count > 0 Then
            Me.XpComboBox1.SelectedIndex = 0
        End If
        Me.XpButton1.Enabled = Me.XpComboBox1.Items.Count > 0
    End Sub

    Private Sub XpButton1_Click(sender As Object, e As EventArgs) Handles XpButton1.Click
        frmRAW.TextBox1.Text = CType(Me.XpComboBox1.SelectedItem, Battery).ReadRawValues()
        frmRAW.ShowDialog(Me)
    End Sub

    Private Sub XpButton2_Click(sender As Object, e As EventArgs) Handles XpButton2.Click
        frmAbout.ShowDialog(Me)
    End Sub
End Class
