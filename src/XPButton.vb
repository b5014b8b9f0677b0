' Draws a custom button and tracks its hover, pressed and focus states from mouse and keyboard
' events. Each handler updates the private flags and calls Invalidate, so OnPaint redraws the
' button from the current state. OnPaint picks its colors in priority order: disabled, then
' pressed, then hover or default, then the base look. Releasing Space or Enter raises Click from
' this class, while mouse clicks are left to the base Control.
#Region "Imports"

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
#End Region

''' <summary>
''' Designer attributes make Text the default property and Click the default event.
''' </summary>
<DefaultProperty("Text")> _
<DefaultEvent("Click")> _
Public Class XPButton
    Inherits Control
    ' Private fields
    Private _hover As Boolean
    ''' <summary>
    ''' Set by a left mouse press or a Space or Enter key press. Cleared on release or when the
    ''' mouse leaves, so dragging off the button cancels the pressed look.
    ''' </summary>
    Private _pressed As Boolean

    ''' <summary>
    ''' Only affects painting, where it selects the same colors as hover.
    ''' </summary>
    Private _isDefault As Boolean

    Public Sub New()
        ' SupportsTransparentBackColor must be set before BackColor is set to Transparent below.
        ' The buffering flags keep all drawing in OnPaint without flicker, and ResizeRedraw
        ' repaints on every size change.
        SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        Me.BackColor = Color.Transparent
        Me.Font = New Font("Tahoma", 8.25F, FontStyle.Regular)
        Me.Size = New Size(75, 23)
        Me.Cursor = Cursors.Hand

        Me.TabStop = True
    End Sub

    <DefaultValue(False)> _
    Public Property IsDefault() As Boolean
        Get
            Return _isDefault
        End Get
        Set(ByVal value As Boolean)
            _isDefault = value

            ' Repaint so the default look shows or clears at once.
            Me.Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        ' set the hover
        _hover = True

        ' redraw
        Me.Invalidate()

        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        ' set the hover
        _hover = False

        ' reset that pressed state
        _pressed = False

        ' re draw
        Me.Invalidate()

        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        ' Other mouse buttons leave the pressed state alone.
        If mevent.Button = Windows.Forms.MouseButtons.Left Then
            ' Taking focus lets later Space or Enter keys reach this control and lets the focus
            ' cue be drawn.
            _pressed = True

            ' set focus
            Me.Focus()

            'redraw
            Me.Invalidate()
        End If

        MyBase.OnMouseDown(mevent)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        ' A mouse-up with no matching press, such as after leaving, needs no redraw.
        If _pressed Then
            _pressed = False

            Me.Invalidate()
        End If

        MyBase.OnMouseUp(mevent)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Enter Then
            _pressed = True

            Me.Invalidate()
        End If

        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Requiring the pressed flag means a key released without a matching press here raises no
        ' click.
        If _pressed AndAlso (e.KeyCode = Keys.Space OrElse e.KeyCode = Keys.Enter) Then
            _pressed = False

            Me.Invalidate()

            ' Keyboard clicks are raised here directly.
            Me.OnClick(EventArgs.Empty)
        End If

        MyBase.OnKeyUp(e)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        ' The focus rectangle depends on Focused, so the button must repaint when focus changes.
        Me.Invalidate()
        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        Me.Invalidate()
        MyBase.OnLostFocus(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics

        ' NoPrefix shows an ampersand literally, and EndEllipsis trims text that is too long.
        Dim flags As TextFormatFlags = TextFormatFlags.EndEllipsis Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.NoPrefix Or TextFormatFlags.VerticalCenter

        g.SmoothingMode = SmoothingMode.AntiAlias

        ' One pixel is taken off each side because DrawRectangle covers width plus one pixels, so
        ' a 75 by 23 button gets a border from 0 to 74 and from 0 to 22.
        Dim bounds As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)

        Dim borderColor As Color = Color.FromArgb(0, 60, 116)
        Dim topColor As Color = Color.FromArgb(255, 255, 255)
        Dim bottomcolor As Color = Color.FromArgb(214, 223, 247)

        If Not Enabled Then
            borderColor = Color.FromArgb(170, 170, 170)
            topColor = Color.FromArgb(248, 248, 248)
            bottomcolor = Color.FromArgb(220, 220, 220)
        ElseIf _pressed Then
            borderColor = Color.FromArgb(0, 60, 116)
            topColor = Color.FromArgb(202, 217, 245)
            bottomcolor = Color.FromArgb(167, 194, 234)
        ElseIf _hover OrElse _isDefault Then
            borderColor = Color.FromArgb(0, 60, 116)
            topColor = Color.FromArgb(255, 255, 255)
            bottomcolor = Color.FromArgb(220, 235, 252)
        End If

        Using bg As New LinearGradientBrush(bounds, topColor, bottomcolor, LinearGradientMode.Vertical)
            g.FillRectangle(bg, bounds)
        End Using

        Using p As New Pen(borderColor)
            g.DrawRectangle(p, bounds)
        End Using

        ' A half-transparent white line on the top and left edges gives a raised look. It is left
        ' out when pressed so the button looks sunken.
        If Enabled AndAlso Not _pressed Then
            Using p As New Pen(Color.FromArgb(180, 255, 255, 255))
                g.DrawLine(p, 1, 1, Width - 2, 1)
                g.DrawLine(p, 1, 1, 1, Height - 2)
            End Using
        End If

        Dim fc As Color = Me.ForeColor

        If Not Enabled Then
            fc = Color.FromArgb(130, 130, 130)
        End If

        TextRenderer.DrawText(g, Me.Text, Me.Font, bounds, fc, flags)

        If Focused AndAlso ShowFocusCues Then
            ' Inset by 3 pixels, so a 75 pixel wide button gets a rectangle from x 3 to 71.
            ControlPaint.DrawFocusRectangle(g, New Rectangle(3, 3, Width - 7, Height - 7), fc, bottomcolor)
        End If
    End Sub

End Class
