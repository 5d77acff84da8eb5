''' <summary>
''' Checks the spectrum window for one position measured from the meter: the histogram's table of
''' frequencies and decoded levels, the chart's title, header and footer, the image files the chart
''' is saved as, and the printed page. ShowSpectrum fills the current measurement through the device
''' before the window is created, so the window has data to show.
''' </summary>
Public Class SpectrumTests

    ''' <summary>
    ''' The spectrum window of position 1, measured from the meter, opened as the Spectrum button does.
    ''' </summary>
    Private Function ShowSpectrum() As frmSpectrumGraph
        Dim frm As frmSpectrumGraph

        StartProgram()
        WriteDeviceFile("SERIAL M1", "READING 12.5;10.25;50.0;3.5;150.0;" & Spectrum())
        gclsCurrentMeasurement.Description = "Monitor"
        gclsCurrentMeasurement.MeasStandardNo = 2
        gclsCurrentMeasurement.PositionsCount = 1
        gintCurrentViewPositionNo = 1
        gintCurrentViewBandNo = 1
        Assert.True(OpenUSBDevice("M1", 115000))
        DeviceTests.Send(":MEAS:SPECT?")
        ' A set date for position 1 shows the reply was taken; the communication timer is called
        ' on each pass so that the reply gets processed.
        Assert.True(WaitFor(Function()
                                CommunicationGlobalTimer()
                                Return gclsCurrentMeasurement.MeasPositionDate(1) <> Nothing
                            End Function))
        CloseUSBDevice()
        frm = New frmSpectrumGraph
        frm.Show()
        Return frm
    End Function

    <Fact>
    Public Sub TheHistogramHoldsBand1FrequenciesAndDecodedValues()
        Using frm As frmSpectrumGraph = ShowSpectrum()
            Dim dtblSpectrum As DataTable = frm.Histogram1.DataSource
            Assert.Equal("Spectrum for measurement Monitor according to Std 2", frm.Text)
            Assert.Equal(295, dtblSpectrum.Rows.Count)
            Assert.Equal("XData", frm.Histogram1.XValues.DataMember)
            ' Row i of band 1 lies at 4.9 * 10^((i+1)/105): row 0 at 4.9 * 10^(1/105), row 294 at
            ' 4.9 * 10^(295/105).
            Assert.Equal(4.9 * 10 ^ (1 / 105), dtblSpectrum.Rows(0)("XData"), 6)
            Assert.Equal(4.9 * 10 ^ (295 / 105), dtblSpectrum.Rows(294)("XData"), 6)
            ' A code c above 0 decodes to 10 * 10^(c/35), so 35 gives 100, 70 gives 1000 and 140
            ' gives 100000, while code 0 gives 0.
            Assert.Equal({0.0, 10 * 10 ^ (10 / 35), 10 * 10 ^ (20 / 35), 100.0, 1000.0, 100000.0, 0.0}.Select(Function(d) Math.Round(d, 6)), _
                         dtblSpectrum.Rows.Cast(Of DataRow).Take(7).Select(Function(r) Math.Round(CDbl(r("YData")), 6)))
            Assert.True(frm.TChart1.Axes.Bottom.Logarithmic)
            Assert.Contains("RMS-Value: 12.5nT", frm.TChart1.Header.Text)
            ' The footer shows the reading's second to fifth fields, with frequencies given to two
            ' decimals, so 50.0 becomes 50.00Hz.
            Assert.Equal("Largest signal: 10.25nT / 50.00Hz     2nd largest signal: 3.5nT / 150.00Hz", frm.TChart1.Footer.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TheChartIsSavedAsBmpGifAndJpeg()
        Using frm As frmSpectrumGraph = ShowSpectrum()
            Dim strFile As String = IO.Path.Combine(TestFolder, "spectrum")
            ' The GIF comes from the window's own method and the BMP and JPEG straight from the
            ' chart's export; each must match the chart's size.
            frm.CreateImageFile(strFile & ".gif")
            frm.TChart1.Export.Image.Bitmap.Save(strFile & ".bmp")
            frm.TChart1.Export.Image.JPEG.Save(strFile & ".jpg")
            For Each strType As String In {".gif", ".bmp", ".jpg"}
                Using bmpChart As New Bitmap(strFile & strType)
                    Assert.Equal(frm.TChart1.Size, bmpChart.Size)
                    Assert.True(HasInk(bmpChart, 0, bmpChart.Height))
                End Using
            Next
            Assert.Equal(Imaging.ImageFormat.Gif, Image.FromFile(strFile & ".gif").RawFormat)
            Assert.Equal(Imaging.ImageFormat.Jpeg, Image.FromFile(strFile & ".jpg").RawFormat)
        End Using
    End Sub

    <Fact>
    Public Sub ThePrintoutDrawsTheTitleAndTheChartsPicture()
        Using frm As frmSpectrumGraph = ShowSpectrum()
            ' TempPicture.gif is written to the working folder before printing and removed
            ' afterwards.
            frm.TChart1.Export.Image.GIF.Save("TempPicture.gif")
            Dim bmpPage As Bitmap = PrintPages(frm.PDocSpectrum).Single
            KillFile("TempPicture.gif")
            Assert.True(HasInk(bmpPage, 100, 118))
            Assert.True(HasInk(bmpPage, 200, 200 + frm.TChart1.Height))
        End Using
    End Sub

End Class
