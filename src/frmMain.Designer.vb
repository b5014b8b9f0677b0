<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.XpComboBox1 = New Low_Level_Battery_Info.XPComboBox()
        Me.XpButton1 = New Low_Level_Battery_Info.XPButton()
        Me.XpButton2 = New Low_Level_Battery_Info.XPButton()
        Me.SuspendLayout()
        '
        'XpComboBox1
        '
        Me.XpComboBox1.Location = New System.Drawing.Point(12, 12)
        Me.XpComboBox1.Name = "XpComboBox1"
        Me.XpComboBox1.Size = New System.Drawing.Size(320, 23)
        Me.XpComboBox1.TabIndex = 0
        '
        'XpButton1
        '
        Me.XpButton1.BackColor = System.Drawing.Color.Transparent
        Me.XpButton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.XpButton1.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.XpButton1.Location = New System.Drawing.Point(12, 48)
        Me.XpButton1.Name = "XpButton1"
        Me.XpButton1.Size = New System.Drawing.Size(101, 23)
        Me.XpButton1.TabIndex = 1
        Me.XpButton1.Text = "R.A.W Value"
        '
        'XpButton2
        '
        Me.XpButton2.BackColor = System.Drawing.Color.Transparent
        Me.XpButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.XpButton2.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.XpButton2.Location = New System.Drawing.Point(257, 48)
        Me.XpButton2.Name = "XpButton2"
        Me.XpButton2.Size = New System.Drawing.Size(75, 23)
        Me.XpButton2.TabIndex = 2
        Me.XpButton2.Text = "About"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(344, 83)
        Me.Controls.Add(Me.XpButton2)
        Me.Controls.Add(Me.XpButton1)
        Me.Controls.Add(Me.XpComboBox1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = Global.Low_Level_Battery_Info.My.Resources.Resources.favicon
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Low-Level Battery Info"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents XpComboBox1 As XPComboBox
    Friend WithEvents XpButton1 As XPButton
    Friend WithEvents XpButton2 As XPButton
End Class
