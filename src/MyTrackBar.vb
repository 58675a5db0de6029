' MyTrackBar: the project's self-drawn slider, used in Form1 for the zoom of the graph.
' Rounded track and thumb, optional ticks and value text, transparent background allowed.

Imports System.Drawing.Drawing2D

''' <summary>
''' A slider that paints itself: Value, PosFromValue and AlongFromPos turn the value into a thumb
''' position, and the mouse handlers go back through PosFromPoint and ValueFromPos. All geometry is
''' computed along and across the track, so one code path serves both orientations.
''' </summary>
Public Class MyTrackBar
    Inherits Control

#Region " Private Declarations  ==============================================================="

    Private _Minimum As Integer = 0
    Private _Maximum As Integer = 10
    Private _Value As Integer = 0
    Private _Orientation As Orientation = Orientation.Horizontal
    Private _TickStyle As TickStyle = TickStyle.None
    Private _TickCount As Integer = 5
    Private _BorderRoundRectSize As Size = New Size(8, 8)
    Private _ThumbRoundRectSize As Size = New Size(12, 12)
    Private _TextColor As Color = Color.Transparent
    ''' <summary>
    ''' Used as the curve exponent; zero or negative values are treated as 1 by Exponent.
    ''' </summary>
    Private _Logaritmicity As Single = 1

    ''' <summary>
    ''' Ticks are drawn in this band at the edge, and the thumb and track lie in what remains.
    ''' </summary>
    Private Const TickSpace As Integer = 4 ' room for the ticks on each side that has them

    ''' <summary>
    ''' Raised only by the Value setter, so range changes that move the value and every mouse and
    ''' key change raise it too.
    ''' </summary>
    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

#End Region

#Region " Constructor  ========================================================================="

    Public Sub New()
        ' ResizeRedraw is needed because every size in OnPaint comes from Width and Height; double
        ' buffering with all painting in WM_PAINT keeps the redraw on drags from flickering.
        SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint Or _
                 ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or _
                 ControlStyles.ResizeRedraw, True)
    End Sub

#End Region

#Region " Properties  =========================================================================="

    Public Property Minimum() As Integer
        Get
            Return _Minimum
        End Get
        Set(ByVal value As Integer)
            ' Pushing Maximum up keeps Minimum <= Maximum, and reassigning Value can move the
            ' value and raise ValueChanged.
            _Minimum = value
            If _Maximum < value Then _Maximum = value
            Me.Value = _Value ' clamps to the new range
            Invalidate()
        End Set
    End Property

    Public Property Maximum() As Integer
        Get
            Return _Maximum
        End Get
        Set(ByVal value As Integer)
            _Maximum = value
            ' Same rule as Minimum, mirrored: a lower Maximum drags Minimum down.
            If _Minimum > value Then _Minimum = value
            Me.Value = _Value ' clamps to the new range
            Invalidate()
        End Set
    End Property

    ' Clamped to Minimum..Maximum, ValueChanged is raised only when it changes
    Public Property Value() As Integer
        Get
            Return _Value
        End Get
        Set(ByVal value As Integer)
            ' Example: with range 0-10, setting 15 stores 10; setting 10 again then exits without
            ' repainting or raising the event.
            Dim v As Integer = Math.Max(_Minimum, Math.Min(_Maximum, value))
            If v = _Value Then Exit Property
            _Value = v
            Invalidate()
            RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Set
    End Property

    ' Restored by a right click
    Public Property DefaultValue As Integer = 0

    ' Arrow keys and mouse wheel move by SmallChange, PageUp and PageDown by LargeChange
    Public Property SmallChange As UInteger = 1
    Public Property LargeChange As UInteger = 5

    ' Vertical has Minimum at the bottom
    Public Property Orientation() As Orientation
        Get
            Return _Orientation
        End Get
        Set(ByVal value As Orientation)
            _Orientation = value
            Invalidate()
        End Set
    End Property

    Public Property TickStyle() As TickStyle
        Get
            Return _TickStyle
        End Get
        Set(ByVal value As TickStyle)
            _TickStyle = value
            Invalidate()
        End Set
    End Property

    Public Property TickCount() As Integer
        Get
            Return _TickCount
        End Get
        Set(ByVal value As Integer)
            ' Negative counts become 0, which draws no ticks.
            _TickCount = Math.Max(0, value)
            Invalidate()
        End Set
    End Property

    ' Corner size of the rounded track
    Public Property BorderRoundRectSize() As Size
        Get
            Return _BorderRoundRectSize
        End Get
        Set(ByVal value As Size)
            _BorderRoundRectSize = value
            Invalidate()
        End Set
    End Property

    ' Corner size of the rounded thumb
    Public Property ThumbRoundRectSize() As Size
        Get
            Return _ThumbRoundRectSize
        End Get
        Set(ByVal value As Size)
            _ThumbRoundRectSize = value
            Invalidate()
        End Set
    End Property

    ' Color of the value text, Color.Transparent draws no text
    Public Property TextColor() As Color
        Get
            Return _TextColor
        End Get
        Set(ByVal value As Color)
            _TextColor = value
            Invalidate()
        End Set
    End Property

    ' 1 = linear: value = Minimum + (Maximum - Minimum) * position ^ Logaritmicity
    Public Property Logaritmicity() As Single
        Get
            Return _Logaritmicity
        End Get
        Set(ByVal value As Single)
            _Logaritmicity = value
            Invalidate()
        End Set
    End Property

#End Region

#Region " Geometry  ============================================================================"

    Private Function Horizontal() As Boolean
        Return _Orientation = Orientation.Horizontal
    End Function

    ' Length along the track and thickness across it
    Private Function TrackLength() As Integer
        Return If(Horizontal, Width, Height)
    End Function

    Private Function Thickness() As Integer
        Return If(Horizontal, Height, Width)
    End Function

    Private Function ThumbLength() As Integer
        ' Half the thickness, at least 6. Example: a horizontal 200 x 20 bar has a 10-pixel thumb.
        Return Math.Max(6, Thickness \ 2)
    End Function

    ' Pixels the thumb can travel
    Private Function Travel() As Integer
        ' Example: 200 - 10 - 1 = 189 pixels; the minimum of 1 keeps the divisions in PosFromPoint
        ' and OnPaint from dividing by zero on a tiny control.
        Return Math.Max(1, TrackLength - ThumbLength - 1)
    End Function

    Private Function Exponent() As Single
        Return If(_Logaritmicity > 0, _Logaritmicity, 1.0F)
    End Function

    ' Position 0..1 along the track from a value, and the inverse
    Private Function PosFromValue(ByVal v As Integer) As Double
        If _Maximum = _Minimum Then Return 0
        ' The inverse of ValueFromPos. Example: range 0-100, Logaritmicity 2, value 25 gives 0.25
        ' ^ 0.5 = 0.5, and ValueFromPos(0.5) gives 100 * 0.5 ^ 2 = 25.
        Return ((v - _Minimum) / (_Maximum - _Minimum)) ^ (1 / Exponent())
    End Function

    Private Function ValueFromPos(ByVal pos As Double) As Integer
        pos = Math.Max(0, Math.Min(1, pos))
        ' Clamping first keeps clicks beyond the track ends at Minimum or Maximum.
        Return CInt(Math.Round(_Minimum + (_Maximum - _Minimum) * pos ^ Exponent()))
    End Function

    ' Pixel along the track where the thumb starts, for a position 0..1
    Private Function AlongFromPos(ByVal pos As Double) As Integer
        ' Vertical uses 1 - pos so Minimum sits at the bottom. Example: pos 0.5 with Travel 189
        ' gives CInt(94.5) = 94.
        Return CInt(If(Horizontal, pos, 1 - pos) * Travel)
    End Function

    Private Function PosFromPoint(ByVal p As Point) As Double
        ' Half the thumb length is taken off so the thumb centres under the pointer. Example: x =
        ' 100 on the 200 x 20 bar gives (100 - 5) / 189, about 0.503.
        Dim pos As Double = (If(Horizontal, p.X, p.Y) - ThumbLength / 2) / Travel
        Return If(Horizontal, pos, 1 - pos)
    End Function

    ' Builds a rectangle from coordinates along and across the track
    Private Function OrientedRect(ByVal along As Integer, ByVal across As Integer, ByVal lenAlong As Integer, ByVal lenAcross As Integer) As Rectangle
        ' Vertical swaps the axes, so the same along and across numbers serve both orientations.
        If Horizontal Then Return New Rectangle(along, across, lenAlong, lenAcross)
        Return New Rectangle(across, along, lenAcross, lenAlong)
    End Function

    Private Shared Function RoundRect(ByVal r As Rectangle, ByVal corner As Size) As GraphicsPath
        Dim gp As New GraphicsPath
        ' Corners are clamped to the rectangle's size; a zero or negative corner falls back to a
        ' plain rectangle.
        Dim w As Integer = Math.Min(corner.Width, r.Width)
        Dim h As Integer = Math.Min(corner.Height, r.Height)
        If w <= 0 OrElse h <= 0 Then
            gp.AddRectangle(r)
            Return gp
        End If
        ' Four quarter arcs clockwise from the top-left corner; CloseFigure joins them with the
        ' straight sides.
        gp.AddArc(r.X, r.Y, w, h, 180, 90)
        gp.AddArc(r.Right - w, r.Y, w, h, 270, 90)
        gp.AddArc(r.Right - w, r.Bottom - h, w, h, 0, 90)
        gp.AddArc(r.X, r.Bottom - h, w, h, 90, 90)
        gp.CloseFigure()
        Return gp
    End Function

#End Region

#Region " Paint  ==============================================================================="

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias
        Dim top As Boolean = _TickStyle = TickStyle.TopLeft OrElse _TickStyle = TickStyle.Both
        Dim bottom As Boolean = _TickStyle = TickStyle.BottomRight OrElse _TickStyle = TickStyle.Both
        Dim a0 As Integer = If(top, TickSpace, 0)
        ' Room across the track for thumb and track once the tick bands are taken off, at least 2.
        ' Example: thickness 20 with ticks on both sides gives 20 - 4 - 4 - 1 = 11.
        Dim area As Integer = Math.Max(2, Thickness - a0 - If(bottom, TickSpace, 0) - 1)
        Dim lineColor As Color = If(Enabled, SystemColors.ControlDarkDark, SystemColors.GrayText)
        ' ticks
        If _TickCount > 0 AndAlso _TickStyle <> TickStyle.None Then
            Using pen As New Pen(lineColor)
                For i As Integer = 0 To _TickCount - 1
                    ' The first tick sits at the thumb centre for the minimum position and the
                    ' others are spread over Travel. Example: Travel 189 and 5 ticks put tick 1 at
                    ' 5 + 189 \ 4 = 52.
                    Dim p As Integer = ThumbLength \ 2 + If(_TickCount > 1, i * Travel \ (_TickCount - 1), 0)
                    If top Then DrawTick(g, pen, p, 0)
                    ' Bottom ticks start TickSpace - 1 pixels in from the far edge.
                    If bottom Then DrawTick(g, pen, p, Thickness - TickSpace + 1)
                Next
            End Using
        End If
        ' track
        Dim tk As Integer = Math.Max(4, area \ 3)
        ' The track is a third of the area, at least 4, centred across it. Example: area 11 gives
        ' a 4-pixel track starting 4 + 3 = 7 pixels in.
        Dim trackRect As Rectangle = OrientedRect(0, a0 + (area - tk) \ 2, TrackLength - 1, tk)
        Using gp As GraphicsPath = RoundRect(trackRect, _BorderRoundRectSize), _
              br As New SolidBrush(If(Enabled, SystemColors.ControlLightLight, SystemColors.Control)), pen As New Pen(lineColor)
            g.FillPath(br, gp)
            g.DrawPath(pen, gp)
        End Using
        ' thumb
        Dim thumbRect As Rectangle = OrientedRect(AlongFromPos(PosFromValue(_Value)), a0, ThumbLength, area)
        Using gp As GraphicsPath = RoundRect(thumbRect, _ThumbRoundRectSize), _
              br As New SolidBrush(If(Enabled, SystemColors.Highlight, SystemColors.ControlDark)), pen As New Pen(lineColor)
            g.FillPath(br, gp)
            g.DrawPath(pen, gp)
        End Using
        ' value text
        If _TextColor.A > 0 Then
            Using br As New SolidBrush(If(Enabled, _TextColor, SystemColors.GrayText)), _
                  sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                g.DrawString(_Value.ToString, Font, br, ClientRectangle, sf)
            End Using
        End If
    End Sub

    Private Sub DrawTick(ByVal g As Graphics, ByVal pen As Pen, ByVal along As Integer, ByVal across As Integer)
        ' A rectangle of zero length along, so the line runs straight across, TickSpace - 2 pixels
        ' long.
        Dim r As Rectangle = OrientedRect(along, across, 0, TickSpace - 2)
        g.DrawLine(pen, r.Left, r.Top, r.Right, r.Bottom)
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        ' Every colour in OnPaint depends on Enabled.
        Invalidate()
    End Sub

#End Region

#Region " Mouse and Keyboard  =================================================================="

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If Not Enabled Then Exit Sub
        If e.Button = MouseButtons.Left Then
            ' Focus is taken only for tab stops, so the arrow keys work after a click.
            If TabStop Then Focus()
            Value = ValueFromPos(PosFromPoint(e.Location))
        ElseIf e.Button = MouseButtons.Right Then
            ' Goes through the Value setter, so DefaultValue is clamped to the range and raises
            ' ValueChanged when it differs.
            Value = DefaultValue
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If Enabled AndAlso e.Button = MouseButtons.Left Then Value = ValueFromPos(PosFromPoint(e.Location))
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ' Only the sign of Delta is used: each wheel event moves one SmallChange, however many
        ' notches it carries.
        If Enabled Then Value = _Value + Math.Sign(e.Delta) * CInt(SmallChange)
    End Sub

    ''' <summary>
    ''' Without this the arrow keys would move the focus to another control and never reach
    ''' OnKeyDown.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If Not Enabled Then Exit Sub
        Select Case e.KeyCode
            ' Up raises the value, so on a vertical bar the thumb moves up along with it.
            Case Keys.Right, Keys.Up : Value = _Value + CInt(SmallChange)
            Case Keys.Left, Keys.Down : Value = _Value - CInt(SmallChange)
            Case Keys.PageUp : Value = _Value + CInt(LargeChange)
            Case Keys.PageDown : Value = _Value - CInt(LargeChange)
            Case Else : Exit Sub
        End Select
        ' Only the keys above are marked handled; other keys fall through to the Exit Sub before
        ' this line.
        e.Handled = True
    End Sub

#End Region

End Class
