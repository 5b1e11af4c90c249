' Draws one line of text inside a one-pixel border as a custom control, placed left, right or
' centered by the Align setting. Each paint renders into an off-screen bitmap sized to the control
' and copies it to the screen in one step, with the default background erase suppressed. The
' border pen and text brush are built once and rebuilt whenever the border color or fore color
' changes.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace BRAREREL.UI
    Public Class CTextBox
        Inherits System.Windows.Forms.Control

#Region "Local Data"
        ''' <summary>
        ''' Reused across paints and replaced only when the control's size changes.
        ''' </summary>
        Private m_buf As System.Drawing.Bitmap                        ' Memory bitmap 
        Private m_align As TextAlignment
        Private m_borderColor As Color = SystemColors.ControlDark
        Private m_brushFore As Brush
        Private m_penBorder As Pen
#End Region

#Region "Public Properties"
        Public Property BorderColor() As Color
            Get
                Return m_borderColor
            End Get
            Set(ByVal Value As Color)
                m_borderColor = Value
                ' The pen and the brush are made again; OnForeColorChanged does the same.
                CreateGdiObjects()
                Invalidate()
            End Set
        End Property

        Public Property Align() As TextAlignment
            Get
                Return Me.m_align
            End Get
            Set(ByVal Value As TextAlignment)
                Me.m_align = Value
                Me.Invalidate()
            End Set
        End Property
#End Region

#Region "Initialization"
        ''' <summary>
        ''' Disposes the old pen and brush before making new ones, so repeated color changes do not
        ''' pile up undisposed GDI objects.
        ''' </summary>
        Private Sub CreateGdiObjects()
            If Not m_penBorder Is Nothing Then m_penBorder.Dispose()
            If Not m_brushFore Is Nothing Then m_brushFore.Dispose()
            m_penBorder = New Pen(m_borderColor)
            m_brushFore = New SolidBrush(ForeColor)
        End Sub
#End Region

#Region "Data"
        Private Sub CreateMemoryBitmap(ByVal g As Graphics)
            If m_buf Is Nothing OrElse m_buf.Width <> Me.Width OrElse m_buf.Height <> Me.Height Then
                If Not m_buf Is Nothing Then m_buf.Dispose()
                m_buf = New System.Drawing.Bitmap(Me.Width, Me.Height)
            End If
        End Sub
#End Region

        Public Enum TextAlignment
            TextAlignLeft
            TextAlignRight
            TextAlignCenter
        End Enum

        Public Sub New()
            ' Set basic styles and initialize gdi objects
            ForeColor = SystemColors.WindowText
            BackColor = SystemColors.Window
            ' The pen and brush must exist before the first paint, since DrawTextBox uses both.
            CreateGdiObjects()
        End Sub

#Region "WM_PAINT"

        ' Inhibit default background painting
        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        End Sub

        ' Painting using double buffering
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            CreateMemoryBitmap(e.Graphics)
            ' DrawTextBox clears the bitmap to BackColor, so skipping the background erase loses
            ' nothing and avoids flicker between the erase and the draw.
            Dim g As Graphics = Graphics.FromImage(m_buf)
            DrawTextBox(g)
            e.Graphics.DrawImage(m_buf, 0, 0)
            ' Only the Graphics is released; the bitmap is kept for the next paint.
            g.Dispose()
        End Sub

        Protected Overrides Sub OnForeColorChanged(ByVal e As EventArgs)
            MyBase.OnForeColorChanged(e)
            CreateGdiObjects()
            Invalidate()
        End Sub

        Private Sub DrawTextBox(ByVal g As Graphics)
            g.Clear(BackColor)
            g.DrawRectangle(m_penBorder, 0, 0, Me.Width - 1, Me.Height - 1)
            Dim szText As Size = g.MeasureString(Text, Font).ToSize
            Dim Offset As Single
            ' For a control 100 pixels wide and text 40 pixels wide: center gives (100 - 40 - 2) /
            ' 2 = 29, right gives 100 - 40 - 1 = 59, left gives 1. Text wider than the control
            ' gives a negative offset and is clipped at the bitmap edge.
            Select Case m_align
                Case TextAlignment.TextAlignCenter
                    Offset = (Width - szText.Width - 2) / 2
                Case TextAlignment.TextAlignRight
                    Offset = Width - szText.Width - 1
                Case TextAlignment.TextAlignLeft
                    Offset = 1
            End Select
            ' Vertical placement uses the same centering: a control 20 pixels high with text 14
            ' pixels high draws at (20 - 14 - 2) / 2 = 2.
            g.DrawString(Text, Font, m_brushFore, Offset, (Height - szText.Height - 2) / 2)
        End Sub

#End Region

    End Class
End Namespace
