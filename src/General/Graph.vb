Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace General

    ''' <summary>
    ''' The trend chart of frmTrend. It holds the samples (DataX/DataDate/... per sample and one
    ''' PointData per sensor with its readings DataY) and draws them on Graphics inside the area
    ''' Width x Height less the four margins. X values are the DataX units (OADate x 10^8 from the
    ''' first sample), Y values are readings x DataMagnification, each sensor on its own scale
    ''' MinY..MaxY. The caller sets Pen and Brush (colour, dash, width) before each Draw call.
    ''' </summary>
    Public Class Graph

        ''' <summary>
        ''' One sensor of the chart: its readings, its Y range and how its values are shown.
        ''' </summary>
        Public Class PointData
            ' Readings x DataMagnification, one per sample (event codes such as -101 x magnification too)
            Public DataY() As Double
            ' Readings before unit conversion
            Public DataY_org() As Single
            ' True when the reading is in the low range
            Public DataLo() As Boolean

            ' Y range, in readings x DataMagnification
            Public MinY As Integer
            Public MaxY As Integer
            Public DefMinY As Integer
            Public DefMaxY As Integer
            Public OldMinY As Integer
            Public OldMaxY As Integer

            Public Caption As String = ""
            Public Enable As Boolean
            ' Where the Y labels stand: > 0 their right edge from the left of the area, < 0 from
            ' the right of the area.
            Public PosX As Integer
            Public SensorNo As Integer

            Public Unit As String = ""
            Public Digit As Single
            Public Point As Integer
            Public FullScale As Single
            Public Ratio As Single
            Public LOFLAG As Single
            Public CHANGE As Single
            ' -101 = no factor
            Public FACTOR As Single
            Public FULL_H As Single
            Public DIGIT_H As Single
            Public POINT_H As Single
            Public FULL_L As Single
            Public DIGIT_L As Single
            Public POINT_L As Single
            Public UNIT_H As String = ""
            Public UNIT_L As String = ""
        End Class

        ''' <summary>
        ''' The sensors of the chart, in series order.
        ''' </summary>
        Public Class PointDataCollection
            Inherits System.Collections.CollectionBase

            Public Function Add(ByVal value As PointData) As Integer
                Return List.Add(value)
            End Function

            Default Public Property Item(ByVal index As Integer) As PointData
                Get
                    Return CType(List.Item(index), PointData)
                End Get
                Set(ByVal value As PointData)
                    List.Item(index) = value
                End Set
            End Property
        End Class

        ' Number of divisions of the Y graduation and of the X labels
        Private Const Y_DIVISION As Integer = 10
        Private Const X_DIVISION As Integer = 6

#Region "Data"
        Public PointDatas As New PointDataCollection
        Public DataDate() As Date
        Public DataX() As Integer
        Public DataType() As Integer
        Public DataSEQNO() As Long
        Public DataXLabel() As String
        Public DataMagnification As Integer = 1

        ''' <summary>
        ''' Upper bound of the sample arrays (inclusive); -1 with no samples.
        ''' </summary>
        Public ReadOnly Property DataUBound() As Integer
            Get
                If DataX Is Nothing Then Return -1
                Return DataX.GetUpperBound(0)
            End Get
        End Property
#End Region

#Region "X range and zoom"
        Public MinX As Integer
        Public MaxX As Integer
        Public DefMinX As Integer
        Public DefMaxX As Integer
        Public OldMinX As Integer
        Public OldMaxX As Integer
        Public OldValX As Integer
        Public OldValY As Integer
#End Region

#Region "Surface and style"
        Public MarginLeft As Integer
        Public MarginRight As Integer
        Public MarginTop As Integer
        Public MarginBottom As Integer
        Public Width As Integer
        Public Height As Integer

        Public Graphics As Graphics
        Public Pen As New Pen(Color.Black)
        Public Brush As New SolidBrush(Color.Black)
        Public Font As Font = New Font(FontFamily.GenericSansSerif, 8)
        Public StrFormatYLabel As New StringFormat
#End Region

        Public Sub New()

        End Sub

#Region "Coordinates"
        Private ReadOnly Property PlotWidth() As Integer
            Get
                Return Math.Max(1, Width - MarginLeft - MarginRight)
            End Get
        End Property

        Private ReadOnly Property PlotHeight() As Integer
            Get
                Return Math.Max(1, Height - MarginTop - MarginBottom)
            End Get
        End Property

        Private Function ToScreenX(ByVal x As Double) As Single
            Dim range As Double = MaxX - MinX
            If range = 0 Then range = 1
            Return CSng(MarginLeft + (x - MinX) * PlotWidth / range)
        End Function

        Private Function ToScreenY(ByVal y As Double, ByVal p As PointData) As Single
            Dim range As Double = p.MaxY - p.MinY
            If range = 0 Then range = 1
            Return CSng(MarginTop + PlotHeight - (y - p.MinY) * PlotHeight / range)
        End Function

        '---------------------------------------------------
        ' Purpose: Screen point to graph coordinates
        '
        ' Accepts: p: point on the drawing surface
        '          series: the sensor whose Y scale is used
        '
        ' Returns: X in DataX units, Y in readings x DataMagnification
        '---------------------------------------------------
        Public Function TranslatePoint(ByVal p As Point, ByVal series As Integer) As Point
            Dim ret As Point
            Dim pd As PointData = PointDatas(series)
            ret.X = CInt(MinX + CDbl(p.X - MarginLeft) * (MaxX - MinX) / PlotWidth)
            ret.Y = CInt(pd.MinY + CDbl(MarginTop + PlotHeight - p.Y) * (pd.MaxY - pd.MinY) / PlotHeight)
            Return ret
        End Function
#End Region

#Region "Drawing"
        ''' <summary>
        ''' Horizontal lines across the plot at each Y division.
        ''' </summary>
        Public Sub DrawGraphYGraduation()
            For i As Integer = 1 To Y_DIVISION - 1
                Dim y As Single = MarginTop + CSng(PlotHeight * i / Y_DIVISION)
                Graphics.DrawLine(Pen, MarginLeft, y, MarginLeft + PlotWidth, y)
            Next
        End Sub

        ''' <summary>
        ''' The values of one sensor's Y scale at each division, with its unit on top, in the column
        ''' PosX gives.
        ''' </summary>
        Public Sub DrawGraphYLabel(ByVal series As Integer)
            Dim p As PointData = PointDatas(series)
            Dim labelWidth As Single = 45
            Dim rightEdge As Single
            If p.PosX >= 0 Then
                rightEdge = p.PosX
            Else
                rightEdge = Width + p.PosX
            End If
            Dim mag As Double = IIf(DataMagnification = 0, 1, DataMagnification)
            Dim fmt As String = "0"
            If p.Point > 0 Then fmt = "0." & New String("0"c, p.Point)
            Dim fh As Single = Font.GetHeight(Graphics)

            For i As Integer = 0 To Y_DIVISION
                Dim value As Double = p.MinY + (p.MaxY - p.MinY) * i / Y_DIVISION
                Dim y As Single = ToScreenY(value, p)
                Dim rect As New RectangleF(rightEdge - labelWidth, y - fh / 2, labelWidth, fh)
                Graphics.DrawString(Format(value / mag, fmt), Font, Brush, rect, StrFormatYLabel)
            Next
            Dim unitRect As New RectangleF(rightEdge - labelWidth, MarginTop - fh * 2, labelWidth, fh)
            Graphics.DrawString(p.Unit, Font, Brush, unitRect, StrFormatYLabel)
        End Sub

        ''' <summary>
        ''' Vertical lines at each X division with the time of day under the plot.
        ''' </summary>
        Public Sub DrawGraphXLabel()
            Dim fh As Single = Font.GetHeight(Graphics)
            Dim sf As New StringFormat
            sf.Alignment = StringAlignment.Center
            For i As Integer = 0 To X_DIVISION
                Dim xValue As Double = MinX + CDbl(MaxX - MinX) * i / X_DIVISION
                Dim x As Single = ToScreenX(xValue)
                If i > 0 And i < X_DIVISION Then
                    Graphics.DrawLine(Pen, x, MarginTop, x, MarginTop + PlotHeight)
                End If
                Dim label As String = ""
                If Not DataDate Is Nothing AndAlso DataDate.Length > 0 Then
                    ' DataX is the OADate distance from the first sample times 10^8.
                    label = Format(DataDate(0).AddDays(xValue / 10 ^ 8), "HH:mm:ss")
                End If
                Graphics.DrawString(label, Font, Brush, x, MarginTop + PlotHeight + 2, sf)
            Next
        End Sub

        ''' <summary>
        ''' The frame around the plot.
        ''' </summary>
        Public Sub DrawGraphFrameLine()
            Graphics.DrawRectangle(Pen, MarginLeft, MarginTop, PlotWidth, PlotHeight)
        End Sub

        ''' <summary>
        ''' The line of one sensor through its readings. Samples that are not plain readings
        ''' (DataType not 0) and codes of -100 and below (no value, fault, over range) break the line.
        ''' </summary>
        Public Sub DrawGraphLine(ByVal series As Integer)
            Dim p As PointData = PointDatas(series)
            If p.DataY Is Nothing Or DataX Is Nothing Then Exit Sub
            Dim mag As Double = IIf(DataMagnification = 0, 1, DataMagnification)
            Dim last As Integer = Math.Min(DataUBound, p.DataY.GetUpperBound(0))
            Dim havePrev As Boolean = False
            Dim prev As PointF

            Dim oldClip As Region = Graphics.Clip
            Graphics.SetClip(New Rectangle(MarginLeft, MarginTop, PlotWidth + 1, PlotHeight + 1))
            Try
                For i As Integer = 0 To last
                    Dim isReading As Boolean = (DataType Is Nothing OrElse i > DataType.GetUpperBound(0) OrElse DataType(i) = 0) _
                                               AndAlso p.DataY(i) / mag > -100
                    If Not isReading Then
                        havePrev = False
                        Continue For
                    End If
                    Dim pt As New PointF(ToScreenX(DataX(i)), ToScreenY(p.DataY(i), p))
                    If havePrev Then
                        Graphics.DrawLine(Pen, prev, pt)
                    End If
                    prev = pt
                    havePrev = True
                Next
            Finally
                Graphics.Clip = oldClip
            End Try
        End Sub

        ''' <summary>
        ''' A title line above the plot.
        ''' </summary>
        Public Sub DrawGraphHeader(ByVal text As String)
            Dim fh As Single = Font.GetHeight(Graphics)
            Graphics.DrawString(text, Font, Brush, MarginLeft, MarginTop - fh * 3)
        End Sub

        ''' <summary>
        ''' A line under the X labels.
        ''' </summary>
        Public Sub DrawGraphFooter(ByVal text As String)
            Dim fh As Single = Font.GetHeight(Graphics)
            Graphics.DrawString(text, Font, Brush, MarginLeft, MarginTop + PlotHeight + fh + 4)
        End Sub

        ''' <summary>
        ''' A vertical line at x (DataX units) across the plot.
        ''' </summary>
        Public Sub DrawCursor(ByVal x As Integer)
            If x < MinX Or x > MaxX Then Exit Sub
            Dim sx As Single = ToScreenX(x)
            Graphics.DrawLine(Pen, sx, MarginTop, sx, MarginTop + PlotHeight)
        End Sub

        '---------------------------------------------------
        ' Purpose: Mark an event at x with a small triangle at the top of the plot and its text
        '
        ' Accepts: x: position in DataX units
        '          markSize: half width of the triangle
        '          textOffset: gap between the triangle and the text
        '          label: the text
        '          row: text line under the first one (0 = first)
        '
        ' Returns: None
        '---------------------------------------------------
        Public Sub DrawEvent(ByVal x As Integer, ByVal markSize As Integer, ByVal textOffset As Integer, ByVal label As String, ByVal row As Integer)
            If x < MinX Or x > MaxX Then Exit Sub
            Dim sx As Single = ToScreenX(x)
            Dim top As Single = MarginTop
            Dim tri() As PointF = {New PointF(sx - markSize, top), New PointF(sx + markSize, top), New PointF(sx, top + markSize * 2)}
            Graphics.FillPolygon(Brush, tri)
            Dim fh As Single = Font.GetHeight(Graphics)
            Graphics.DrawString(label, Font, Brush, sx + textOffset, top + markSize * 2 + row * fh)
        End Sub
#End Region

    End Class

End Namespace
