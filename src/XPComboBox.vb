Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D


Public Class XPComboBox
    Inherits System.Windows.Forms.ComboBox
   Private Const WM_PAINT As Integer = 15


#Region "Member declaration"

   Private _hoverButton As Boolean = False
   Private _pressedButton As Boolean = False

#End Region

#Region "Variables"

   Private Shared ReadOnly ColBorder As Color = Color.FromArgb(127, 157, 185)
   Private Shared ReadOnly ColGradTop As Color = Color.FromArgb(255, 255, 255)
   Private Shared ReadOnly ColGradBot As Color = Color.FromArgb(214, 223, 247)

   Private Shared ReadOnly ColGradTopHover As Color = Color.FromArgb(240, 248, 255)
   Private Shared ReadOnly ColGradBotHover As Color = Color.FromArgb(207, 226, 250)

   Private Shared ReadOnly ColGradTopPress As Color = Color.FromArgb(202, 217, 245)
   Private Shared ReadOnly ColGradBotPress As Color = Color.FromArgb(167, 194, 234)

   Private Shared ReadOnly ColHighlight As Color = Color.FromArgb(49, 106, 197)

#End Region

#Region "Constructor and initialisation"

   Public Sub New()
      MyBase.New()
      DrawMode = DrawMode.OwnerDrawFixed
      DropDownStyle = ComboBoxStyle.DropDownList
      Font = New Font("Tahoma", 8.25F, FontStyle.Regular)
      ItemHeight = Font.Height + 4
   End Sub

#End Region

#Region "Draw Item"

   ''' <summary>
   ''' Draws the item.
   ''' </summary>
   ''' <param name="e">The <see cref="DrawItemEventArgs"/> instance containing the event data.</param>
   Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
      ' An index of -1 can arrive when no item applies, so nothing is drawn.
      If e.Index < 0 Then
         Return
      End If

      Dim g As Graphics = e.Graphics
      Dim rect As Rectangle = e.Bounds

      Dim selected As Boolean = ((e.State And DrawItemState.Selected) = DrawItemState.Selected)
      Dim itemText As String = String.Empty
      ' A missing or null item draws as blank text instead of failing on ToString.
      If (e.Index < Me.Items.Count) AndAlso (Not Me.Items(e.Index) Is Nothing) Then
         itemText = Me.Items(e.Index).ToString()
      End If

      g.SmoothingMode = SmoothingMode.None

      If selected Then
         Using b As New SolidBrush(ColHighlight)
            g.FillRectangle(b, rect)
         End Using

         TextRenderer.DrawText(g, itemText, Font, rect, Color.White, TextFormatFlags.EndEllipsis Or TextFormatFlags.VerticalCenter)
      Else
         Using b As New SolidBrush(Color.White)
            g.FillRectangle(b, rect)
         End Using

         TextRenderer.DrawText(g, itemText, Font, rect, Color.Black, TextFormatFlags.EndEllipsis Or TextFormatFlags.VerticalCenter)
      End If
   End Sub

#End Region

