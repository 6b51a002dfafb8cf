''' <summary>
''' The live force-position plot of a running test: it keeps the latest samples and their
''' extremes and draws them scaled to the picture box. x is drawn relative to offsetX, the middle
''' of the position range.
''' </summary>
Public Class CustomFP
    Private Const MAX_POINTS As Integer = 4000

    Public gr As Graphics
    Public show_X_axis As Boolean
    Public min_pos As Single = 10000
    Public MaxPosT As Single = -10000
    Public offsetX As Single

    Private min_force As Single = 10000
    Private max_force As Single = -10000
    Private xs(MAX_POINTS - 1) As Single
    Private ys(MAX_POINTS - 1) As Single
    Private count As Integer
    Private im As Image
    Private pen As Pen

    Public Sub Init(ByVal pic As PictureBox, ByVal color As Color)
        pen = New Pen(color)
        count = 0
        im = New Bitmap(Math.Max(pic.Width, 1), Math.Max(pic.Height, 1))
        pic.Image = im
        gr = Graphics.FromImage(im)
        gr.Clear(Color.White)
    End Sub

    ''' <summary>
    ''' Keeps the newest MAX_POINTS samples; the extremes cover every sample since Init.
    ''' </summary>
    Public Sub CheckMaxs(ByVal x As Single, ByVal y As Single)
        xs(count Mod MAX_POINTS) = x
        ys(count Mod MAX_POINTS) = y
        count += 1
        If x < min_pos Then min_pos = x
        If x > MaxPosT Then MaxPosT = x
        If y < min_force Then min_force = y
        If y > max_force Then max_force = y
        offsetX = (MaxPosT + min_pos) / 2
    End Sub

    Public Sub DrawGraph(ByVal pic As PictureBox)
        gr.Clear(Color.White)
        If count = 0 Then Exit Sub
        gr.DrawLine(Pens.Gray, GetX(0), 0, GetX(0), im.Height)
        If show_X_axis Then gr.DrawLine(Pens.Gray, 0, GetY(0), im.Width, GetY(0))
        Dim first As Integer = Math.Max(0, count - MAX_POINTS)
        For i As Integer = first + 1 To count - 1
            gr.DrawLine(pen, GetX(xs((i - 1) Mod MAX_POINTS) - offsetX), GetY(ys((i - 1) Mod MAX_POINTS)),
                        GetX(xs(i Mod MAX_POINTS) - offsetX), GetY(ys(i Mod MAX_POINTS)))
        Next
    End Sub

    ''' <summary>
    ''' x is relative to offsetX and y is a force, as the samples are drawn.
    ''' </summary>
    Public Sub DrawLine(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal p As Pen)
        gr.DrawLine(p, GetX(x1), GetY(y1), GetX(x2), GetY(y2))
    End Sub

    ' The plot spans the position range and the force range (with zero) plus a 10% margin.
    Private Function GetX(ByVal x As Single) As Single
        Dim half As Single = Math.Max((MaxPosT - min_pos) / 2, 0.001) * 1.1
        Return im.Width / 2 + x / half * im.Width / 2
    End Function

    Private Function GetY(ByVal y As Single) As Single
        Dim top As Single = Math.Max(max_force, 0), bottom As Single = Math.Min(min_force, 0)
        Dim span As Single = Math.Max(top - bottom, 0.001) * 1.1
        Return im.Height * 0.05 + (top - y) / span * im.Height
    End Function
End Class
