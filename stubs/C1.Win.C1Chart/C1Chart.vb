' Stand-in for ComponentOne's C1Chart (assembly C1.Win.C1Chart), which no package registry here
' serves. Not the real library: only the members StockWatch calls (frmMain, CStockView), worked out
' from those callers. It draws the first series as a line between the Y axis' Min and Max, with the
' X axis' value labels and the header; the other settings are kept and not drawn.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Namespace C1.Win.C1Chart

#Region "Enums"
Public Enum CompassEnum
    North
End Enum
Public Enum BorderStyleEnum
    None
    Inset
End Enum
Public Enum AnnotationMethodEnum
    Values
    ValueLabels
End Enum
Public Enum LinePatternEnum
    Solid
    Dot
End Enum
#End Region

#Region "Styles and titles"
Public Class ChartBorder
    Public Property BorderStyle As BorderStyleEnum
    Public Property Thickness As Integer
End Class

''' <summary>Colors and font; an empty color or no font falls back to the control's own.</summary>
Public Class ChartStyle
    Public Property BackColor As Color
    Public Property ForeColor As Color
    Public Property Font As Font
    Public ReadOnly Property Border As New ChartBorder
End Class

''' <summary>The header, footer or legend.</summary>
Public Class Title
    Public Property Visible As Boolean = True
    Public Property Text As String
    Public Property Compass As CompassEnum
    Public ReadOnly Property Style As New ChartStyle
End Class
#End Region

#Region "Data"
''' <summary>A series' X or Y values.</summary>
Public Class ChartDataArray
    Private m_chart As Control
    Friend m_values As Double() = New Double() {}
    Friend Sub New(ByVal chart As Control)
        m_chart = chart
    End Sub
    Public Property Length() As Integer
        Get
            Return m_values.Length
        End Get
        Set(ByVal Value As Integer)
            ReDim Preserve m_values(Value - 1)
        End Set
    End Property
    ''' <summary>Takes the values of an array of numbers; the chart is drawn again.</summary>
    Public Sub CopyDataIn(ByVal data As Array)
        ReDim m_values(data.Length - 1)
        For i As Integer = 0 To data.Length - 1
            m_values(i) = Convert.ToDouble(data.GetValue(i))
        Next
        m_chart.Invalidate()
    End Sub
End Class

Public Class LineStyle
    Public Property Color As Color = Color.Black
    Public Property Thickness As Integer = 1
End Class

Public Class SymbolStyle
    Public Property Size As Integer
End Class

Public Class ChartDataSeries
    Friend Sub New(ByVal chart As Control)
        X = New ChartDataArray(chart)
        Y = New ChartDataArray(chart)
    End Sub
    Public ReadOnly Property X As ChartDataArray
    Public ReadOnly Property Y As ChartDataArray
    Public ReadOnly Property LineStyle As New LineStyle
    Public ReadOnly Property SymbolStyle As New SymbolStyle
End Class

Public Class ChartDataSeriesCollection
    Private m_chart As Control
    Friend m_list As New List(Of ChartDataSeries)
    Friend Sub New(ByVal chart As Control)
        m_chart = chart
    End Sub
    Public Function AddNewSeries() As ChartDataSeries
        m_list.Add(New ChartDataSeries(m_chart))
        Return m_list(m_list.Count - 1)
    End Function
    Default Public ReadOnly Property Item(ByVal index As Integer) As ChartDataSeries
        Get
            Return m_list(index)
        End Get
    End Property
End Class