#Region "Paint"

   ''' <summary>
   ''' Determines whether this instance can paint chrome.
   ''' </summary>
   ''' <returns>
   ''' <c>true</c> if this instance can paint chrome; otherwise, <c>false</c>.
   ''' </returns>
   Private Function CanPaintChrome() As Boolean
      ' A handle is required because painting uses Graphics.FromHwnd.
      Return (DropDownStyle = ComboBoxStyle.DropDownList AndAlso Me.IsHandleCreated AndAlso Not Me.DesignMode)
   End Function

   ''' <summary>
   ''' Gets the button rect.
   ''' </summary>
   ''' <returns>The combo box button rect.</returns>
   Private Function GetButtonRect() As Rectangle
      ' The button is 17 px wide and sits inside the 1 px border. For example, Width 120 and
      ' Height 21 give x 102 to 118 and y 1 to 19.
      Return New Rectangle(Width - 18, 1, 17, Height - 2)
   End Function

   ''' <summary>
   ''' Overrides default WndProc to catch OnPaint events.
   ''' </summary>
   Protected Overrides Sub WndProc(ByRef m As Message)
      ' The base control must paint first; the chrome is then drawn over its output, so reversing
      ' this order would let native painting cover the border and button.
      MyBase.WndProc(m)

      If (m.Msg = WM_PAINT) AndAlso CanPaintChrome() Then
         PaintXpChrome()
      End If
   End Sub

   ''' <summary>
   ''' Paints the chrome (all parts but ComboBox edit and listbox).
   ''' </summary>
   Private Sub PaintXpChrome()
      If Not CanPaintChrome() Then
            Return
        End If

      Dim g As Graphics
      Try
         ' If a Graphics cannot be obtained for the handle, this paint pass is skipped rather than
         ' throwing out of the window procedure.
         g = Graphics.FromHwnd(Handle)
      Catch
         Return
      End Try

      Try
         g.SmoothingMode = SmoothingMode.None

         ' DrawBorder
         Using p As New Pen(ColBorder)
            g.DrawRectangle(p, 0, 0, Width - 1, Height - 1)
         End Using

         ' Gradient Button
         Dim buttonRect As Rectangle = GetButtonRect()

         Dim topGrad As Color = ColGradTop
         Dim botGrad As Color = ColGradBot

         ' Pressed or open takes precedence over hover, so an open list keeps the pressed look
         ' even after the pointer leaves.
         If _pressedButton OrElse DroppedDown Then
            topGrad = ColGradTopPress
            botGrad = ColGradBotPress
         ElseIf _hoverButton Then
            topGrad = ColGradTopHover
            botGrad = ColGradBotHover
         End If

         ' This check comes after the state choice, so a disabled control is always grey whatever
         ' the mouse state.
         If Not Enabled Then
            topGrad = Color.FromArgb(248, 248, 248)
            botGrad = Color.FromArgb(220, 220, 220)
         End If

         Using b As New LinearGradientBrush(buttonRect, topGrad, botGrad, LinearGradientMode.Vertical)
            g.FillRectangle(b, buttonRect)
         End Using

         ' Separator
         Using p As New Pen(ColBorder)
            ' The separator is drawn one pixel left of the button, at Width - 19.
            g.DrawLine(p, buttonRect.Left - 1, 1, buttonRect.Left - 1, Height - 2)
         End Using

         ' Glyph & Text
         Dim centerX As Integer = buttonRect.Left + (buttonRect.Width \ 2)
         Dim centerY As Integer = buttonRect.Top + (buttonRect.Height \ 2)

         g.SmoothingMode = SmoothingMode.AntiAlias

         Dim col As Color

         If Enabled Then
            col = Color.FromArgb(30, 30, 30)
         Else
            col = Color.FromArgb(150, 150, 150)
         End If

         Using b As New SolidBrush(col)
            ' The arrow is 8 px wide and 4 px tall around the button centre. With width 17,
            ' centerX is Left + 8.
            g.FillPolygon(b, New Point() {New Point(centerX - 4, centerY - 2), New Point(centerX + 4, centerY - 2), _
                  New Point(centerX, centerY + 2)})
         End Using
      Finally
         g.Dispose()
      End Try
   End Sub

   ''' <summary>
   ''' Forces a repaint of the ComboBox chrome if needed.
   ''' </summary>
   Private Sub RepaintChrome()
      ' Invalidate leads to WM_PAINT, which reaches PaintXpChrome through WndProc.
      If Not Me.IsHandleCreated OrElse DesignMode Then
         Return
      End If

      Invalidate()
   End Sub

#End Region

#Region "Mouse tracking"

   ''' <summary>
   ''' Checks if mouse is over the button. If that changed, updates hoverButton and calls RepaintChrome().
   ''' </summary>
   ''' <param name="e">The <see cref="MouseEventArgs"/> instance containing the event data.</param>
   Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
      MyBase.OnMouseMove(e)
      ' The 18 px threshold matches the button's left edge in GetButtonRect, so the two must
      ' change together.
      Dim hover As Boolean = e.X >= Width - 18

      If hover <> _hoverButton Then
         _hoverButton = hover
         RepaintChrome()
      End If
   End Sub

   ''' <summary>
   ''' Handles OnMouseDown.
   ''' </summary>
   ''' <param name="e">The <see cref="MouseEventArgs"/> instance containing the event data.</param>
   Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
      MyBase.OnMouseDown(e)

      ' This uses the same Width - 18 hit test as hover, so only a left press on the button shows
      ' pressed shading.
      If e.Button = Windows.Forms.MouseButtons.Left AndAlso e.X >= Width - 18 Then
         _pressedButton = True
         RepaintChrome()
      End If
   End Sub

   ''' <summary>
   ''' Handles OnMouseUp.
   ''' </summary>
   ''' <param name="e">The <see cref="MouseEventArgs"/> instance containing the event data.</param>
   Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
      MyBase.OnMouseUp(e)

      If _pressedButton Then
         _pressedButton = False
         RepaintChrome()
      End If
   End Sub


   ''' <summary>
   ''' Handles OnMouseLeave.
   ''' </summary>
   ''' <param name="e">The EventArgs instance containing the event data.</param>
   Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
      MyBase.OnMouseLeave(e)
      ' Both flags are cleared so the button cannot stay hot or pressed after the pointer leaves.
      _hoverButton = False
      _pressedButton = False
      RepaintChrome()
   End Sub

   ''' <summary>
   ''' Handles OnDropDown.
   ''' </summary>
   ''' <param name="e">The EventArgs instance containing the event data.</param>
   Protected Overrides Sub OnDropDown(ByVal e As EventArgs)
      MyBase.OnDropDown(e)
      _pressedButton = True
      RepaintChrome()
   End Sub

   ''' <summary>
   ''' Handles OnDropDownClosed.
   ''' </summary>
   ''' <param name="e">The EventArgs instance containing the event data.</param>
   Protected Overrides Sub OnDropDownClosed(ByVal e As EventArgs)
      MyBase.OnDropDownClosed(e)
      _pressedButton = False
      RepaintChrome()
   End Sub

   Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
      MyBase.OnFontChanged(e)

      ' OwnerDrawFixed uses one fixed ItemHeight, so it must follow the font, keeping the same 4
      ' px padding as the constructor.
      ItemHeight = Font.Height + 4
   End Sub

#End Region

End Class
