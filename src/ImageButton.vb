''' <summary>
''' Draws an image centred on a filled background, treating the image's top-left pixel colour as
''' transparent, and frames it with a black border. Mouse down and up set or clear the pushed flag
''' and force a repaint. When pushed, the fill turns light gray and the image shifts one pixel down
''' and right. Each paint goes into an offscreen bitmap that is kept between paints, then copied to
''' the screen in one call.
''' </summary>
Public Class ImageButton
    Inherits Control

    Private img As Drawing.Image
    Private bPushed As Boolean = False
    Private m_bmpOffscreen As Drawing.Bitmap

    Public Sub New()
        Size = New Size(21, 21)
    End Sub

    ''' <summary>
    ''' Copies the image into a temporary bitmap to read its top-left pixel, then disposes that
    ''' copy.
    ''' </summary>
    Private Function BackgroundImageColor(ByRef img As Drawing.Image) As Color
        Using btm As New Drawing.Bitmap(img)
            Return btm.GetPixel(0, 0)
        End Using
    End Function

    Private Sub ImageButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        bPushed = False
        Invalidate()
    End Sub

    Private Sub ImageButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        bPushed = True
        Invalidate()
    End Sub

    Private Sub ImageButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim backBrush As Brush
        Dim gr As Graphics

        ' The bitmap is created at the client size, and again whenever that size has changed.
        If m_bmpOffscreen Is Nothing OrElse m_bmpOffscreen.Size <> Me.ClientSize Then
            If m_bmpOffscreen IsNot Nothing Then m_bmpOffscreen.Dispose()
            m_bmpOffscreen = New Drawing.Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
        End If

        gr = Graphics.FromImage(m_bmpOffscreen)

        gr.Clear(MyBase.BackColor)

        If Not bPushed Then
            backBrush = New SolidBrush(Parent.BackColor)
        Else
            backBrush = New SolidBrush(Color.LightGray)
        End If
        gr.FillRectangle(backBrush, ClientRectangle)
        backBrush.Dispose()

        If img Is Nothing Then
            gr.Dispose()
            e.Graphics.DrawImage(m_bmpOffscreen, 0, 0)
            Exit Sub
        End If

        ' Worked example: a Width of 21 and an image 16 wide give 2.5, which CInt rounds to 2.
        Dim x As Integer = CInt((Width - img.Width) / 2)
        Dim y As Integer = CInt((Height - img.Height) / 2)
        Dim drawrect As Rectangle
        If Not bPushed Then
            drawrect = New Rectangle(x, y, img.Width, img.Height)
        Else
            drawrect = New Rectangle(x + 1, y + 1, img.Width, img.Height)
        End If

        Dim attr As New Imaging.ImageAttributes
        ' Using the same colour as both the low and high key makes only that exact colour
        ' transparent.
        attr.SetColorKey(BackgroundImageColor(img), BackgroundImageColor(img))

        gr.DrawImage(img, drawrect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, attr)
        attr.Dispose()
        Dim _rect As Rectangle = ClientRectangle
        ' Shrinking by one keeps the border's right and bottom edges inside the client area.
        _rect.Width -= 1
        _rect.Height -= 1
        gr.DrawRectangle(Pens.Black, _rect)
        gr.Dispose()

        e.Graphics.DrawImage(m_bmpOffscreen, 0, 0)

    End Sub

    Public Property Image() As Object
        Get
            Return img
        End Get
        Set(ByVal value As Object)
            img = CType(value, Drawing.Image)
        End Set
    End Property


End Class
