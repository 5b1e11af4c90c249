Namespace BRAREREL.Stock
Public Enum AlertOperator
    ValueLower
    ValueLowerOrEquals
    ValueEquals
    ValueGreaterOrEquals
    ValueGreater
End Enum

''' <summary>
''' The operator names printed and parsed by this class are those of the Edit Alerts list:
''' "lower", "lower or equals", "equals", "greater or equals" and "greater".
''' </summary>
Public Class CAlertOperator
    Private m_Value As AlertOperator

    Public Sub New(ByVal Value As AlertOperator)
        m_Value = Value
    End Sub

    Public Property Value() As AlertOperator
        Get
            Value = m_Value
        End Get
        Set(ByVal Value As AlertOperator)
            m_Value = Value
        End Set
    End Property

    Public Overloads Overrides Function ToString() As String
        Select Case m_Value
            Case AlertOperator.ValueLower
                Return "lower"
            Case AlertOperator.ValueLowerOrEquals
                Return "lower or equals"
            Case AlertOperator.ValueEquals
                Return "equals"
            Case AlertOperator.ValueGreaterOrEquals
                Return "greater or equals"
            Case AlertOperator.ValueGreater
                Return "greater"
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Matching ignores case, and any other text leaves the current operator unchanged.
    ''' </summary>
    Public Sub Parse(ByVal Value As String)
        Select Case Value.ToLower
            Case "lower"
                m_Value = AlertOperator.ValueLower
            Case "lower or equals"
                m_Value = AlertOperator.ValueLowerOrEquals
            Case "equals"
                m_Value = AlertOperator.ValueEquals
            Case "greater or equals"
                m_Value = AlertOperator.ValueGreaterOrEquals
            Case "greater"
                m_Value = AlertOperator.ValueGreater
        End Select
    End Sub
End Class
End Namespace
