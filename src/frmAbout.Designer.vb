<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.XpButton1 = New Low_Level_Battery_Info.XPButton()
        Me.XpButton2 = New Low_Level_Battery_Info.XPButton()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(110, 91)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Registered to :"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(184, 91)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(12, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "?"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label29.Location = New System.Drawing.Point(110, 72)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(327, 13)
        Me.Label29.TabIndex = 75
        Me.Label29.Text = "12 Sample Road, Example Town, Sample Province."
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label24.Location = New System.Drawing.Point(110, 58)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(285, 13)
        Me.Label24.TabIndex = 74
        Me.Label24.Text = "Copyright © 2015 - 2026 Contoso Studio. All Rights Reserved."
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label23.Location = New System.Drawing.Point(110, 42)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(156, 13)
        Me.Label23.TabIndex = 73
        Me.Label23.Text = "Low-Level Battery Info 1.5"
        '
        'XpButton1
        '
        Me.XpButton1.BackColor = System.Drawing.Color.Transparent
        Me.XpButton1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.XpButton1.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.XpButton1.Location = New System.Drawing.Point(377, 136)
        Me.XpButton1.Name = "XpButton1"
        Me.XpButton1.Size = New System.Drawing.Size(75, 23)
        Me.XpButton1.TabIndex = 76
        Me.XpButton1.Text = "OK"
        '
        'XpButton2
        '
        Me.XpButton2.BackColor = System.Drawing.Color.Transparent
        Me.XpButton2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.XpButton2.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.XpButton2.Location = New System.Drawing.Point(12, 136)
        Me.XpButton2.Name = "XpButton2"
        Me.XpButton2.Size = New System.Drawing.Size(101, 23)
        Me.XpButton2.TabIndex = 77
        Me.XpButton2.Text = "Home Page"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.Low_Level_Battery_Info.My.Resources.Resources.logo
        Me.PictureBox1.Location = New System.Drawing.Point(12, 25)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(92, 91)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 78
        Me.PictureBox1.TabStop = False
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 171)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.XpButton2)
        Me.Controls.Add(Me.XpButton1)
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents XpButton1 As XPButton
    Friend WithEvents XpButton2 As XPButton
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
