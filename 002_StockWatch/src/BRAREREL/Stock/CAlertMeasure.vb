' Defines the two units an alert threshold can use, points or percents, and a wrapper that turns
' the unit into display text and back.
Namespace BRAREREL.Stock
Public Enum Measure
    Points
    Percents
End Enum

Public Class CAlertMeasure
    Private m_Value As Measure

    Public Sub New(ByVal Value As Measure)
        m_Value = Value
    End Sub

    Public Property Value() As Measure
        Get
            Value = m_Value
        End Get
        Set(ByVal Value As Measure)
            m_Value = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing for any value outside the two named members.
    ''' </summary>
    Public Overloads Overrides Function ToString() As String
        Select Case m_Value
            Case Measure.Percents
                Return "Percents"
            Case Measure.Points
                Return "Points"
        End Select
        Return Nothing

    End Function

    ''' <summary>
    ''' Matching ignores case. Text that matches neither name leaves the current value unchanged.
    ''' </summary>
    Public Sub Parse(ByVal Value As String)
        Dim sItem As String
        sItem = Value.ToLower
        If sItem = "percents" Then
            m_Value = Measure.Percents
        ElseIf sItem = "points" Then
            m_Value = Measure.Points
        End If
    End Sub
End Class
End Namespace
