''' <summary>
''' A double-buffered ListView that draws its column headers itself, with a font, a colour and a
''' one-pixel text shadow. Rows are drawn as usual.
''' </summary>
Public Class ListViewFlickerFree
    Inherits ListView

    Public Header_Font As Font = New Font("Microsoft Sans Serif", 8.25)
    Public Header_ForeColor As Color = Color.Black
    Public Header_ShadowColor As Color = Color.White
    ''' <summary>
    ''' Pixels from the top of the header to the text.
    ''' </summary>
    Public Header_TextVerticalPosition As Integer = 0

    Public Sub New()
        Me.DoubleBuffered = True
        Me.OwnerDraw = True
    End Sub

    ''' <summary>
    ''' Repaints the headers and all the rows.
    ''' </summary>
    Public Sub RefreshBackground()
        Me.Invalidate()
        Me.Update()
    End Sub

    Private Sub ListViewFlickerFree_DrawColumnHeader(ByVal sender As Object, ByVal e As DrawListViewColumnHeaderEventArgs) Handles Me.DrawColumnHeader
        e.DrawBackground()
        Dim r As Rectangle = e.Bounds
        Dim x As Integer = r.X + 3
        Dim y As Integer = r.Y + Header_TextVerticalPosition
        e.Graphics.SetClip(r)
        Using shadow As New SolidBrush(Header_ShadowColor), fore As New SolidBrush(Header_ForeColor)
            e.Graphics.DrawString(e.Header.Text, Header_Font, shadow, x + 1, y + 1)
            e.Graphics.DrawString(e.Header.Text, Header_Font, fore, x, y)
        End Using
        e.Graphics.ResetClip()
    End Sub

    Private Sub ListViewFlickerFree_DrawItem(ByVal sender As Object, ByVal e As DrawListViewItemEventArgs) Handles Me.DrawItem
        e.DrawDefault = True
    End Sub

    Private Sub ListViewFlickerFree_DrawSubItem(ByVal sender As Object, ByVal e As DrawListViewSubItemEventArgs) Handles Me.DrawSubItem
        e.DrawDefault = True
    End Sub

End Class
