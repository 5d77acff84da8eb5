' Stand-in for Steema TeeChart's TChart and Histogram series: the chart's axes. An axis keeps its
' settings and, while the chart draws, the scale that maps its values to pixels.

Namespace Steema.TeeChart

    Public Class Axes

        Friend Sub New(ByVal changed As Action)
            Bottom = New Axis(changed)
            Depth = New Axis(changed)
            DepthTop = New Axis(changed)
            Left = New Axis(changed)
            Right = New Axis(changed)
            Top = New Axis(changed)
        End Sub

        Public ReadOnly Property Bottom As Axis
        Public ReadOnly Property Depth As Axis
        Public ReadOnly Property DepthTop As Axis
        Public ReadOnly Property Left As Axis
        Public ReadOnly Property Right As Axis
        Public ReadOnly Property Top As Axis

    End Class

    ' One axis. Only the left and bottom axes are drawn. When Automatic is True, or Minimum and
    ' Maximum make no valid range, the axis spans the values of the visible series.
    Public Class Axis

        Private ReadOnly Changed As Action
        Private automaticValue As Boolean = True
        Private minimumValue As Double
        Private maximumValue As Double
        Private logarithmicValue As Boolean
        Private logarithmicBaseValue As Double = 10

        ' The range the chart last set, and the pixels it spans from low to high.
        Private low As Double = 0
        Private high As Double = 1
        Private pixelLow As Single
        Private pixelHigh As Single

        Friend Sub New(ByVal changed As Action)
            Me.Changed = changed
            Labels = New AxisLabels(changed)
            Title = New AxisTitle(changed)
        End Sub

        Public ReadOnly Property Grid As New Grid
        Public ReadOnly Property Labels As AxisLabels
        Public ReadOnly Property Ticks As New Ticks
        Public ReadOnly Property Title As AxisTitle

        Public Property Automatic As Boolean
            Get
                Return automaticValue
            End Get
            Set(ByVal value As Boolean)
                automaticValue = value
                Changed.Invoke()
            End Set
        End Property

        Public Property Minimum As Double
            Get
                Return minimumValue
            End Get
            Set(ByVal value As Double)
                minimumValue = value
                Changed.Invoke()
            End Set
        End Property

        Public Property Maximum As Double
            Get
                Return maximumValue
            End Get
            Set(ByVal value As Double)
                maximumValue = value
                Changed.Invoke()
            End Set
        End Property

        Public Property Logarithmic As Boolean
            Get
                Return logarithmicValue
            End Get
            Set(ByVal value As Boolean)
                logarithmicValue = value
                Changed.Invoke()
            End Set
        End Property

        ' The base whose powers are the automatic labels of a logarithmic axis.
        Public Property LogarithmicBase As Double
            Get
                Return logarithmicBaseValue
            End Get
            Set(ByVal value As Double)
                logarithmicBaseValue = value
                Changed.Invoke()
            End Set
        End Property

        ' True when the axis can show the value: a finite number, and above 0 on a logarithmic axis.
        Friend Function Accepts(ByVal value As Double) As Boolean
            Return Not Double.IsNaN(value) AndAlso Not Double.IsInfinity(value) AndAlso (value > 0 OrElse Not Logarithmic)
        End Function

        ' Sets the range: Minimum to Maximum when not automatic and valid, else the range of the
        ' given data values that the axis can show.
        Friend Sub SetRange(ByVal values As IEnumerable(Of Double))
            low = Minimum
            high = Maximum
            If Automatic OrElse Not (Accepts(low) AndAlso Accepts(high) AndAlso high > low) Then
                Dim shown As List(Of Double) = values.Where(AddressOf Accepts).ToList()
                If shown.Count = 0 Then
                    low = If(Logarithmic, 1, 0)
                    high = If(Logarithmic, 10, 1)
                Else
                    low = shown.Min()
                    high = shown.Max()
                End If
                If high = low AndAlso Logarithmic Then
                    low /= 10
                    high *= 10
                ElseIf high = low Then
                    low -= 1
                    high += 1
                End If
            End If
        End Sub

        ' Sets the pixels the range spans: where the low end and where the high end is drawn.
        Friend Sub SetPixels(ByVal pixelLow As Single, ByVal pixelHigh As Single)
            Me.pixelLow = pixelLow
            Me.pixelHigh = pixelHigh
        End Sub

        ' The pixel where a value is drawn.
        Friend Function Position(ByVal value As Double) As Single
            Return CSng(pixelLow + Fraction(value) * (pixelHigh - pixelLow))
        End Function

        ' How far along the range a value is: 0 at the low end, 1 at the high end.
        Private Function Fraction(ByVal value As Double) As Double
            If Logarithmic Then
                Return (Math.Log10(value) - Math.Log10(low)) / (Math.Log10(high) - Math.Log10(low))
            End If
            Return (value - low) / (high - low)
        End Function

        Private Function InRange(ByVal value As Double) As Boolean
            If Not Accepts(value) Then Return False
            Dim f As Double = Fraction(value)
            Return f >= -0.000001 AndAlso f <= 1.000001
        End Function

        ' The labels to draw, in value order: the Labels.Items inside the range when there are
        ' any, else labels for round values in the range, formatted with Labels.ValueFormat.
        Friend Function LabelItems() As List(Of AxisLabelItem)
            Dim items As IEnumerable(Of AxisLabelItem) = Labels.Items
            If Labels.Items.Count = 0 Then
                items = AutomaticValues().Select(Function(v) New AxisLabelItem(v, v.ToString(Labels.ValueFormat)))
            End If
            Return items.Where(Function(item) InRange(item.Value)).OrderBy(Function(item) item.Value).ToList()
        End Function

        ' The powers of LogarithmicBase in the range on a logarithmic axis, when there are at
        ' least two; else multiples of a round step giving up to about eight labels.
        Private Function AutomaticValues() As List(Of Double)
            Dim values As New List(Of Double)
            If Logarithmic Then
                Dim b As Double = If(LogarithmicBase > 1, LogarithmicBase, 10)
                Dim first As Integer = CInt(Math.Ceiling(Math.Log(low, b) - 0.000001))
                Dim last As Integer = CInt(Math.Floor(Math.Log(high, b) + 0.000001))
                For k As Integer = first To last
                    values.Add(Math.Pow(b, k))
                Next
                If values.Count >= 2 Then Return values
                values.Clear()
            End If
            Dim stepSize As Double = RoundStep((high - low) / 8)
            For k As Long = CLng(Math.Ceiling(low / stepSize)) To CLng(Math.Floor(high / stepSize))
                values.Add(k * stepSize)
            Next
            Return values
        End Function

        ' The smallest of 1, 2 or 5 times a power of ten that is at least the rough step.
        Private Shared Function RoundStep(ByVal rough As Double) As Double
            Dim magnitude As Double = Math.Pow(10, Math.Floor(Math.Log10(rough)))
            For Each factor As Double In {1, 2, 5}
                If rough <= factor * magnitude Then Return factor * magnitude
            Next
            Return 10 * magnitude
        End Function

    End Class

    Public Class AxisLabels
        Inherits TextShape

        Private valueFormatValue As String = "0.###"

        Friend Sub New(ByVal changed As Action)
            MyBase.New(changed)
            Items = New AxisLabelItems(changed)
        End Sub

        Public Property Exponent As Boolean
        Public ReadOnly Property Items As AxisLabelItems
        Public Property Separation As Integer

        ' The .NET number format of the automatic labels.
        Public Property ValueFormat As String
            Get
                Return valueFormatValue
            End Get
            Set(ByVal value As String)
                valueFormatValue = value
                Changed.Invoke()
            End Set
        End Property

    End Class

    ' Labels given by value and text; while there are any, they replace the automatic labels.
    Public Class AxisLabelItems
        Inherits Collection(Of AxisLabelItem)

        Private ReadOnly Changed As Action

        Friend Sub New(ByVal changed As Action)
            Me.Changed = changed
        End Sub

        Public Overloads Sub Add(ByVal value As Double, ByVal text As String)
            Add(New AxisLabelItem(value, text))
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As AxisLabelItem)
            MyBase.InsertItem(index, item)
            Changed.Invoke()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed.Invoke()
        End Sub

    End Class

    Public Class AxisLabelItem

        Friend Sub New(ByVal value As Double, ByVal text As String)
            Me.Value = value
            Me.Text = text
        End Sub

        Public ReadOnly Property Value As Double
        Public ReadOnly Property Text As String

    End Class

    ' The axis title; stored only, not drawn.
    Public Class AxisTitle
        Inherits TextShape

        Friend Sub New(ByVal changed As Action)
            MyBase.New(changed)
        End Sub

        Public Property Caption As String

    End Class

    ' The grid lines drawn across the plot area at the labels of the axis.
    Public Class Grid
        Public Property Color As Color = Color.Gray
        Public Property Style As DashStyle = DashStyle.Dot
        Public Property ZPosition As Double
    End Class

    ' The ticks drawn at the labels of the axis, Length pixels long outside the plot area.
    Public Class Ticks
        Public Property Length As Integer = 4
    End Class

End Namespace
