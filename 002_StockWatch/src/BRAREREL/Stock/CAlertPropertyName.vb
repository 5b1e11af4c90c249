Namespace BRAREREL.Stock
Public Enum PropertyName
    PropertyPrice
    PropertyVolume
    PropertyHigh
    PropertyLow
End Enum

''' <summary>
''' The property names printed and parsed by this class are those of the Edit Alerts list:
''' "Price", "Volume", "High" and "Low".
''' </summary>
Public Class CAlertPropertyName
    Private m_Value As PropertyName

    Public Sub New(ByVal Value As PropertyName)
        m_Value = Value
    End Sub

    Public Property Value() As PropertyName
        Get
            Value = m_Value
        End Get
        Set(ByVal Value As PropertyName)
            m_Value = Value
        End Set
    End Property

    Public Overloads Overrides Function ToString() As String
        Select Case m_Value
            Case PropertyName.PropertyPrice
                Return "Price"
            Case PropertyName.PropertyVolume
                Return "Volume"
            Case PropertyName.PropertyHigh
                Return "High"
            Case PropertyName.PropertyLow
                Return "Low"
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Matching ignores case, and any other text leaves the current property unchanged.
    ''' </summary>
    Public Sub Parse(ByVal Value As String)
        Select Case Value.ToLower
            Case "price"
                m_Value = PropertyName.PropertyPrice
            Case "volume"
                m_Value = PropertyName.PropertyVolume
            Case "high"
                m_Value = PropertyName.PropertyHigh
            Case "low"
                m_Value = PropertyName.PropertyLow
        End Select
    End Sub
End Class
End Namespace
