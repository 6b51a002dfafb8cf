' Draws a dial gauge with a needle and two value readouts. Dibuja lays a cached face bitmap under
' the readouts and a green needle, then swaps the result in as the control's background.
' creabitmap paints that face: a background image from resources, the caption, scale labels at
' fifths of Max, and the two text labels. Only the Value, Texto0 and Texto1 setters trigger
' redraws, so Max and Caption need to be set before them to appear.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Class reloj
    Dim ox As Integer = 126

    Dim s As New StringFormat

    Dim m_value As String
    Dim m_value1 As String
    Dim m_texto0 As String
    Dim m_texto1 As String
    Dim m_caption As String
    Dim m_max As Single
    Dim bmp As Image
    Dim bmp2 As Image
    Dim fnt As Font
    ''' <summary>
    ''' Needle sweep in radians when Value equals Max.
    ''' </summary>
    Private Const MAX_RAD As Single = 5.23 ''' 300
    Public Property Value() As String
        Get
            Return m_value
        End Get
        Set(ByVal value As String)
            m_value = value
            Dibuja()
            Invalidate()
        End Set
    End Property
    Public Property Max() As Single
        Get
            Return m_max
        End Get
        Set(ByVal value As Single)
            ' No redraw here, so the scale labels and needle keep the old Max until Value, Texto0
            ' or Texto1 is set.
            m_max = value
        End Set
    End Property
    Public Property Texto0() As String
        Get
            Return m_texto0
        End Get
        Set(ByVal value As String)
            m_texto0 = value
            creabitmap()
            Dibuja()
        End Set
    End Property
    Public Property Texto1() As String
        Get
            Return m_texto1
        End Get
        Set(ByVal value As String)
            m_texto1 = value
            creabitmap()
            Dibuja()
        End Set
    End Property
    Public Property Value1() As String
        Get
            Return m_value1
        End Get
        Set(ByVal value As String)
            m_value1 = value
        End Set
    End Property
    Public Property Caption() As String
        Get
            Return m_caption
        End Get
        Set(ByVal value As String)
            m_caption = value
        End Set
    End Property
    Private Sub Dibuja()
        If bmp Is Nothing Then
            creabitmap()
        End If
        Dim a As Single
        Dim b As New Bitmap(Me.Width, Me.Height)
        Dim g As Graphics = Graphics.FromImage(b)
        g.DrawImage(bmp, 0, 0)
        ' Keeps the division below from ever dividing by zero.
        If Max < 1 Then Max = 1
        Dim v As Single = Val(Value)

        ' Example: Max 500 and Value "250" give a = 5.23 * -0.5 = -2.615. Values above about 1.2
        ' times Max hit the -2π clamp.
        a = MAX_RAD * (-v / Max)
        If a < -2 * Math.PI Then a = -2 * Math.PI
        Dim sa As Single = Math.Sin(a)
        Dim ca As Single = Math.Cos(a)
        If (fnt Is Nothing) Then
            fnt = New Font("Arial", 18.75, FontStyle.Bold)
        End If
        ' s still carries the Far alignment from the last creabitmap run, so these readouts end at
        ' ox + 35.
        g.DrawString(m_value, fnt, Brushes.Red, ox + 35, 62, s)
        g.DrawString(m_value1, fnt, Brushes.Red, ox + 35, 134, s)
        Dim pts(2) As Point
        Try
            ' The pivot is at (ox, 112) and the tip is 87 pixels out. The base is 5 pixels to each
            ' side, at right angles to the needle. At a = 0 the tip points straight down, at -π/2
            ' it points left, and at -π it points up.
            pts(0).X = ox - ca * 5
            pts(0).Y = 112 + sa * 5
            pts(1).X = ox + sa * 87
            pts(1).Y = 112 + ca * 87
            pts(2).X = ox + ca * 5
            pts(2).Y = 112 - sa * 5
            g.FillPolygon(Brushes.Green, pts)
        Catch ex As Exception

        End Try
        g.Dispose()
        ' The old frame is disposed only after the new one is assigned, so the control never holds
        ' a disposed image.
        Dim old As Image = Me.BackgroundImage
        Me.BackgroundImage = b
        If old IsNot Nothing Then old.Dispose()
    End Sub
    Private Sub creabitmap()
        ' The face bitmap is sized once; later calls only repaint it.
        If bmp Is Nothing Then
            bmp = New Bitmap(Me.Width, Me.Height)
        End If
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.Clear(Color.LightGray)
        Dim res As New Resources.ResourceManager(GetType(reloj))
        Dim back As Bitmap = CType(res.GetObject("$this.BackgroundImage"), Bitmap)
        g.DrawImage(back, 0, 0)
        Dim fnt As New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
        g.DrawString(m_caption, fnt, Brushes.Black, 22, 8)
        s.Alignment = StringAlignment.Center
        ' For Max 500 the labels read 300 at the top, 100 lower left, 200 upper left, 400 upper
        ' right and 500 lower right.
        g.DrawString(m_max / 5 * 3, fnt, Brushes.Black, ox, 6, s)
        s.Alignment = StringAlignment.Far
        g.DrawString(m_max / 5 * 1, fnt, Brushes.Black, ox - 80, 160, s)

        g.DrawString(m_max / 5 * 2, fnt, Brushes.Black, ox - 80, 56, s)
        ' No StringFormat is passed here, so the right-hand labels start at ox + 80 instead of
        ' ending there.
        g.DrawString(m_max / 5 * 4, fnt, Brushes.Black, ox + 80, 56)
        g.DrawString(m_max / 5 * 5, fnt, Brushes.Black, ox + 80, 160)
        g.DrawString(m_texto0, fnt, Brushes.Black, ox - 40, 46)
        g.DrawString(m_texto1, fnt, Brushes.Black, ox - 40, 118)
        g.Dispose() : fnt.Dispose() : back.Dispose()
    End Sub

    Private Sub reloj_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Defaults only for what the host has not set.
        If m_max = 0 Then m_max = 500
        ' The integer 0 is stored as the string "0".
        If m_value Is Nothing Then m_value = 0
        If m_texto0 Is Nothing Then m_texto0 = "RPM"
        If m_texto1 Is Nothing Then m_texto1 = "Force"
    End Sub

End Class
