Namespace BRAREREL.UI
''' <summary>
''' A borderless button that paints its Image stretched over the whole control; Click comes from
''' Control.
''' </summary>
Public Class CColorButton
    Inherits System.Windows.Forms.Control
    Private m_Image As Image

    Public Property Image() As Image
        Get
            Return m_Image
        End Get
        Set(ByVal Value As Image)
            m_Image = Value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        e.Graphics.Clear(BackColor)
        If Not m_Image Is Nothing Then
            e.Graphics.DrawImage(m_Image, 0, 0, Width, Height)
        End If
    End Sub
End Class
End Namespace
