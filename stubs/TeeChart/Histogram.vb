' Stand-in for Steema TeeChart's TChart and Histogram series: the histogram series, whose points
' come from a DataTable, read from the columns named by XValues and YValues.

Namespace Steema.TeeChart.Styles

    Public Class Histogram

        Private colorValue As Color = Color.Red
        Private visibleValue As Boolean = True
        Private dataSourceValue As Object

        Public Sub New()
        End Sub

        ' Creates the series and adds it to the chart's series.
        Public Sub New(ByVal chart As TChart)
            chart.Series.Add(Me)
        End Sub

        ' The chart the series was added to, set by its series collection.
        Friend Property Owner As TChart

        Public ReadOnly Property Brush As New ChartBrush
        Public ReadOnly Property LinePen As New ChartPen
        Public ReadOnly Property LinesPen As New ChartPen
        Public ReadOnly Property Marks As New SeriesMarks(AddressOf Repaint)
        Public Property Title As String
        Public ReadOnly Property XValues As New ValueList(AddressOf Repaint)
        Public ReadOnly Property YValues As New ValueList(AddressOf Repaint)

        ' The colour the bars are filled with.
        Public Property Color As Color
            Get
                Return colorValue
            End Get
            Set(ByVal value As Color)
                colorValue = value
                Repaint()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return visibleValue
            End Get
            Set(ByVal value As Boolean)
                visibleValue = value
                Repaint()
            End Set
        End Property

        ' A DataTable holding the points; any other object gives no points.
        Public Property DataSource As Object
            Get
                Return dataSourceValue
            End Get
            Set(ByVal value As Object)
                dataSourceValue = value
                Repaint()
            End Set
        End Property

        Private Sub Repaint()
            If Owner IsNot Nothing Then Owner.Invalidate()
        End Sub

        ' The points in the rows of the DataSource, sorted by X. Rows with an empty X or Y are
        ' left out, and there are no points while either column is missing.
        Friend Function ReadPoints() As List(Of DataPoint)
            Dim points As New List(Of DataPoint)
            Dim table As DataTable = TryCast(DataSource, DataTable)
            If table Is Nothing OrElse Not table.Columns.Contains(XValues.DataMember) OrElse
               Not table.Columns.Contains(YValues.DataMember) Then Return points
            For Each row As DataRow In table.Rows
                Dim x As Object = row(XValues.DataMember)
                Dim y As Object = row(YValues.DataMember)
                If Not IsDBNull(x) AndAlso Not IsDBNull(y) Then
                    points.Add(New DataPoint(Convert.ToDouble(x), Convert.ToDouble(y)))
                End If
            Next
            Return points.OrderBy(Function(p) p.X).ToList()
        End Function

    End Class

    Friend Structure DataPoint

        Public ReadOnly X As Double
        Public ReadOnly Y As Double

        Public Sub New(ByVal x As Double, ByVal y As Double)
            Me.X = x
            Me.Y = y
        End Sub

    End Structure

    ' The X or the Y values of a series: the name of the data column they are read from.
    Public Class ValueList

        Private ReadOnly Changed As Action
        Private dataMemberValue As String = ""

        Friend Sub New(ByVal changed As Action)
            Me.Changed = changed
        End Sub

        Public Property DataMember As String
            Get
                Return dataMemberValue
            End Get
            Set(ByVal value As String)
                dataMemberValue = value
                Changed.Invoke()
            End Set
        End Property

        ' Stored only: the points are always sorted by X.
        Public Property Order As ValueListOrder

    End Class

    ' The marks beside the points; stored only, not drawn.
    Public Class SeriesMarks
        Inherits TextShape

        Friend Sub New(ByVal changed As Action)
            MyBase.New(changed)
        End Sub

        Public ReadOnly Property Callout As New Callout

    End Class

    Public Class Callout
        Public Property ArrowHead As ArrowHeadStyles
        Public Property ArrowHeadSize As Integer
        Public ReadOnly Property Brush As New ChartBrush
        Public Property Distance As Integer
        Public Property Draw3D As Boolean
        Public Property Length As Integer
        Public Property Style As PointerStyles
    End Class

    Public Enum ArrowHeadStyles
        None
    End Enum

    Public Enum PointerStyles
        Rectangle
    End Enum

    Public Enum ValueListOrder
        Ascending
    End Enum

End Namespace
