' Stand-in for Steema TeeChart's TChart and Histogram series: the small parts of a chart. Parts
' that are drawn take the chart's repaint action and call it when a drawn setting changes; the
' others only store what is set.

Namespace Steema.TeeChart

    ' Text with a font and a shadow: the base of the titles, the axis labels and titles, the
    ' legend and the series marks.
    Public Class TextShape

        Friend ReadOnly Changed As Action

        Friend Sub New(ByVal changed As Action)
            Me.Changed = changed
            Font = New ChartFont(changed)
        End Sub

        Public ReadOnly Property Font As ChartFont
        Public ReadOnly Property Shadow As New Shadow

    End Class

    ' A chart title: the header, sub-header, footer, sub-footer and the legend's title. Text is
    ' the Lines joined with line breaks.
    Public Class Title
        Inherits TextShape

        Private linesValue As String() = {}
        Private visibleValue As Boolean = True

        Friend Sub New(ByVal changed As Action)
            MyBase.New(changed)
        End Sub

        Public ReadOnly Property Pen As New ChartPen

        Public Property Lines As String()
            Get
                Return linesValue
            End Get
            Set(ByVal value As String())
                linesValue = If(value, New String() {})
                Changed.Invoke()
            End Set
        End Property

        Public Property Text As String
            Get
                Return String.Join(vbCrLf, linesValue)
            End Get
            Set(ByVal value As String)
                Lines = If(value, "").Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return visibleValue
            End Get
            Set(ByVal value As Boolean)
                visibleValue = value
                Changed.Invoke()
            End Set
        End Property

    End Class

    ' The legend; stored only, not drawn.
    Public Class Legend
        Inherits TextShape

        Friend Sub New(ByVal changed As Action)
            MyBase.New(changed)
            Title = New Title(changed)
        End Sub

        Public ReadOnly Property Gradient As New Gradient
        Public ReadOnly Property Title As Title
        Public Property Visible As Boolean = True

    End Class

    ' A font in points, always of the sans-serif family.
    Public Class ChartFont

        Private ReadOnly Changed As Action
        Private boldValue As Boolean
        Private colorValue As Color = Color.Black
        Private sizeValue As Integer = 8

        Friend Sub New(ByVal changed As Action)
            Me.Changed = changed
        End Sub

        Public ReadOnly Property Shadow As New Shadow

        Public Property Bold As Boolean
            Get
                Return boldValue
            End Get
            Set(ByVal value As Boolean)
                boldValue = value
                Changed.Invoke()
            End Set
        End Property

        Public Property Color As Color
            Get
                Return colorValue
            End Get
            Set(ByVal value As Color)
                colorValue = value
                Changed.Invoke()
            End Set
        End Property

        Public Property Size As Integer
            Get
                Return sizeValue
            End Get
            Set(ByVal value As Integer)
                sizeValue = value
                Changed.Invoke()
            End Set
        End Property

        ' A new GDI+ font for drawing; the caller disposes it.
        Friend Function CreateFont() As Font
            Return New Font(FontFamily.GenericSansSerif, Math.Max(1, Size), If(Bold, FontStyle.Bold, FontStyle.Regular))
        End Function

    End Class

    Public Class Shadow
        Public ReadOnly Property Brush As New ChartBrush
        Public Property Height As Integer
        Public Property Visible As Boolean
        Public Property Width As Integer
    End Class

    Public Class ChartBrush
        Public Property Color As Color
    End Class

    Public Class ChartPen
        Public Property Color As Color
        Public Property Visible As Boolean = True
        Public Property Width As Integer = 1
    End Class

    Public Class Gradient
        Public Property EndColor As Color
        Public Property MiddleColor As Color
        Public Property Sigma As Boolean
        Public Property StartColor As Color
    End Class

    ' The panel behind the chart; stored only. The control's BackColor fills the background.
    Public Class ChartPanel
        Public ReadOnly Property Bevel As New Bevel
        Public ReadOnly Property Brush As New ChartBrush
        Public ReadOnly Property Gradient As New Gradient
        Public ReadOnly Property ImageBevel As New ImageBevel
        Public ReadOnly Property Pen As New ChartPen
        Public ReadOnly Property Shadow As New Shadow
    End Class

    Public Class Bevel
        Public Property ColorOne As Color
        Public Property ColorTwo As Color
    End Class

    Public Class ImageBevel
        Public Property Width As Integer
    End Class

    ' The walls around the plot area; stored only, not drawn.
    Public Class Walls
        Public ReadOnly Property Back As New Wall
        Public ReadOnly Property Bottom As New Wall
        Public ReadOnly Property Left As New Wall
        Public ReadOnly Property Right As New Wall
    End Class

    Public Class Wall
        Public Property AutoHide As Boolean
        Public ReadOnly Property Brush As New ChartBrush
        Public ReadOnly Property Gradient As New Gradient
        Public ReadOnly Property Shadow As New Shadow
    End Class

    ' The 3D view; stored only, the chart is always drawn flat.
    Public Class Aspect
        Public Property ElevationFloat As Double
        Public Property RotationFloat As Double
        Public Property View3D As Boolean
    End Class

    Public Class Printer
        Public Property Landscape As Boolean
    End Class

    ' Zooming with the mouse; stored only, the chart does not zoom.
    Public Class Zoom
        Public Property Direction As ZoomDirections
    End Class

    Public Enum ZoomDirections
        Horizontal
    End Enum

End Namespace
