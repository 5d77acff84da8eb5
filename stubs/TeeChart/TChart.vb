' Stand-in for Steema TeeChart's TChart and Histogram series: the chart control. It paints its
' titles, the left and bottom axes and its histogram series, and exports the same drawing.

Namespace Steema.TeeChart

    Public Class TChart
        Inherits Control

        ' Space in pixels around the titles and the plot area.
        Private Const Gap As Integer = 8

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        Public ReadOnly Property Aspect As New Aspect
        Public ReadOnly Property Axes As New Axes(AddressOf Invalidate)
        Public ReadOnly Property Export As New ChartExport(Me)
        Public ReadOnly Property Footer As New Title(AddressOf Invalidate)
        Public ReadOnly Property Header As New Title(AddressOf Invalidate)
        Public ReadOnly Property Legend As New Legend(AddressOf Invalidate)
        Public ReadOnly Property Panel As New ChartPanel
        Public ReadOnly Property Printer As New Printer
        Public ReadOnly Property Series As New SeriesCollection(Me)
        Public ReadOnly Property SubFooter As New Title(AddressOf Invalidate)
        Public ReadOnly Property SubHeader As New Title(AddressOf Invalidate)
        Public ReadOnly Property Walls As New Walls
        Public ReadOnly Property Zoom As New Zoom

        ' The chart that series are created on: the control itself.
        Public ReadOnly Property Chart As TChart
            Get
                Return Me
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Draw(e.Graphics, ClientSize.Width, ClientSize.Height)
            MyBase.OnPaint(e)
        End Sub

        ' Draws the whole chart into a width x height area: the background, the header and
        ' sub-header at the top, the footer and sub-footer at the bottom, and between them the
        ' plot area with its grid, the visible series and the left and bottom axes.
        Friend Sub Draw(ByVal g As Graphics, ByVal width As Integer, ByVal height As Integer)
            g.Clear(BackColor)
            Dim top As Single = DrawTitle(g, Header, width, Gap, True)
            top = DrawTitle(g, SubHeader, width, top, True)
            Dim bottom As Single = DrawTitle(g, Footer, width, height - Gap, False)
            bottom = DrawTitle(g, SubFooter, width, bottom, False)

            Dim xs As New List(Of Double)
            Dim ys As New List(Of Double)
            For Each s As Styles.Histogram In VisibleSeries()
                For Each p As Styles.DataPoint In s.ReadPoints()
                    xs.Add(p.X)
                    ys.Add(p.Y)
                Next
            Next
            Axes.Bottom.SetRange(xs)
            Axes.Left.SetRange(ys)

            Dim bottomLabels As List(Of AxisLabelItem) = Axes.Bottom.LabelItems()
            Dim leftLabels As List(Of AxisLabelItem) = Axes.Left.LabelItems()
            Using bottomFont As Font = Axes.Bottom.Labels.Font.CreateFont(),
                  leftFont As Font = Axes.Left.Labels.Font.CreateFont()
                Dim leftWidth As Single = 0
                For Each item As AxisLabelItem In leftLabels
                    leftWidth = Math.Max(leftWidth, g.MeasureString(item.Text, leftFont).Width)
                Next
                Dim plotLeft As Single = Gap + leftWidth + Axes.Left.Ticks.Length + 2
                Dim plotTop As Single = top + leftFont.GetHeight(g) / 2
                Dim plotBottom As Single = bottom - bottomFont.GetHeight(g) - Axes.Bottom.Ticks.Length - 2
                Dim plot As New RectangleF(plotLeft, plotTop, width - 3 * Gap - plotLeft, plotBottom - plotTop)
                If plot.Width < 1 OrElse plot.Height < 1 Then Return
                Axes.Bottom.SetPixels(plot.Left, plot.Right)
                Axes.Left.SetPixels(plot.Bottom, plot.Top)

                bottomLabels = FitLabels(g, Axes.Bottom, bottomLabels, bottomFont, False)
                leftLabels = FitLabels(g, Axes.Left, leftLabels, leftFont, True)
                DrawGrid(g, Axes.Bottom, bottomLabels, plot, False)
                DrawGrid(g, Axes.Left, leftLabels, plot, True)
                For Each s As Styles.Histogram In VisibleSeries()
                    DrawHistogram(g, s, plot)
                Next
                g.DrawRectangle(Pens.Black, plot.X, plot.Y, plot.Width, plot.Height)
                DrawLabels(g, Axes.Bottom, bottomLabels, bottomFont, plot, False)
                DrawLabels(g, Axes.Left, leftLabels, leftFont, plot, True)
            End Using
        End Sub

        Private Function VisibleSeries() As IEnumerable(Of Styles.Histogram)
            Return Series.Where(Function(s) s.Visible)
        End Function

        ' Draws the lines of a title centred, downward from y or upward from it, and returns
        ' where the next title or the plot area starts.
        Private Function DrawTitle(ByVal g As Graphics, ByVal title As Title, ByVal width As Integer,
                                   ByVal y As Single, ByVal downward As Boolean) As Single
            If Not title.Visible OrElse title.Text = "" Then Return y
            Using font As Font = title.Font.CreateFont(), brush As New SolidBrush(title.Font.Color)
                Dim lineHeight As Single = font.GetHeight(g)
                Dim total As Single = lineHeight * title.Lines.Length
                Dim lineTop As Single = If(downward, y, y - total)
                For Each line As String In title.Lines
                    Dim lineWidth As Single = g.MeasureString(line, font).Width
                    g.DrawString(line, font, brush, (width - lineWidth) / 2, lineTop)
                    lineTop += lineHeight
                Next
                Return If(downward, y + total + Gap, y - total - Gap)
            End Using
        End Function

        ' Keeps the labels, in value order, that do not overlap the label kept before them.
        Private Shared Function FitLabels(ByVal g As Graphics, ByVal axis As Axis, ByVal items As List(Of AxisLabelItem),
                                          ByVal font As Font, ByVal vertical As Boolean) As List(Of AxisLabelItem)
            Dim kept As New List(Of AxisLabelItem)
            Dim lastPosition As Single
            Dim lastExtent As Single
            For Each item As AxisLabelItem In items
                Dim size As SizeF = g.MeasureString(item.Text, font)
                Dim extent As Single = If(vertical, size.Height, size.Width)
                Dim position As Single = axis.Position(item.Value)
                If kept.Count = 0 OrElse Math.Abs(position - lastPosition) >= (extent + lastExtent) / 2 + 2 Then
                    kept.Add(item)
                    lastPosition = position
                    lastExtent = extent
                End If
            Next
            Return kept
        End Function

        ' Draws a grid line across the plot area at each label.
        Private Shared Sub DrawGrid(ByVal g As Graphics, ByVal axis As Axis, ByVal items As List(Of AxisLabelItem),
                                    ByVal plot As RectangleF, ByVal vertical As Boolean)
            Using pen As New Pen(axis.Grid.Color)
                pen.DashStyle = axis.Grid.Style
                For Each item As AxisLabelItem In items
                    Dim position As Single = axis.Position(item.Value)
                    If vertical Then
                        g.DrawLine(pen, plot.Left, position, plot.Right, position)
                    Else
                        g.DrawLine(pen, position, plot.Top, position, plot.Bottom)
                    End If
                Next
            End Using
        End Sub

        ' Draws a tick and the text of each label, left of the plot area for the vertical axis
        ' and under it for the horizontal one.
        Private Shared Sub DrawLabels(ByVal g As Graphics, ByVal axis As Axis, ByVal items As List(Of AxisLabelItem),
                                      ByVal font As Font, ByVal plot As RectangleF, ByVal vertical As Boolean)
            Dim tick As Integer = axis.Ticks.Length
            Using brush As New SolidBrush(axis.Labels.Font.Color)
                For Each item As AxisLabelItem In items
                    Dim position As Single = axis.Position(item.Value)
                    Dim size As SizeF = g.MeasureString(item.Text, font)
                    If vertical Then
                        g.DrawLine(Pens.Black, plot.Left - tick, position, plot.Left, position)
                        g.DrawString(item.Text, font, brush, plot.Left - tick - 2 - size.Width, position - size.Height / 2)
                    Else
                        g.DrawLine(Pens.Black, position, plot.Bottom, position, plot.Bottom + tick)
                        g.DrawString(item.Text, font, brush, position - size.Width / 2, plot.Bottom + tick + 2)
                    End If
                Next
            End Using
        End Sub

        ' Draws a series as steps: each point is a bar from the bottom of the plot area up to its
        ' Y value, reaching halfway to the neighbouring points on either side.
        Private Sub DrawHistogram(ByVal g As Graphics, ByVal series As Styles.Histogram, ByVal plot As RectangleF)
            Dim xs As New List(Of Single)
            Dim ys As New List(Of Single)
            For Each p As Styles.DataPoint In series.ReadPoints()
                If Axes.Bottom.Accepts(p.X) Then
                    xs.Add(Axes.Bottom.Position(p.X))
                    ys.Add(If(Axes.Left.Accepts(p.Y), Axes.Left.Position(p.Y), plot.Bottom))
                End If
            Next
            Dim n As Integer = xs.Count
            If n = 0 Then Return

            ' edges(i) is the left side of bar i and edges(i + 1) its right side.
            Dim edges(n) As Single
            For i As Integer = 1 To n - 1
                edges(i) = (xs(i - 1) + xs(i)) / 2
            Next
            edges(0) = If(n > 1, 2 * xs(0) - edges(1), xs(0) - 2)
            edges(n) = If(n > 1, 2 * xs(n - 1) - edges(n - 1), xs(0) + 2)

            Using brush As New SolidBrush(series.Color)
                For i As Integer = 0 To n - 1
                    Dim left As Single = Clamp(edges(i), plot.Left, plot.Right)
                    Dim right As Single = Clamp(edges(i + 1), plot.Left, plot.Right)
                    Dim top As Single = Clamp(ys(i), plot.Top, plot.Bottom)
                    If right > left AndAlso top < plot.Bottom Then
                        g.FillRectangle(brush, left, top, right - left, plot.Bottom - top)
                    End If
                Next
            End Using
        End Sub

        Private Shared Function Clamp(ByVal value As Single, ByVal low As Single, ByVal high As Single) As Single
            Return Math.Max(low, Math.Min(high, value))
        End Function

    End Class

    ' The chart's series. Adding one attaches it to the chart, which repaints.
    Public Class SeriesCollection
        Inherits Collection(Of Styles.Histogram)

        Private ReadOnly chart As TChart

        Friend Sub New(ByVal chart As TChart)
            Me.chart = chart
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Styles.Histogram)
            MyBase.InsertItem(index, item)
            item.Owner = chart
            chart.Invalidate()
        End Sub

    End Class

End Namespace
