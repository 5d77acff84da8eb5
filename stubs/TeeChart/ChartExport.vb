' Stand-in for Steema TeeChart's TChart and Histogram series: exporting the chart as an image
' file, drawn the same way as the control paints itself.

Namespace Steema.TeeChart

    Public Class ChartExport

        Friend Sub New(ByVal chart As TChart)
            Image = New ImageExport(chart)
        End Sub

        Public ReadOnly Property Image As ImageExport

    End Class

    Public Class ImageExport

        Friend Sub New(ByVal chart As TChart)
            Bitmap = New ImageExportFormat(chart, ImageFormat.Bmp)
            GIF = New ImageExportFormat(chart, ImageFormat.Gif)
            JPEG = New ImageExportFormat(chart, ImageFormat.Jpeg)
        End Sub

        Public ReadOnly Property Bitmap As ImageExportFormat
        Public ReadOnly Property GIF As ImageExportFormat
        Public ReadOnly Property JPEG As ImageExportFormat

    End Class

    ' One image file format. Width and Height are the image size in pixels; while they are 0
    ' the image has the size of the control.
    Public Class ImageExportFormat

        Private ReadOnly chart As TChart
        Private ReadOnly fileFormat As ImageFormat

        Friend Sub New(ByVal chart As TChart, ByVal fileFormat As ImageFormat)
            Me.chart = chart
            Me.fileFormat = fileFormat
        End Sub

        Public Property Height As Integer
        Public Property Width As Integer

        Public Sub Save(ByVal fileName As String)
            Dim w As Integer = Math.Max(1, If(Width > 0, Width, chart.Width))
            Dim h As Integer = Math.Max(1, If(Height > 0, Height, chart.Height))
            Using picture As New Bitmap(w, h, PixelFormat.Format24bppRgb), g As Graphics = Graphics.FromImage(picture)
                chart.Draw(g, w, h)
                picture.Save(fileName, fileFormat)
            End Using
        End Sub

    End Class

End Namespace
