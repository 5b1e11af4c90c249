' Holds one price alert: which stock figure to watch, how to compare it, whether it is measured in
' points or as a percent change, and the threshold. GetAlert reads the figure from a CStock,
' compares it and returns a sentence describing the outcome. A met condition stays latched until
' ClearAlert runs or GetAlert is called while gEditAlerts is True. Load and Store read and write
' the same fixed binary layout, so their field order must stay in step.
Namespace BRAREREL.Stock
Public Class CAlert
    Implements IStorable
    ''' <summary>
    ''' These wrappers are created in New, and Load assigns into them, so Load needs an already
    ''' constructed instance.
    ''' </summary>
    Private m_PropertyName As CAlertPropertyName
    Private m_Operator As CAlertOperator
    Private m_Measure As CAlertMeasure

    Private m_Value As Double
    ''' <summary>
    ''' Reference value that percent changes are measured from; the constructor defaults it to 1.
    ''' </summary>
    Private m_PercentValue As Double
    ''' <summary>
    ''' Latched result: once True, GetAlert no longer re-evaluates the condition.
    ''' </summary>
    Private m_AlertSet As Boolean = False

    ''' <summary>
    ''' Re-arms the alert so the next GetAlert call compares again.
    ''' </summary>
    Public Sub ClearAlert()
        m_AlertSet = False
    End Sub

    Public ReadOnly Property AlertSet() As Boolean
        Get
            AlertSet = m_AlertSet
        End Get
    End Property

    Public ReadOnly Property PropName() As CAlertPropertyName
        Get
            Return m_PropertyName
        End Get
    End Property

    Public ReadOnly Property [Operator]() As CAlertOperator
        Get
            Return m_Operator
        End Get
    End Property

    Public ReadOnly Property Measure() As CAlertMeasure
        Get
            Return m_Measure
        End Get
    End Property

    Public Property Value() As Double
        Get
            Value = m_Value
        End Get
        Set(ByVal Value As Double)
            m_Value = Value
        End Set
    End Property

    Public Property PercentValue() As Double
        Get
            Return m_PercentValue
        End Get
        Set(ByVal Value As Double)
            m_PercentValue = Value
        End Set
    End Property

    Public Sub New(ByVal aPropertyName As PropertyName, ByVal aOperator As AlertOperator, ByVal aMeasure As Measure, ByVal aValue As Double, Optional ByVal aPercentValue As Double = 1)
        m_PropertyName = New CAlertPropertyName(aPropertyName)
        m_Operator = New CAlertOperator(aOperator)
        m_Measure = New CAlertMeasure(aMeasure)
        m_Value = aValue
        m_PercentValue = aPercentValue
    End Sub

    ''' <summary>
    ''' Returns a readable status sentence and updates the latch as a side effect; returns an empty
    ''' string in edit mode.
    ''' </summary>
    Public Function GetAlert(ByVal Stock As CStock) As String
        Dim st As String
        Dim cmpValue As Double

        ' While alerts are being edited, the latch is cleared and nothing is reported.
        If gEditAlerts = True Then
            m_AlertSet = False
            Return String.Empty
        Else

            ' get the value of the property
            Select Case m_PropertyName.Value
                Case PropertyName.PropertyHigh
                    cmpValue = Stock.High
                Case PropertyName.PropertyLow
                    cmpValue = Stock.Low
                Case PropertyName.PropertyPrice
                    cmpValue = Stock.Price
                Case PropertyName.PropertyVolume
                    cmpValue = Stock.Volume
            End Select

            'convert the valuse into points or percents
            Select Case m_Measure.Value
                Case StockWatch.BRAREREL.Stock.Measure.Percents
                    ' This is the absolute percent distance from the reference, so it has no sign.
                    ' For example, reference 50 and price 55 give 5 / 50 * 100 = 10; a price of 45
                    ' also gives 10. A reference of 0 yields Infinity or NaN under Double
                    ' division.
                    cmpValue = Math.Abs(cmpValue - m_PercentValue) / m_PercentValue * 100
                Case StockWatch.BRAREREL.Stock.Measure.Points
                    ' In points, the raw figure is compared directly with m_Value.
                    cmpValue = cmpValue
            End Select

            ' Skipping the comparison once the latch is set keeps the alert on even if the figure
            ' later moves back.
            If m_AlertSet = False Then


                Select Case m_Operator.Value
                    Case AlertOperator.ValueLower
                        m_AlertSet = cmpValue < m_Value
                    Case AlertOperator.ValueLowerOrEquals
                        m_AlertSet = cmpValue <= m_Value
                    Case AlertOperator.ValueEquals
                        ' This is an exact Double comparison, so a computed percent rarely meets
                        ' Equals exactly.
                        m_AlertSet = cmpValue = m_Value
                    Case AlertOperator.ValueGreaterOrEquals
                        m_AlertSet = cmpValue >= m_Value
                    Case AlertOperator.ValueGreater
                        m_AlertSet = cmpValue > m_Value
                End Select
            End If

            ' build the string to be returned
            st = m_PropertyName.ToString() & IIf(m_Measure.Value = StockWatch.BRAREREL.Stock.Measure.Percents, " change", "")
            st = st & IIf((m_AlertSet), " is ", " is NOT ")
            Select Case m_Operator.Value
                Case AlertOperator.ValueEquals
                    st &= "equals to " & m_Value.ToString("g") & " " & m_Measure.ToString()
                Case AlertOperator.ValueLower, AlertOperator.ValueGreater
                    st &= m_Operator.ToString() & " than " & m_Value.ToString("g") & " " & m_Measure.ToString()
                Case AlertOperator.ValueGreaterOrEquals
                    st &= "greater than " & m_Value.ToString("g") & " " & m_Measure.ToString() & " or" & IIf((m_AlertSet), " is ", " is NOT ") & "equal to it"
                Case AlertOperator.ValueLowerOrEquals
                    st &= "lower than " & m_Value.ToString("g") & " " & m_Measure.ToString() & " or" & IIf((m_AlertSet), " is ", " is NOT ") & "equal to it"
            End Select
            Return st
        End If
    End Function

    ''' <summary>
    ''' Reads three Int16 codes (property, operator, measure), then two Doubles (Value,
    ''' PercentValue). A code with no matching case leaves that field unchanged.
    ''' </summary>
    Public Sub Load(ByVal s As System.IO.Stream) Implements IStorable.Load
        Dim st As System.IO.BinaryReader
        Try
            st = New System.IO.BinaryReader(s)
            ' Property codes are 0, 2, 3 and 4; no property uses 1.
            Select Case st.ReadInt16
                Case 0
                    m_PropertyName.Value = PropertyName.PropertyPrice
                Case 2
                    m_PropertyName.Value = PropertyName.PropertyVolume
                Case 3
                    m_PropertyName.Value = PropertyName.PropertyHigh
                Case 4
                    m_PropertyName.Value = PropertyName.PropertyLow

            End Select

            Select Case st.ReadInt16
                Case 0
                    m_Operator.Value = AlertOperator.ValueLower
                Case 1
                    m_Operator.Value = AlertOperator.ValueLowerOrEquals
                Case 2
                    m_Operator.Value = AlertOperator.ValueEquals
                Case 3
                    m_Operator.Value = AlertOperator.ValueGreaterOrEquals
                Case 4
                    m_Operator.Value = AlertOperator.ValueGreater
            End Select

            Select Case st.ReadInt16
                Case 0
                    m_Measure.Value = StockWatch.BRAREREL.Stock.Measure.Points
                Case 1
                    m_Measure.Value = StockWatch.BRAREREL.Stock.Measure.Percents
            End Select

            m_Value = st.ReadDouble
            m_PercentValue = st.ReadDouble
        Catch ex As Exception

        Finally
            st = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Writes the layout that Load expects: three Int16 codes and then two Doubles, 22 bytes in
    ''' all.
    ''' </summary>
    Public Sub Store(ByVal s As System.IO.Stream) Implements IStorable.Store
        Dim st As System.IO.BinaryWriter
        Dim value As Short
        Try
            st = New System.IO.BinaryWriter(s)

            ' The local is reused for each code, so an unmatched value writes whatever code was
            ' set before it.
            Select Case m_PropertyName.Value
                Case PropertyName.PropertyPrice
                    value = 0
                Case PropertyName.PropertyVolume
                    value = 2
                Case PropertyName.PropertyHigh
                    value = 3
                Case PropertyName.PropertyLow
                    value = 4
            End Select
            st.Write(value)

            Select Case m_Operator.Value
                Case AlertOperator.ValueLower
                    value = 0
                Case AlertOperator.ValueLowerOrEquals
                    value = 1
                Case AlertOperator.ValueEquals
                    value = 2
                Case AlertOperator.ValueGreaterOrEquals
                    value = 3
                Case AlertOperator.ValueGreater
                    value = 4

            End Select
            st.Write(value)

            Select Case m_Measure.Value
                Case StockWatch.BRAREREL.Stock.Measure.Points
                    value = 0
                Case StockWatch.BRAREREL.Stock.Measure.Percents
                    value = 1


            End Select
            st.Write(value)

            ' Value is written before PercentValue, matching the order Load reads them in.
            st.Write(m_Value)
            st.Write(m_PercentValue)
        Catch ex As Exception
            Throw
        Finally
            st = Nothing
        End Try
    End Sub
End Class
End Namespace
