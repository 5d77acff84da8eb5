' Shows one spectrum of the current measurement as a TeeChart histogram with a summary header and
' footer, and lets the user reset, print or save the chart as an image. On load and on Reset,
' SetGraphSpectrum first calls SetHeaderFooter. It then fills a 295-row table from
' gclsCurrentMeasurement at the position and band held in gintCurrentViewPositionNo and
' gintCurrentViewBandNo, sets up both axes and binds a new Histogram1 to the table. Printing goes
' through a temporary GIF: the print button exports the chart to TempPicture.gif, Print raises
' PrintPage which draws that file under the form caption, and the file is deleted once Print
' returns.
Option Explicit On 
Option Strict On

Imports Steema.TeeChart
Imports Steema.TeeChart.Styles
Imports System.Drawing.Printing


Partial Class frmSpectrumGraph
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Prefix for the per-method ModuleName constants, which tag each error log entry and error
    ''' message with the method that failed.
    ''' </summary>
    Private Const ModuleName As String = "frmSpectrumGraph"

    Friend Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form Designer erforderlich.
        InitializeComponent()

    End Sub

#Region " Attribute "
    Private Const mintCount As Integer = 4
#End Region
#Region " Methods - Form-Handling "
    ''' <summary>
    ''' Sets the caption and chart layout, then builds the spectrum, so the globals for measurement,
    ''' position and band must already be set before the form loads.
    ''' </summary>
    Private Sub frmSpectrumGraph_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Const ModuleName As String = frmSpectrumGraph.ModuleName & "_frmSpectrumGraph_Load"

        Try
            ' The standard name is looked up in gstrTCOStandard using the measurement's
            ' MeasStandardNo as index.
            Me.Text = "Spectrum for measurement " & gclsCurrentMeasurement.Description & " according to " & gstrTCOStandard(gclsCurrentMeasurement.MeasStandardNo)

            TChart1.Cursor = Cursors.Cross

            ' Same margins as the Resize handler, so the chart fits the form from the first paint.
            TChart1.Width = Me.Width - 35
            TChart1.Height = Me.Height - 85
            TChart1.Header.Visible = True
            ' Zoom acts only on the frequency axis; the left axis keeps the fixed range set in
            ' SetGraphSpectrum.
            TChart1.Zoom.Direction = ZoomDirections.Horizontal
            Me.SetGraphSpectrum()
        Catch objException As Exception

            ' Load failures are only shown to the user and are not written to the error log.
            Windows.Forms.MessageBox.Show("Form load problem: " & objException.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Keeps the chart at the form size minus fixed margins whenever the form is resized.
    ''' </summary>
    Private Sub frmSpectrumGraph_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        TChart1.Width = Me.Width - 35
        TChart1.Height = Me.Height - 85
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click

        ' The form is closed and disposed, then a full collection is forced and the call waits for
        ' finalizers before returning.
        Me.Close()
        Me.Dispose()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
#End Region
#Region " Main-Methods "
    ''' <summary>
    ''' Rebuilds the whole chart from the global view selection, so calling it again after changing
    ''' gintCurrentViewPositionNo or gintCurrentViewBandNo redraws for the new view.
    ''' </summary>
    Friend Sub SetGraphSpectrum()
        Const ModuleName As String = frmSpectrumGraph.ModuleName & "_SetGraphSpectrum"

        Dim column As DataColumn
        Dim dtblSpectrum As New DataTable("dtblHistSpectrum")
        Dim drSpectrum As DataRow
        Dim e As Integer

        Try


            SetHeaderFooter()

            ' Both columns hold Double values so the chart can bind them as numeric X and Y
            ' values.
            column = New DataColumn("XData", Type.GetType("System.Double"))
            dtblSpectrum.Columns.Add(column)

            column = New DataColumn("YData", Type.GetType("System.Double"))
            dtblSpectrum.Columns.Add(column)

            '   Add xValue and yValue to the datable
            '   with based on subrange view (with formulae 4.9 * Math.Pow(10, (j / 105) 
            For j As Integer = 1 To 295
                ' Bins 1 to 295 are spaced evenly on a log scale. For band 1, j=1 gives
                ' 4.9*10^(1/105) ≈ 5.01 and j=295 gives about 3160. For other bands, j=1 gives
                ' 0.98*10^(1/109) ≈ 1.00 and j=295 gives about 498.
                drSpectrum = dtblSpectrum.NewRow
                'Observe: for views 1 to 4 (view 0 not used yet)
                e = gclsCurrentMeasurement.MeasValue(gintCurrentViewPositionNo, gintCurrentViewBandNo, j)
                ' Band 1 uses the base and step that match its Hz labels; every other band uses
                ' those that match the kHz labels.
                If gintCurrentViewBandNo = 1 Then
                    drSpectrum("XData") = 4.9 * Math.Pow(10, (j / 105))
                    ' A stored value of 0 is plotted as 0 instead of being passed through the
                    ' exponent formula.
                    If e = 0 Then
                        drSpectrum("YData") = 0
                    Else
                        ' The stored value is a log-scaled step: e=35 gives 10*10^1 = 100, and
                        ' e=70 gives 1000. The other band uses a factor of 1, so e=35 gives 10
                        ' there.
                        drSpectrum("YData") = 10 * Math.Pow(10, (e / 35))
                    End If
                Else
                    drSpectrum("XData") = 0.98 * Math.Pow(10, (j / 109))
                    If e = 0 Then
                        drSpectrum("YData") = 0
                    Else
                        drSpectrum("YData") = 1 * Math.Pow(10, (e / 35))
                    End If
                End If
                dtblSpectrum.Rows.Add(drSpectrum)
            Next j

            Me.TChart1.Axes.Bottom.Automatic = True
            ' A ZoomMode of 1 at this position shows frequency on a linear axis; any other value
            ' gives a log axis.
            If gclsCurrentMeasurement.ZoomMode(gintCurrentViewPositionNo, 1) = 1 Then
                Me.TChart1.Axes.Bottom.Logarithmic = False
            Else
                Me.TChart1.Axes.Bottom.Logarithmic = True
            End If
            Me.TChart1.Axes.Bottom.LogarithmicBase = 10
            Me.TChart1.Axes.Bottom.Title.Caption = Nothing
            Me.TChart1.Axes.Bottom.Title.Font.Size = 12
            Me.TChart1.Axes.Bottom.Title.Font.Bold = True
            ' It does not make sense to display numbers with exponents for log scale graph
            Me.TChart1.Axes.Bottom.Labels.Exponent = False
            ' Axis numbers show as plain integers; the custom label items added below replace the
            ' computed ticks.
            Me.TChart1.Axes.Bottom.Labels.ValueFormat = "0"
            ' Items are cleared first so repeated calls from Reset do not pile up duplicate
            ' labels.
            Me.TChart1.Axes.Bottom.Labels.Items.Clear()
            'Add frequency labels for views 1 to 4 (view 0 not yet treated)
            If gintCurrentViewBandNo = 1 Then
                Me.TChart1.Axes.Bottom.Labels.Items.Add(10, "10Hz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(20, "20Hz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(50, "50Hz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(100, "100Hz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(200, "200Hz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(500, "500Hz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(1000, "1kHz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(2000, "2kHz")
            Else
                ' For bands other than 1 the X values are in kHz, so label 2 marks 2kHz.
                Me.TChart1.Axes.Bottom.Labels.Items.Add(2, "2kHz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(4, "4kHz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(10, "10kHz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(20, "20kHz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(40, "40kHz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(100, "100kHz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(200, "200kHz")
                Me.TChart1.Axes.Bottom.Labels.Items.Add(400, "400kHz")
            End If

            ' Assign Y axis family of values property 
            Me.TChart1.Axes.Left.Automatic = False    ' required to be false otherwise Y value looks messy changes

            ' The field values grow by a factor of 10 every 35 steps, so a base-10 log axis shows
            ' them as evenly spaced.
            Me.TChart1.Axes.Left.Logarithmic = True
            Me.TChart1.Axes.Left.LogarithmicBase = 10
            Me.TChart1.Axes.Left.Title.Caption = Nothing
            Me.TChart1.Axes.Left.Title.Font.Size = 12
            Me.TChart1.Axes.Left.Title.Font.Bold = True

            ' It does not make sense to display numbers with exponents for log scale graph
            Me.TChart1.Axes.Left.Labels.Exponent = False
            Me.TChart1.Axes.Left.Labels.ValueFormat = "0"
            Me.TChart1.Axes.Left.Labels.Items.Clear()

            If gintCurrentViewBandNo = 1 Then
                ' Band 1 has a fixed range of 10 to 100000, which matches its factor of 10.
                ' Automatic scaling is off, so values outside this range are cut off.
                Me.TChart1.Axes.Left.Minimum = 10
                Me.TChart1.Axes.Left.Maximum = 100000
                Me.TChart1.Axes.Left.Labels.Items.Add(10, "10nT")
                Me.TChart1.Axes.Left.Labels.Items.Add(100, "100nT")
                Me.TChart1.Axes.Left.Labels.Items.Add(1000, "1uT")
                Me.TChart1.Axes.Left.Labels.Items.Add(10000, "10uT")
                Me.TChart1.Axes.Left.Labels.Items.Add(100000, "100uT")
            Else
                ' Other bands use a range ten times lower, 1 to 10000, matching their factor of 1.
                Me.TChart1.Axes.Left.Minimum = 1
                Me.TChart1.Axes.Left.Maximum = 10000
                Me.TChart1.Axes.Left.Labels.Items.Add(1, "1nT")
                Me.TChart1.Axes.Left.Labels.Items.Add(10, "10nT")
                Me.TChart1.Axes.Left.Labels.Items.Add(100, "100nT")
                Me.TChart1.Axes.Left.Labels.Items.Add(1000, "1uT")
                Me.TChart1.Axes.Left.Labels.Items.Add(10000, "10uT")
            End If

            ' This runs on every call, including Reset, and each time it takes the old series off
            ' the chart, builds a new one on TChart1.Chart and assigns it to Histogram1.
            Me.TChart1.Series.Remove(Me.Histogram1)
            Me.Histogram1 = New Histogram(Me.TChart1.Chart)

            Me.Histogram1.Color = Color.Blue
            Me.Histogram1.Visible = True
            ' The series reads its values by column name, so these names must match the columns
            ' created above.
            Me.Histogram1.YValues.DataMember = dtblSpectrum.Columns("YData").ToString
            Me.Histogram1.XValues.DataMember = dtblSpectrum.Columns("XData").ToString
            ' Binding the table fills the new histogram with all 295 rows.
            Me.Histogram1.DataSource = dtblSpectrum
        Catch objException As Exception
            With objException
                ' Errors are written to the log and shown in a message box; the chart keeps
                ' whatever state was reached before the failure.
                ErrorLogWrite(ModuleName, .Source & ": " & .GetType.ToString & "/" & .Message)
                MessageBox.Show(gstrLge_UnexpectedError & ":" & .GetType.ToString & "/" & .Message & "/" & ModuleName, "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End With
        End Try
    End Sub

    Private Sub TChart1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TChart1.MouseMove

        Const ModuleName As String = frmSpectrumGraph.ModuleName & "_TChart1_MouseMove"

        Try

        Catch objException As Exception
            With objException
                ErrorLogWrite(ModuleName, .Source & ": " & .GetType.ToString & "/" & .Message)
                MessageBox.Show(gstrLge_UnexpectedError & ":" & .GetType.ToString & "/" & .Message & "/" & ModuleName, "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End With
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the chart from the current globals, which also puts the bottom axis back to
    ''' automatic scaling and the left axis back to its fixed range.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Me.SetGraphSpectrum()
    End Sub

#End Region
#Region " Print "

    ''' <summary>
    ''' Sets up the print dialog for a whole single document in landscape, then prints it using the
    ''' dialog's printer settings.
    ''' </summary>
    Private Sub btnPrintout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrintout.Click
        Const ModuleName As String = frmSpectrumGraph.ModuleName & "_btnPrintout_Click"

        Dim eResult As DialogResult

        Try
            ' set the name that will be displayed in the dialog's "Status" line when printing is initiated.
            Me.PDocSpectrum.DocumentName = "Spectrum"
            ' set parameter for PrintDialog box
            Me.PDialogSpectrum.ShowHelp = False
            Me.PDialogSpectrum.AllowPrintToFile = False     ' In case of True: at PrinterSettings.PrinterName = False in SetupPrinter-Dialog many printer can be selected
            Me.PDialogSpectrum.ShowNetwork = False
            Me.PDialogSpectrum.AllowSelection = False
            Me.PDialogSpectrum.AllowSomePages = False
            Me.PDialogSpectrum.PrintToFile = False
            ' Tying the dialog to the document lets the dialog show and change that document's
            ' printer settings.
            Me.PDialogSpectrum.Document = Me.PDocSpectrum

            'Set Landscape
            Me.PDocSpectrum.DefaultPageSettings.Landscape = True

            ' Call PrintDialog Box
            eResult = PDialogSpectrum.ShowDialog()
            ' Nothing is exported or printed if the user cancels.
            If eResult = Windows.Forms.DialogResult.OK Then
                ' The GIF must exist before Print, because PrintPage loads it by this relative
                ' file name.
                TChart1.Export.Image.GIF.Save("TempPicture.gif")
                ' The printer and options picked in the dialog are copied to the document before
                ' it prints.
                PDocSpectrum.PrinterSettings = PDialogSpectrum.PrinterSettings
                PDocSpectrum.Print()
                ' The temporary file is deleted only after Print returns, once PrintPage has
                ' released the image in its Finally block.
                KillFile("TempPicture.gif")
            End If
        Catch objException As Exception
            With objException
                ErrorLogWrite(ModuleName, .Source & ": " & .GetType.ToString & "/" & .Message)
                MessageBox.Show(gstrLge_UnexpectedError & ":" & .GetType.ToString & "/" & .Message & "/" & ModuleName, "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End With
        Finally
            ' A collection is forced whether or not printing succeeded.
            GC.Collect()
        End Try

    End Sub

    ''' <summary>
    ''' Draws the form caption as a title, then the chart image that the print button saved just
    ''' before, on a white page.
    ''' </summary>
    Private Sub PDocSpectrum_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PDocSpectrum.PrintPage
        Const ModuleName As String = frmSpectrumGraph.ModuleName & "_PDocSpectrum_PrintPage"

        ' This event occurs for each page to be printed.  Drawing is done on the Graphics object g.
        Dim g As Graphics = e.Graphics

        ' Declare and initialize variables
        Dim layoutSize As New SizeF
        ' The title font size is in pixels, not points, so its printed size follows the graphics
        ' unit of the print device.
        Dim defaultFont As New Font("Arial", 18, FontStyle.Bold, GraphicsUnit.Pixel)
        Dim titleText As String = ""
        Dim myBrush As New SolidBrush(Color.Black)
        Dim myPicture As Image

        ' The image is loaded before the Try block, so an error reading the file is not handled by
        ' the catch below.
        myPicture = System.Drawing.Image.FromFile("TempPicture.gif")

        Try
            ' Clear graphics object for this page.
            g.Clear(Color.White)

            ' Get the page title.
            titleText = Me.Text
            ' Measure the data (not necessary for left- or top-aligned text).  If the page title(s) were
            ' long, this could be useful for positioning in the center via the X coordinate and RectangleF.
            layoutSize = g.MeasureString(titleText, defaultFont)

            ' Set the bounding rectangle to contain the text.
            Dim rectangle As New RectangleF(100, 100, layoutSize.Width, defaultFont.GetHeight(g))

            ' Specify alignment in the RectangleF.
            Dim format As New StringFormat
            ' The rectangle is exactly as wide as the measured text, so the title starts at x=100.
            ' The picture is drawn below it at (100, 200).
            format.Alignment = StringAlignment.Center

            ' Draw the text (title) for this page
            g.DrawString(titleText, defaultFont, myBrush, rectangle, format)
            format.Dispose()


            ' Print picture 
            g.DrawImage(myPicture, New Point(100, 200))

            ' Dispose of the Graphics type object.
            g.Dispose()
        Catch objException As Exception
            With objException
                ErrorLogWrite(ModuleName, .Source & ": " & .GetType.ToString & "/" & .Message)
                MessageBox.Show(gstrLge_UnexpectedError & ":" & .GetType.ToString & "/" & .Message & "/" & ModuleName, "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End With
        Finally
            ' The image is disposed here so the file is no longer held open when KillFile deletes
            ' it after Print(). The font and brush are made anew for each page.
            myPicture.Dispose()
            ' The Finally block releases the font and brush on every path.
            defaultFont.Dispose()
            myBrush.Dispose()
        End Try
    End Sub
#End Region
#Region " Private Methods "
    ''' <summary>
    ''' Builds the header from the position tables and the band's RMS value, and the footer from the
    ''' largest and second-largest signals with their frequencies.
    ''' </summary>
    Private Sub SetHeaderFooter()
        Const ModuleName As String = frmSpectrumGraph.ModuleName & "_SetHeaderFooter"

        Dim strHeader As String = Nothing
        Dim strFooter As String = Nothing
        Dim strFrequency As String = Nothing

        Try
            'Perform reporting 
            strHeader = "Measurement Angle " & gstrTCOPosDegrees(gintCurrentViewPositionNo)
            ' Each position table is indexed by the current view position, so all tables must have
            ' an entry for it.
            strHeader = strHeader & "  Distance " & gstrTCOPosDistance(gintCurrentViewPositionNo)
            strHeader = strHeader & "  " & gstrTCOPosBackground(gintCurrentViewPositionNo)
            strHeader = strHeader & "  Position " & gstrTCOPosition(gintCurrentViewPositionNo)
            strHeader = strHeader & "     Band " & gintCurrentViewBandNo.ToString
            ' The RMS value is read for the current position and band and shown with an nT suffix.
            strHeader = strHeader & "     RMS-Value: " & gclsCurrentMeasurement.RMSValue(gintCurrentViewPositionNo, gintCurrentViewBandNo).ToString & "nT"
            strFooter = "Largest signal: " & gclsCurrentMeasurement.HighValue(gintCurrentViewPositionNo, gintCurrentViewBandNo).ToString & "nT"
            If gintCurrentViewBandNo = 1 Then
                ' Band 1 frequencies are shown in Hz with two decimals, for example 50 gives
                ' "50.00Hz". Other bands are divided by 1000, so 12340 gives "12.34kHz".
                strFrequency = Format(gclsCurrentMeasurement.FreqHiValue(gintCurrentViewPositionNo, gintCurrentViewBandNo), "0.00") & "Hz"
            Else
                strFrequency = Format(gclsCurrentMeasurement.FreqHiValue(gintCurrentViewPositionNo, gintCurrentViewBandNo) / 1000, "0.00") & "kHz"
            End If
            strFooter = strFooter & " / " & strFrequency
            strFooter = strFooter & "     2nd largest signal: " & gclsCurrentMeasurement.SecondValue(gintCurrentViewPositionNo, gintCurrentViewBandNo).ToString & "nT"
            If gintCurrentViewBandNo = 1 Then
                ' The second signal's frequency uses the same unit rule as the largest signal's.
                strFrequency = Format(gclsCurrentMeasurement.FreqSecondValue(gintCurrentViewPositionNo, gintCurrentViewBandNo), "0.00") & "Hz"
            Else
                strFrequency = Format(gclsCurrentMeasurement.FreqSecondValue(gintCurrentViewPositionNo, gintCurrentViewBandNo) / 1000, "0.00") & "kHz"
            End If
            strFooter = strFooter & " / " & strFrequency

            'Add reporting to graph header and footer
            TChart1.Header.Font.Size = TChart1.Axes.Bottom.Labels.Font.Size
            TChart1.Header.Font.Color = Color.Blue
            TChart1.Header.Visible = True
            TChart1.Header.Text = strHeader

            ' The header and footer take their font size from the bottom axis labels, so the
            ' summary text matches the axis text.
            TChart1.Footer.Font.Size = TChart1.Axes.Bottom.Labels.Font.Size
            TChart1.Footer.Font.Color = Color.Blue
            TChart1.Footer.Visible = True
            TChart1.Footer.Text = strFooter

        Catch objException As Exception
            With objException
                ErrorLogWrite(ModuleName, .Source & ": " & .GetType.ToString & "/" & .Message)
                MessageBox.Show(gstrLge_UnexpectedError & ":" & .GetType.ToString & "/" & .Message & "/" & ModuleName, "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End With
        End Try
    End Sub

    ''' <summary>
    ''' Writes the chart as a GIF to the given path.
    ''' </summary>
    Friend Sub CreateImageFile(ByVal strFileName As String)
        ' Purpose   : to produce image file and store it for the report
        ' A non-empty result from Dir means the file exists. It is deleted first so the export
        ' always writes a new file.
        If Len(Dir(strFileName)) > 0 Then
            Kill(strFileName)
        End If

        ' The export uses the chart's current on-screen size, so the image follows the form size
        ' at the time of the call.
        TChart1.Export.Image.GIF.Height = TChart1.Height
        TChart1.Export.Image.GIF.Width = TChart1.Width
        TChart1.Export.Image.GIF.Save(strFileName)
    End Sub


    ''' <summary>
    ''' Lets the user save the chart as BMP, JPG or GIF, using the file name's extension to choose
    ''' the exporter.
    ''' </summary>
    Private Sub btnImageSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnImageSave.Click
        Const ModuleName As String = frmSpectrumGraph.ModuleName & "_btnImageSave_Click"

        Try
            ' A new dialog is made on each click, with "Spectrum" as the default name and Bitmap
            ' as the selected filter.
            SaveFileDialog = New System.Windows.Forms.SaveFileDialog
            ' The user is asked before a new file is created and before an existing one is
            ' replaced.
            SaveFileDialog.CreatePrompt = True
            SaveFileDialog.OverwritePrompt = True
            SaveFileDialog.FileName = "Spectrum"
            SaveFileDialog.Filter = "Bitmap Image(*.BMP)|*.BMP|JPEG Image(*.JPG)|*.JPG|GIF Image(*.GIF)|*.GIF"
            SaveFileDialog.FilterIndex = 1
            SaveFileDialog.RestoreDirectory = True

            If SaveFileDialog.ShowDialog() = DialogResult.OK Then
                If Len(SaveFileDialog.FileName) > 0 Then
                    ' An existing file is deleted before any exporter runs, so the exporter always
                    ' writes a new file.
                    If Dir(SaveFileDialog.FileName) <> "" Then
                        Kill(SaveFileDialog.FileName)
                    End If
                    ' The checks run one after another on the upper-cased name. A name with none
                    ' of the three extensions writes no image.
                    If InStr(UCase(SaveFileDialog.FileName), ".BMP") > 0 Then
                        TChart1.Export.Image.Bitmap.Save(SaveFileDialog.FileName)
                    End If
                    If InStr(UCase(SaveFileDialog.FileName), ".GIF") > 0 Then
                        TChart1.Export.Image.GIF.Save(SaveFileDialog.FileName)
                    End If
                    If InStr(UCase(SaveFileDialog.FileName), ".JPG") > 0 Then
                        TChart1.Export.Image.JPEG.Save(SaveFileDialog.FileName)
                    End If
                End If
            End If
        Catch objException As Exception
            ' Unlike the other handlers, this one shows the error before logging it, and shows the
            ' source instead of the exception type.
            MessageBox.Show(objException.Source & ": " & objException.Message)
            ErrorLogWrite(ModuleName, objException.Source & ": " & objException.GetType.ToString & "/" & objException.Message)
        Finally
            ' A collection is forced and the call waits for finalizers after every save attempt,
            ' whether it succeeded or not.
            GC.Collect()
            GC.WaitForPendingFinalizers()

        End Try
    End Sub
#End Region
End Class
