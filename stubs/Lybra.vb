' Stand-in for the Lybra.Forms.Controls library (not available here): a gradient panel
' and a hover/check button, with only the members this program uses.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace Lybra.Forms.Controls

    Public Class GradientPanelXP
        Inherits Panel

        Private _backColor1 As Color = SystemColors.Control
        Private _backColor2 As Color = SystemColors.Control
        Private _gradient As LinearGradientMode = LinearGradientMode.Vertical

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        End Sub

        Public Property BackColor1 As Color
            Get
                Return _backColor1
            End Get
            Set(value As Color)
                _backColor1 = value : Invalidate()
            End Set
        End Property

        Public Property BackColor2 As Color
            Get
                Return _backColor2
            End Get
            Set(value As Color)
                _backColor2 = value : Invalidate()
            End Set
        End Property

        Public Property Gradient As LinearGradientMode
            Get
                Return _gradient
            End Get
            Set(value As LinearGradientMode)
                _gradient = value : Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
            If ClientRectangle.Width <= 0 OrElse ClientRectangle.Height <= 0 Then Return
            Using brush As New LinearGradientBrush(ClientRectangle, _backColor1, _backColor2, _gradient)
                e.Graphics.FillRectangle(brush, ClientRectangle)
            End Using
        End Sub
    End Class

    Public Class HoverGradientButton
        Inherits Control

        Public Enum HoverButtonType
            Normal
            CheckBox
        End Enum

        Private _hover As Boolean
        Private _checked As Boolean

        Public Property BackColor1 As Color = SystemColors.ControlLightLight
        Public Property BackColor2 As Color = SystemColors.Control
        Public Property BorderStyle As BorderStyle = BorderStyle.None
        Public Property BorderNormal As Boolean
        Public Property BorderHover As Boolean = True
        Public Property ToolTipActive As Boolean
        Public Property ButtonType As HoverButtonType = HoverButtonType.Normal
        Public Property TextAlign As ContentAlignment = ContentAlignment.MiddleCenter
        Public Property ImageAlign As ContentAlignment = ContentAlignment.MiddleLeft
        Public Property Image As Image
        Public Property ImageSelected As Image

        ' State of a CheckBox-type button; each click toggles it.
        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                _checked = value : Invalidate()
            End Set
        End Property

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
            Cursor = Cursors.Hand
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            If ButtonType = HoverButtonType.CheckBox Then Checked = Not Checked
            MyBase.OnClick(e)
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            _hover = True : Invalidate()
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            _hover = False : Invalidate()
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            Invalidate()
            MyBase.OnTextChanged(e)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim r As Rectangle = ClientRectangle
            If r.Width <= 0 OrElse r.Height <= 0 Then Return
            Dim c1 As Color = If(_hover, BackColor2, BackColor1)
            Dim c2 As Color = If(_hover, BackColor1, BackColor2)
            Using brush As New LinearGradientBrush(r, c1, c2, LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(brush, r)
            End Using
            Dim img As Image = If(ButtonType = HoverButtonType.CheckBox AndAlso _checked AndAlso ImageSelected IsNot Nothing, ImageSelected, Image)
            Dim textRect As Rectangle = r
            If img IsNot Nothing Then
                Dim y As Integer = Math.Max(0, (r.Height - img.Height) \ 2)
                e.Graphics.DrawImage(img, 2, y, Math.Min(img.Width, r.Width), Math.Min(img.Height, r.Height))
                textRect = New Rectangle(img.Width + 4, 0, Math.Max(0, r.Width - img.Width - 4), r.Height)
            End If
            TextRenderer.DrawText(e.Graphics, Text, Font, textRect, ForeColor, Flags(TextAlign))
            If BorderStyle <> BorderStyle.None OrElse BorderNormal OrElse (_hover AndAlso BorderHover) OrElse _checked Then
                ControlPaint.DrawBorder(e.Graphics, r, If(_hover OrElse _checked, SystemColors.Highlight, SystemColors.ControlDark), ButtonBorderStyle.Solid)
            End If
        End Sub

        Private Shared Function Flags(align As ContentAlignment) As TextFormatFlags
            Dim f As TextFormatFlags = TextFormatFlags.WordBreak
            Select Case align
                Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                    f = f Or TextFormatFlags.Left
                Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                    f = f Or TextFormatFlags.Right
                Case Else
                    f = f Or TextFormatFlags.HorizontalCenter
            End Select
            Select Case align
                Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                    f = f Or TextFormatFlags.Top
                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                    f = f Or TextFormatFlags.Bottom
                Case Else
                    f = f Or TextFormatFlags.VerticalCenter
            End Select
            Return f
        End Function
    End Class

End Namespace
