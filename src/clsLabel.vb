''' <summary>
''' A control that paints its own optional border and its text, building a font from the stored
''' name, size and style on every paint. The properties only store values, which the Paint handler
''' reads when it draws. After drawing and disposing its pen, brush and font, the handler raises
''' labelPaint, and Click is forwarded as labelClick.
''' </summary>
Public Class clsLabel

    Inherits Control

    ''' <summary>
    ''' Raised after the border and text are drawn, with the original Paint arguments, so handlers
    ''' can draw on top.
    ''' </summary>
    Public Event labelPaint(ByVal sender As Object, ByVal e As EventArgs)
    Public Event labelClick(ByVal sender As Object, ByVal e As EventArgs)

    Private bStyle As BorderStyle = BorderStyle.None
    Private txtAlignment As Drawing.ContentAlignment = Drawing.ContentAlignment.TopLeft

    Private fntName As String = "Tahoma"
    Private fntSize As Integer = 10
    Private fntStyle As Drawing.FontStyle = Drawing.FontStyle.Regular

    ''' <summary>
    ''' Like the other properties here, the setter only stores the field and requests no repaint, so
    ''' a change shows at the next Paint.
    ''' </summary>
    Public Property FontStyle() As Drawing.FontStyle
        Get
            Return fntStyle
        End Get
        Set(ByVal Value As Drawing.FontStyle)
            fntStyle = Value
        End Set
    End Property

    Public Property FontName() As String
        Get
            Return fntName
        End Get
        Set(ByVal Value As String)
            fntName = Value
        End Set
    End Property

    Public Property FontSize() As Integer
        Get
            Return fntSize
        End Get
        Set(ByVal Value As Integer)
            fntSize = Value
        End Set
    End Property

    Public Property BorderStyle() As BorderStyle
        Get
            Return bStyle
        End Get
        Set(ByVal Value As BorderStyle)
            bStyle = Value
        End Set
    End Property

    Public Property TextAlignment() As Drawing.ContentAlignment
        Get
            Return txtAlignment
        End Get
        Set(ByVal Value As Drawing.ContentAlignment)
            txtAlignment = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Private Sub clsLabelPaint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint

        Dim g As Drawing.Graphics = e.Graphics
        Dim p As New Drawing.Pen(Drawing.Color.Black)
        Dim b As New Drawing.SolidBrush(ForeColor)
        Dim f As New Drawing.Font(fntName, fntSize, fntStyle)

        ' Both styles subtract 1 so the right and bottom lines fall inside the control.
        If BorderStyle = BorderStyle.FixedSingle Then
            g.DrawRectangle(p, 0, 0, Width - 1, Height - 1)
        ElseIf BorderStyle = BorderStyle.Fixed3D Then
            ' Fixed3D draws the same flat black rectangle, sized from ClientSize rather than Width
            ' and Height.
            g.DrawRectangle(p, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1)
        End If

        ' The measured size positions the text: Width 100 and text width 40 give x = 30 for
        ' TopCenter and x = 58 for TopRight.
        Dim size As Drawing.SizeF = g.MeasureString(Text, f)

        ' Only the three Top alignments draw text, and all of them centre it vertically; any other
        ' alignment paints the border with no text.
        Select Case txtAlignment
            Case Drawing.ContentAlignment.TopCenter
                g.DrawString(Text, f, b, (Width - size.Width) / 2, (Height - size.Height) / 2)
            Case Drawing.ContentAlignment.TopLeft
                g.DrawString(Text, f, b, 2, (Height - size.Height) / 2)
            Case Drawing.ContentAlignment.TopRight
                g.DrawString(Text, f, b, Width - size.Width - 2, (Height - size.Height) / 2)
        End Select

        p.Dispose()
        b.Dispose()
        f.Dispose()

        RaiseEvent labelPaint(sender, e)

    End Sub

    Private Sub clsLabelClick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
        RaiseEvent labelClick(sender, e)
    End Sub

End Class