Public Class ChartData
    Friend Sub New(ByVal chart As Control)
        SeriesList = New ChartDataSeriesCollection(chart)
    End Sub
    ''' <summary>A Y value equal to Hole is missing: the line breaks there.</summary>
    Public Property Hole As Double = Double.NaN
    Public ReadOnly Property SeriesList As ChartDataSeriesCollection
End Class

Public Class ChartGroup
    Friend Sub New(ByVal chart As Control)
        ChartData = New ChartData(chart)
    End Sub
    Public ReadOnly Property ChartData As ChartData
End Class

Public Class ChartGroups
    Friend Sub New(ByVal chart As Control)
        Group0 = New ChartGroup(chart)
    End Sub
    Public ReadOnly Property Group0 As ChartGroup
End Class
#End Region

#Region "Area and axes"
Public Class ChartGridStyle
    Public Property Color As Color
    Public Property Visible As Boolean
    Public Property Pattern As LinePatternEnum
End Class

''' <summary>Text shown at a value of the X axis.</summary>
Public Class ValueLabelsCollection
    Private m_chart As Control
    Friend m_labels As New List(Of KeyValuePair(Of Double, String))
    Friend Sub New(ByVal chart As Control)
        m_chart = chart
    End Sub
    Public Sub Clear()
        m_labels.Clear()
        m_chart.Invalidate()
    End Sub
    Public Sub Add(ByVal value As Double, ByVal text As String)
        m_labels.Add(New KeyValuePair(Of Double, String)(value, text))
        m_chart.Invalidate()
    End Sub
End Class

