' Builds small gradient strips pixel by pixel, which CNewsView draws as item date bands and
' delimiters. Each class makes a one-pixel-wide or one-pixel-tall bitmap in its constructor,
' exposes it through GetBitmap and disposes it in Dispose. Sizes of zero or less throw
' ArgumentOutOfRangeException before any bitmap exists, while an exception during filling is
' swallowed, leaving whatever was filled so far.
Option Strict On
Option Explicit On 

Imports System.Drawing.Drawing2D

Namespace BRAREREL.UI
''' <summary>
''' Vertical fade from StartColor at the top toward EndColor; the step is the difference over
''' Height, so the bottom row stops one step short of EndColor: red 0 to 100 over 4 rows gives 0,
''' 25, 50, 75.
''' </summary>
Public Class CVerticalGradientBitmap
    Implements IDisposable
    Private m_bitmap As Bitmap

    Public Sub New(ByVal Height As Integer, ByVal StartColor As Color, ByVal EndColor As Color)
        If Height <= 0 Then Throw New ArgumentOutOfRangeException("Height must be greater than zero")

        Dim r1 As Integer, g1 As Integer, b1 As Integer, r2 As Integer, g2 As Integer, b2 As Integer
        Dim i As Integer
        Dim stepR As Single, stepG As Single, stepB As Single
        Try
            m_bitmap = New Bitmap(1, Height)

            r1 = StartColor.R
            g1 = StartColor.G
            b1 = StartColor.B

            r2 = EndColor.R
            g2 = EndColor.G
            b2 = EndColor.B

            stepR = CSng((r2 - r1) / Height)
            stepG = CSng((g2 - g1) / Height)
            stepB = CSng((b2 - b1) / Height)

            For i = 0 To Height - 1
                ' FromArgb with three values makes each pixel fully opaque, whatever the alpha of
                ' the inputs.
                m_bitmap.SetPixel(0, i, Color.FromArgb(CInt(r1 + i * stepR), CInt(g1 + i * stepG), CInt(b1 + i * stepB)))
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property GetBitmap() As Bitmap
        Get
            Return m_bitmap
        End Get
    End Property

#Region " IDisposable Support "
    ''' <summary>
    ''' Disposing the wrapper also disposes the bitmap that GetBitmap handed out, so that bitmap
    ''' cannot be used afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_bitmap Is Nothing Then m_bitmap.Dispose()
        m_bitmap = Nothing
    End Sub
#End Region

End Class

''' <summary>
''' Same fade along X in a Width by 1 strip from StartColor at the left; the rightmost pixel is one
''' step short of EndColor.
''' </summary>
Public Class CHorizontalGradientBitmap
    Implements IDisposable
    Private m_bitmap As Bitmap

    Public Sub New(ByVal Width As Integer, ByVal StartColor As Color, ByVal EndColor As Color)
        If Width <= 0 Then Throw New ArgumentOutOfRangeException("Width must be greater than zero")

        Dim r1 As Integer, g1 As Integer, b1 As Integer, r2 As Integer, g2 As Integer, b2 As Integer
        Dim i As Integer
        Dim stepR As Single, stepG As Single, stepB As Single
        Try
            m_bitmap = New Bitmap(Width, 1)

            r1 = StartColor.R
            g1 = StartColor.G
            b1 = StartColor.B

            r2 = EndColor.R
            g2 = EndColor.G
            b2 = EndColor.B

            stepR = CSng((r2 - r1) / Width)
            stepG = CSng((g2 - g1) / Width)
            stepB = CSng((b2 - b1) / Width)

            For i = 0 To Width - 1
                m_bitmap.SetPixel(i, 0, Color.FromArgb(CInt(r1 + i * stepR), CInt(g1 + i * stepG), CInt(b1 + i * stepB)))
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property GetBitmap() As Bitmap
        Get
            Return m_bitmap
        End Get
    End Property

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_bitmap Is Nothing Then m_bitmap.Dispose()
        m_bitmap = Nothing
    End Sub
#End Region

End Class

''' <summary>
''' Symmetric fade with BorderColor on the top and bottom rows, moving toward CenterColor in the
''' middle, with the step taken over half the height.
''' </summary>
Public Class CVerticalDoubleGradientBitmap
    Implements IDisposable
    Private m_bitmap As Bitmap

    Public Sub New(ByVal Height As Integer, ByVal BorderColor As Color, ByVal CenterColor As Color)
        If Height <= 0 Then Throw New ArgumentOutOfRangeException("Height must be greater than zero")

        Dim r1 As Integer, g1 As Integer, b1 As Integer, r2 As Integer, g2 As Integer, b2 As Integer
        Dim i As Integer
        Dim stepR As Single, stepG As Single, stepB As Single
        Dim oColor As Color
        Try
            m_bitmap = New Bitmap(1, Height)

            r1 = BorderColor.R
            g1 = BorderColor.G
            b1 = BorderColor.B

            r2 = CenterColor.R
            g2 = CenterColor.G
            b2 = CenterColor.B

            ' Height 5 with red 0 to 100 gives a step of 40 and rows 0, 40, 80, 40, 0; height 4
            ' gives rows 0, 50, 50, 0.
            stepR = CSng((r2 - r1) / (Height / 2))
            stepG = CSng((g2 - g1) / (Height / 2))
            stepB = CSng((b2 - b1) / (Height / 2))

            ' Each pass writes row i from the top and row Height - i - 1 from the bottom. The passes
            ' stop at the middle, so no row goes past CenterColor.
            For i = 0 To (Height - 1) \ 2
                oColor = Color.FromArgb(CInt(r1 + i * stepR), CInt(g1 + i * stepG), CInt(b1 + i * stepB))
                m_bitmap.SetPixel(0, i, oColor)
                m_bitmap.SetPixel(0, Height - i - 1, oColor)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property GetBitmap() As Bitmap
        Get
            Return m_bitmap
        End Get
    End Property

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_bitmap Is Nothing Then m_bitmap.Dispose()
        m_bitmap = Nothing
    End Sub
#End Region

End Class
End Namespace
