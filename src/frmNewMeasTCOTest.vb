Imports System.Drawing.Printing

''' <summary>
''' A new TCO measurement of the standard that the menu chose: its positions are added, measured
''' with the MFM 2000, shown as spectra, printed and saved. frmMeasurementTCOTest shows a saved one.
''' </summary>
Partial Friend Class frmNewMeasTCOTest
    Private Const c_frmName As String = "frmNewMeasTCOTest"
    ''' <summary>
    ''' The meter query is sent framed by STX and ETX with a three-digit checksum; see
    ''' btnMeasure_Click.
    ''' </summary>
    Private Const c_cmdMeasure As String = ":MEAS:SPECT?"

    ''' <summary>
    ''' True for a new measurement, False when the form shows gclsCurrentMeasurement as it is.
    ''' </summary>
    Private mblnNew As Boolean
    ''' <summary>
    ''' The position's date from before the request is kept here; tmrMeasure_Tick treats a change in
    ''' that date as the arrival of the result.
    ''' </summary>
    Private mdtmPositionDate As Date
    ''' <summary>
    ''' This is the start time for the 5-second timeout in tmrMeasure_Tick.
    ''' </summary>
    Private mdtmSent As Date
    ''' <summary>
    ''' The print position and page number persist between PrintPage calls so that each page
    ''' continues where the last one stopped. BeginPrint resets them.
    ''' </summary>
    Private mintPrintPosNo As Integer
    Private mintPrintPageNo As Integer

    Friend Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' frmMeasurementTCOTest passes False here so that Load keeps the measurement already in
    ''' gclsCurrentMeasurement.
    ''' </summary>
    Protected Sub New(ByVal blnNew As Boolean)
        MyBase.New()
        InitializeComponent()
        mblnNew = blnNew
    End Sub

    Private Sub frmNewMeasTCOTest_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim intStandardNo As Integer

        ' For a new measurement, only the standard number is carried from the previous
        ' gclsCurrentMeasurement into a fresh one. Whatever chooses the standard must therefore
        ' set MeasStandardNo before this form loads.
        If mblnNew Then
            intStandardNo = gclsCurrentMeasurement.MeasStandardNo
            gclsCurrentMeasurement = New clsMeasurement
            gclsCurrentMeasurement.MeasStandardNo = intStandardNo
        End If
        Me.Text = Me.Text & " according to " & gstrTCOStandard(gclsCurrentMeasurement.MeasStandardNo)
        txtDescription.Text = gclsCurrentMeasurement.Description
        ConfigureDataGrid(dgridPositions)
        UpdateDataGrid(dgridPositions)
        ' This selects position 1 when there is at least one position and 0 when there are none: 7
        ' positions give 1, and 0 positions give 0. A value of 0 makes Measure, Spectrum and
        ' Delete do nothing.
        gintCurrentViewPositionNo = Math.Min(1, gclsCurrentMeasurement.PositionsCount)
    End Sub

    Private Sub frmNewMeasTCOTest_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' If the form closes while a reply is still awaited, the timer is stopped and the USB
        ' device is closed so it is not left open.
        If tmrMeasure.Enabled Then
            tmrMeasure.Enabled = False
            CloseUSBDevice()
        End If
        ' This handler also serves frmMeasurementTCOTest, so whichever global refers to this
        ' instance is the one cleared.
        If gfrmNewMeasTCOTest Is Me Then gfrmNewMeasTCOTest = Nothing
        If gfrmMeasurementTCOTest Is Me Then gfrmMeasurementTCOTest = Nothing
    End Sub

    Private Sub dgridPositions_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgridPositions.CellClick
        ' Grid rows are 0-based and positions are 1-based, so row 0 is position 1. A header click
        ' gives RowIndex -1 and is ignored.
        If e.RowIndex >= 0 Then gintCurrentViewPositionNo = e.RowIndex + 1
    End Sub

    ''' <summary>
    ''' Copies what was typed into the grid and the description box into the measurement.
    ''' </summary>
    Private Sub GridToMeasurement()
        Dim intLoop As Integer

        gclsCurrentMeasurement.Description = txtDescription.Text
        ' Row i-1, column 1, holds the description of position i, so the grid rows are taken to be
        ' in position order.
        For intLoop = 1 To dgridPositions.RowCount
            gclsCurrentMeasurement.PosDescription(intLoop) = dgridPositions.Rows(intLoop - 1).Cells(1).Value
        Next
    End Sub

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        AddPosition(dgridPositions)
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If gintCurrentViewPositionNo > 0 Then DeletePosition(dgridPositions)
    End Sub

    Private Sub btnUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUp.Click
        MovePositionUp(dgridPositions)
    End Sub

    Private Sub btnDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDown.Click
        MovePositionDown(dgridPositions)
    End Sub

    ''' <summary>
    ''' Asks the MFM 2000 for the spectrum of the selected position; tmrMeasure waits for it.
    ''' </summary>
    Private Sub btnMeasure_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMeasure.Click
        ' Nothing is sent when no position is selected or a reply is already being awaited.
        If gintCurrentViewPositionNo < 1 Or tmrMeasure.Enabled Then Exit Sub
        ' Descriptions typed into the grid are copied into the measurement before the meter is
        ' asked.
        GridToMeasurement()
        If OpenUSBDevice(gstrUSBDeviceName(gintCurrentDeviceNo), 115000) Then
            mdtmPositionDate = gclsCurrentMeasurement.MeasPositionDate(gintCurrentViewPositionNo)
            mdtmSent = Now
            ' The checksum is taken over the command text alone and is written with three digits:
            ' a checksum of 42 is sent as "042".
            WriteUSBString(STX & c_cmdMeasure & Format(Checksum(c_cmdMeasure), "000") & ETX)
            ' The click returns at once; tmrMeasure polls for the reply.
            tmrMeasure.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Polls the MFM 2000 until Read2000GlobalMessage has filled the position, or the meter says
    ''' NAK or busy, or 5 seconds pass.
    ''' </summary>
    Private Sub tmrMeasure_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrMeasure.Tick
        ' This gives the communication code its turn to read from the meter. When that code stores
        ' a spectrum, the position's date changes.
        CommunicationGlobalTimer()
        ' A changed date means the result arrived. The grid is then refreshed and the device is
        ' closed.
        If gclsCurrentMeasurement.MeasPositionDate(gintCurrentViewPositionNo) <> mdtmPositionDate Then
            tmrMeasure.Enabled = False
            CloseUSBDevice()
            UpdateDataGrid(dgridPositions)
        ElseIf gflagNAck Or gflagBusy Or DateDiff(DateInterval.Second, mdtmSent, Now) >= 5 Then
            tmrMeasure.Enabled = False
            CloseUSBDevice()
            MessageBox.Show("No measurement from the MFM 2000!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btnSpectrum_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSpectrum.Click
        Dim frmGraph As frmSpectrumGraph

        If gintCurrentViewPositionNo < 1 Then Exit Sub
        GridToMeasurement()
        ' The band is reset to 1 each time a graph is opened, while the position stays as it was
        ' selected in the grid.
        gintCurrentViewBandNo = 1
        frmGraph = New frmSpectrumGraph
        frmGraph.MdiParent = Me.MdiParent
        frmGraph.Show()
    End Sub

    Private Sub btnPrintout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrintout.Click
        GridToMeasurement()
        ' Grid edits are copied first so that the printout shows the descriptions as currently
        ' typed.
        Printout(PDocMeas, PDialogMeas)
    End Sub

    Private Sub PDocMeas_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles PDocMeas.BeginPrint
        ' The reset on each print makes a second printout start again at position 1 and page 1.
        mintPrintPosNo = 1
        mintPrintPageNo = 0
    End Sub

    ''' <summary>
    ''' Prints the header, then a line per position until the page is full.
    ''' </summary>
    Private Sub PDocMeas_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles PDocMeas.PrintPage
        Dim fontLine As New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim brushText As New SolidBrush(Color.Black)
        ' Position lines start 200 units down, below the page header.
        Dim sngYpos As Single = 200.0F
        Dim strValue As String

        mintPrintPageNo += 1
        PrintPageHeader(e.Graphics, mintPrintPageNo, "Measurement according to " & gstrTCOStandard(gclsCurrentMeasurement.MeasStandardNo), gclsCurrentMeasurement.Description)
        ' Lines are printed 20 units apart until the positions run out or the next line would
        ' start at the bottom margin. With MarginBounds.Bottom at 1000, lines fall at 200, 220, …
        ' 980, so 40 positions fit on a page.
        Do While mintPrintPosNo <= gclsCurrentMeasurement.PositionsCount And sngYpos < e.MarginBounds.Bottom
            ' A negative RMS value is printed as "*". Any other value is printed with one decimal,
            ' so 12.35 becomes "12.4".
            If gclsCurrentMeasurement.RMSValue(mintPrintPosNo, 1) < 0 Then
                strValue = "*"
            Else
                strValue = Format(gclsCurrentMeasurement.RMSValue(mintPrintPosNo, 1), "0.0")
            End If
            PrinterString(e.Graphics, mintPrintPosNo.ToString & "   " & gclsCurrentMeasurement.PosDescription(mintPrintPosNo) & "   " & strValue, _
                          fontLine, brushText, 100.0F, sngYpos, 600.0F, StringAlignment.Near, 1)
            sngYpos += 20.0F
            mintPrintPosNo += 1
        Loop
        ' More pages are requested while positions remain, and the next PrintPage call resumes at
        ' mintPrintPosNo.
        e.HasMorePages = mintPrintPosNo <= gclsCurrentMeasurement.PositionsCount
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        GridToMeasurement()
        ' When the write fails, only a warning is shown; the form stays open and the data is kept.
        If Not gclsCurrentMeasurement.DBWrite() Then
            MessageBox.Show("The measurement could not be saved!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