''' <summary>An axis; Min and Max (when Max is above Min) bound the Y values drawn.</summary>
Public Class Axis
    Friend Sub New(ByVal chart As Control)
        ValueLabels = New ValueLabelsCollection(chart)
    End Sub
    Public Property Visible As Boolean = True
    Public Property Font As Font
    Public Property ForeColor As Color
    Public Property Thickness As Integer
    Public Property AnnoMethod As AnnotationMethodEnum
    Public Property Min As Double
    Public Property Max As Double
    Public ReadOnly Property GridMajor As New ChartGridStyle
    Public ReadOnly Property GridMinor As New ChartGridStyle
    Public ReadOnly Property ValueLabels As ValueLabelsCollection
End Class

Public Class PlotArea
    Public Property BackColor As Color
    Public Property Boxed As Boolean
End Class

Public Class ChartArea
    Friend Sub New(ByVal chart As Control)
        AxisX = New Axis(chart)
        AxisY = New Axis(chart)
    End Sub
    Public ReadOnly Property PlotArea As New PlotArea
    Public ReadOnly Property AxisX As Axis
    Public ReadOnly Property AxisY As Axis
End Class
#End Region

''' <summary>
''' The chart control: the header (while visible) at the top, the plot below it with the Y range
''' at its left and the X value labels under it.
''' </summary>
Public Class C1Chart
    Inherits Control

    Public Sub New()
        ChartGroups = New ChartGroups(Me)
        ChartArea = New ChartArea(Me)
        SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or _
            ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
    End Sub

#Region "Properties"
    Public ReadOnly Property Header As New Title
    Public ReadOnly Property Footer As New Title
    Public ReadOnly Property Legend As New Title
    Public ReadOnly Property Style As New ChartStyle
    Public ReadOnly Property ChartGroups As ChartGroups
    Public ReadOnly Property ChartArea As ChartArea
    Public Property PropBag As String
    Public Property SupportInfo As String
#End Region

#Region "Painting"
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim fore As Color = If(Style.ForeColor.IsEmpty, ForeColor, Style.ForeColor)
        Dim font As Font = If(Style.Font, Me.Font)
        g.Clear(If(Style.BackColor.IsEmpty, BackColor, Style.BackColor))
        Dim area As Rectangle = ClientRectangle
        area.Inflate(-2, -2)

        If Header.Visible AndAlso Header.Text <> "" Then
            Dim headerFont As Font = If(Header.Style.Font, font)
            Dim size As SizeF = g.MeasureString(Header.Text, headerFont)
            Using brush As New SolidBrush(If(Header.Style.ForeColor.IsEmpty, fore, Header.Style.ForeColor))
                g.DrawString(Header.Text, headerFont, brush, area.X + (area.Width - size.Width) / 2, area.Y)
            End Using
            area.Y += CInt(size.Height)
            area.Height -= CInt(size.Height)
        End If

        Dim axisX As Axis = ChartArea.AxisX
        Dim axisY As Axis = ChartArea.AxisY
        Dim xFont As Font = If(axisX.Font, font)
        Dim yFont As Font = If(axisY.Font, font)
        Dim labelHeight As Integer = CInt(g.MeasureString("0", xFont).Height)
        Dim yWidth As Integer = CInt(Math.Max(g.MeasureString(axisY.Max.ToString("n"), yFont).Width, g.MeasureString(axisY.Min.ToString("n"), yFont).Width))
        Dim plot As New Rectangle(area.X + yWidth, area.Y + labelHeight \ 2, area.Width - yWidth - 8, area.Height - labelHeight * 3 \ 2)
        If plot.Width <= 0 OrElse plot.Height <= 0 Then Return

        Using brush As New SolidBrush(If(ChartArea.PlotArea.BackColor.IsEmpty, BackColor, ChartArea.PlotArea.BackColor))
            g.FillRectangle(brush, plot)
        End Using
        Using pen As New Pen(fore), brush As New SolidBrush(fore)
            If ChartArea.PlotArea.Boxed Then g.DrawRectangle(pen, plot)
            ' The Y labels are drawn even when AxisY.Visible is False, and the X labels even when
            ' AxisX.Visible is False; C1Chart draws no annotations for an axis that is not
            ' visible.
            g.DrawString(axisY.Max.ToString("n"), yFont, brush, area.X, plot.Top - labelHeight \ 2)
            g.DrawString(axisY.Min.ToString("n"), yFont, brush, area.X, plot.Bottom - labelHeight \ 2)
        End Using

        If ChartGroups.Group0.ChartData.SeriesList.m_list.Count = 0 Then Return
        Dim series As ChartDataSeries = ChartGroups.Group0.ChartData.SeriesList(0)
        Dim xs As Double() = series.X.m_values
        Dim ys As Double() = series.Y.m_values
        Dim n As Integer = Math.Min(xs.Length, ys.Length)
        If n = 0 Then Return
        Dim minX As Double = xs(0)
        Dim maxX As Double = xs(0)
        For i As Integer = 1 To n - 1
            minX = Math.Min(minX, xs(i))
            maxX = Math.Max(maxX, xs(i))
        Next
        If maxX <= minX Then maxX = minX + 1
        ' Min and Max are taken as set and never worked out from the data. Left at their default
        ' 0, they give a Y range of 0 to 1. C1Chart sets them from the data while AutoMin and
        ' AutoMax are on.
        Dim minY As Double = axisY.Min
        Dim maxY As Double = axisY.Max
        If maxY <= minY Then maxY = minY + 1

        ' X labels under the plot, centred on their value.
        Using brush As New SolidBrush(If(axisX.ForeColor.IsEmpty, fore, axisX.ForeColor))
            ' AnnoMethod is never read. The ValueLabels collection is drawn whatever the method,
            ' and Values gives no numeric labels here. In C1Chart, Values labels the axis with
            ' numbers and only ValueLabels uses this collection.
            For Each label As KeyValuePair(Of Double, String) In axisX.ValueLabels.m_labels
                Dim x As Single = CSng(plot.Left + (label.Key - minX) / (maxX - minX) * plot.Width)
                g.DrawString(label.Value, xFont, brush, x - g.MeasureString(label.Value, xFont).Width / 2, plot.Bottom + 1)
            Next
        End Using

        ' The line, broken at holes and clipped to the plot.
        Dim hole As Double = ChartGroups.Group0.ChartData.Hole
        Dim clip As Region = g.Clip
        g.SetClip(plot)
        Using pen As New Pen(series.LineStyle.Color, series.LineStyle.Thickness)
            Dim last As PointF = PointF.Empty
            Dim haveLast As Boolean = False
            For i As Integer = 0 To n - 1
                If ys(i) = hole Then
                    haveLast = False
                    Continue For
                End If
                Dim pt As New PointF(CSng(plot.Left + (xs(i) - minX) / (maxX - minX) * plot.Width), _
                    CSng(plot.Bottom - (ys(i) - minY) / (maxY - minY) * plot.Height))
                If haveLast Then g.DrawLine(pen, last, pt)
                last = pt
                haveLast = True
            Next
        End Using
        g.Clip = clip
    End Sub
#End Region
End Class
End Namespace
