Imports System.Drawing.Printing

Public Class MeasurementTests

    ''' <summary>
    ''' The main window with a new database and the meter M1 chosen, and New > Std 1 clicked.
    ''' </summary>
    Private Function StartNewMeasurement() As frmMain
        ' The form is created before StartProgram runs, but shown only once the database, the
        ' meter file and the chosen meter name are in place.
        Dim frm As New frmMain

        StartProgram()
        CreateDatabase()
        ' The meter's reading later surfaces as RMS 12.5 from its first field and second value 3.5
        ' from its fourth, followed by the 295 spectrum codes.
        WriteDeviceFile("SERIAL M1", "READING 12.5;10.25;50.0;3.5;150.0;" & Spectrum())
        gstrUSBDeviceName(0) = "M1"
        frm.Show()
        frm.mnuFileNew1.PerformClick()
        Return frm
    End Function

    <Fact>
    Public Sub PositionsAddedMeasuredMovedAndDeletedAreSavedAndReadBack()
        Using frm As frmMain = StartNewMeasurement()
            With gfrmNewMeasTCOTest
                Assert.Equal(0, .dgridPositions.RowCount)
                For Each strPosition As String In {"A", "B", "C"}
                    .btnAdd.PerformClick()
                    .dgridPositions.Rows(.dgridPositions.RowCount - 1).Cells(1).Value = strPosition
                Next
                ' Positions are numbered from 1, so 2 is B, shown in grid row 1.
                gintCurrentViewPositionNo = 2
                .btnMeasure.PerformClick()
                ' WaitFor pumps the message loop until the measuring timer stops, for five seconds
                ' at most.
                Assert.True(WaitFor(Function() Not .tmrMeasure.Enabled))
                Assert.Equal("12.5", .dgridPositions.Rows(1).Cells(2).Value)
                ' Moving B up gives the order B, A, C and the current position follows B to 1; C
                ' is then position 3 and is the one deleted.
                .btnUp.PerformClick()
                Assert.Equal(1, gintCurrentViewPositionNo)
                gintCurrentViewPositionNo = 3
                .btnDelete.PerformClick()
                .txtDescription.Text = "Monitor"
                .btnSave.PerformClick()
                Assert.Equal({"B", "A"}, .dgridPositions.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(1).Value))
                ' A position that was never measured shows * instead of a value.
                Assert.Equal({"12.5", "*"}, .dgridPositions.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(2).Value))
            End With
        End Using
        ' The new database holds only this measurement, read back under ID 1.
        Dim clsRead As New clsMeasurement With {.ID = 1}
        Assert.True(clsRead.DBRead())
        Assert.Equal("Monitor", clsRead.Description)
        Assert.Equal(1, clsRead.MeasStandardNo)
        Assert.Equal(2, clsRead.PositionsCount)
        Assert.Equal("B", clsRead.PosDescription(1))
        Assert.Equal(12.5F, clsRead.RMSValue(1, 1))
        Assert.Equal(3.5F, clsRead.SecondValue(1, 1))
        ' MeasValue keeps the raw code, counted from 1: the fifth code of 0,10,20,35,70,140 is 70.
        Assert.Equal(70, clsRead.MeasValue(1, 1, 5))
        Assert.Equal("A", clsRead.PosDescription(2))
        ' The unmeasured position A reads back with an RMS value of -1.
        Assert.Equal(-1.0F, clsRead.RMSValue(2, 1))
    End Sub

    <Fact>
    Public Sub OpenListsTheSavedMeasurementAndShowsIt()
        Using frm As frmMain = StartNewMeasurement()
            gfrmNewMeasTCOTest.btnAdd.PerformClick()
            gfrmNewMeasTCOTest.txtDescription.Text = "Saved"
            gfrmNewMeasTCOTest.btnSave.PerformClick()
            ' Saving twice must still list just one measurement, as the search below finds only
            ' Saved.
            gfrmNewMeasTCOTest.btnSave.PerformClick()
            frm.mnuFileOpen.PerformClick()
            Dim frmFirstSearch As frmMeasTCOTestSearch = gfrmMeasTCOTestSearch
            frm.mnuFileOpen.PerformClick()
            ' Opening the search a second time disposes the earlier search form.
            Assert.True(frmFirstSearch.IsDisposed)
            Assert.Equal({"Saved"}, gfrmMeasTCOTestSearch.lvwMeasurements.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
            Assert.Equal("Std 1", gfrmMeasTCOTestSearch.lvwMeasurements.Items(0).SubItems(1).Text)
            gfrmMeasTCOTestSearch.lvwMeasurements.Items(0).Selected = True
            gfrmMeasTCOTestSearch.btnOpen.PerformClick()
            ' Open clears the search global and shows the measurement in a form of its own.
            Assert.Null(gfrmMeasTCOTestSearch)
            Assert.Equal("Saved", gfrmMeasurementTCOTest.txtDescription.Text)
            Assert.Equal(1, gfrmMeasurementTCOTest.dgridPositions.RowCount)
            gfrmMeasurementTCOTest.btnClose.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub ThePrintoutHasTheHeaderAndALinePerPositionOnAsManyPagesAsItTakes()
        Using frm As frmMain = StartNewMeasurement()
            For intPos As Integer = 1 To 45
                gfrmNewMeasTCOTest.btnAdd.PerformClick()
            Next
            ' Forty-five position lines do not fit between PrintPages' margins at 100 and 1000, so
            ' a second page follows.
            Dim bmpPages() As Bitmap = PrintPages(gfrmNewMeasTCOTest.PDocMeas)
            Assert.Equal(2, bmpPages.Length)
            Assert.True(HasInk(bmpPages(1), 100, 118))
            ' The first page is inked down to the bottom margin, the second repeats the header at
            ' 100 to 118, and its last line ends above 300 with nothing below it.
            Assert.True(HasInk(bmpPages(0), 980, 1000))
            Assert.True(HasInk(bmpPages(1), 280, 300))
            Assert.False(HasInk(bmpPages(1), 300, 1100))
        End Using
    End Sub

End Class
