' Provides shared helpers for the measurement window: setting up and refreshing the positions
' grid, editing the list of measurement positions held in gclsCurrentMeasurement, opening and
' closing the USB device through FT_ driver calls, and printing. The grid mirrors
' gclsCurrentMeasurement: positions are numbered from 1 and grid rows from 0, so position n is row
' n-1, and gintCurrentViewPositionNo holds the selected position number. The move, delete and add
' routines first copy the editable description column back into PosDescription, then change the
' measurement arrays, then call UpdateDataGrid to redraw the grid from those arrays.
' ConfigureDataGrid has to run before UpdateDataGrid, because UpdateDataGrid writes cells by
' column index. The grid, device and print-dialog routines log any exception through
' PelsalixGlobal.ErrorLogWrite and show it, rather than rethrowing it.
Imports System.Drawing.Printing

Module MFM3000SWGlobal

  ''' <summary>
  ''' Each routine prefixes its conRoutine name with this value, so error-log entries show which
  ''' module they came from.
  ''' </summary>
  Private Const conThisWinForm As String = "MFM3000SWGlobal"

  Private mdtStartTime As Date
  Private mblnStartTimeSet As Boolean
  ''' <summary>
  ''' VB upper bounds are inclusive, so each of these arrays has four elements, indices 0 to 3.
  ''' </summary>
  Private mintCellIndex(3) As Integer
  Private mintCellOffset(3) As Integer
  Private mintStartIndex(3) As Integer
  Private mintCellRMSl(3) As Integer
  Private mintCellRMSh(3) As Integer
  Private mintCellI(3) As Integer
  ''' <summary>
  ''' Has bounds 0 to 3 by 0 to 8500, which gives 4 × 8501 Date slots.
  ''' </summary>
  Private mdtMeasTime(3, 8500) As Date 'Measurement time of all the samples
  Private mintSampleIndex As Integer
  ''' <summary>
  ''' These four band numbers cover 0 to 3.
  ''' </summary>
  Private Const mconLowBand As Integer = 0
  Private Const mconMidBand As Integer = 1
  Private Const mconHighBand As Integer = 2
  Private Const mconVLowBand As Integer = 3

  ''' <summary>
  ''' Limits the USB error message box to the first failure in OpenUSBDevice3000. It is set but
  ''' never cleared in this module, so every later failure returns False without a message.
  ''' </summary>
  Private mblnErrorWritten As Boolean

  ''' <summary>
  ''' Adds three columns in a fixed order: PosNo, Description and RMSValue. UpdateDataGrid and the
  ''' edit routines address cells as 0, 1 and 2, so this order must not change. Each call appends
  ''' three more columns.
  ''' </summary>
  Friend Sub ConfigureDataGrid(ByRef dgridPositions As DataGridView)
    'set properties for gridview

    Const conRoutine As String = conThisWinForm & "_" & "ConfigureDataGrid"
    Dim strRMSHeader As String

    Try
      ' Standard 1 reports an RMS value in nT. Any other standard number shows the same RMSValue
      ' column, but with a weighted-percentage header.
      If gclsCurrentMeasurement.MeasStandardNo = 1 Then
        strRMSHeader = "RMS Value nT"
      Else
        strRMSHeader = "Weighted Value %"
      End If
      dgridPositions.Refresh()
      ' Leaves the grid editable so the user can type position descriptions. The move, delete and
      ' add routines read those descriptions back from Cells(1).
      dgridPositions.ReadOnly = False
      dgridPositions.Columns.Add("PosNo", "No")
      dgridPositions.Columns("PosNo").Width = 45
      ' Sorting is turned off so that row order always matches position order. Row n-1 must stay
      ' position n for the index arithmetic in the other routines.
      dgridPositions.Columns("PosNo").SortMode = DataGridViewColumnSortMode.NotSortable
      dgridPositions.Columns.Add("Description", "Position Description")
      dgridPositions.Columns("Description").Width = 235
      dgridPositions.Columns("Description").SortMode = DataGridViewColumnSortMode.NotSortable
      dgridPositions.Columns.Add("RMSValue", strRMSHeader)
      dgridPositions.Columns("RMSValue").Width = 70
      dgridPositions.Columns("RMSValue").SortMode = DataGridViewColumnSortMode.NotSortable
    Catch excError As Exception
      PelsalixGlobal.ErrorLogWrite(conRoutine, excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
      MessageBox.Show(gstrLge_UnexpectedError & ":" & excError.GetType.ToString & "/" & excError.Message & "/" & conRoutine, _
                      "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only when every configuration step returns FT_OK. The first step that fails stops
  ''' the sequence, and the result stays False. The steps run in order: open by serial number,
  ''' reset, purge both buffers, set the baud rate, set 8 data bits with 1 stop bit and no parity,
  ''' set RTS/CTS flow control, then raise RTS and DTR.
  ''' </summary>
  Friend Function OpenUSBDevice3000(ByVal strDeviceName As String, ByVal intBaudRate As Integer) As Boolean
    Const conRoutine As String = conThisWinForm & "_" & "OpenUSBDevice3000"

    OpenUSBDevice3000 = False
    Try
      ' A nonzero handle means an earlier open is still recorded, so it is closed before
      ' reopening. CloseUSBDevice3000 sets the handle to 0 only on a successful close.
      If FT_Handle <> 0 Then CloseUSBDevice3000()

      ' The device is chosen by its serial-number string, not by its list index. FT_Handle
      ' receives the new handle.
      FT_Status = FT_OpenBySerialNumber(strDeviceName, FT_OPEN_BY_SERIAL_NUMBER, FT_Handle)
      If FT_Status <> FT_OK Then
        If Not mblnErrorWritten Then
          mblnErrorWritten = True
          MessageBox.Show("USB device error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Exit Function
      End If

      FT_Status = FT_ResetDevice(FT_Handle)
      If FT_Status <> FT_OK Then
        If Not mblnErrorWritten Then
          mblnErrorWritten = True
          MessageBox.Show("USB device reset error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Exit Function
      End If

      ' Clears both the receive and transmit buffers, so leftover bytes from an earlier session
      ' are not read as new data.
      FT_Status = FT_Purge(FT_Handle, FT_PURGE_RX Or FT_PURGE_TX)
      If FT_Status <> FT_OK Then
        If Not mblnErrorWritten Then
          mblnErrorWritten = True
          MessageBox.Show("USB device purge error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Exit Function
      End If

      ' The caller supplies intBaudRate, which goes to the driver unchanged.
      FT_Status = FT_SetBaudRate(FT_Handle, intBaudRate)
      If FT_Status <> FT_OK Then
        If Not mblnErrorWritten Then
          mblnErrorWritten = True
          MessageBox.Show("USB device baudrate error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Exit Function
      End If

      FT_Status = FT_SetDataCharacteristics(FT_Handle, FT_DATA_BITS_8, FT_STOP_BITS_1, FT_PARITY_NONE)
      If FT_Status <> FT_OK Then
        If Not mblnErrorWritten Then
          mblnErrorWritten = True
          MessageBox.Show("USB device parameter error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Exit Function
      End If

      ' Chooses hardware RTS/CTS handshaking. The XON and XOFF characters are passed too, because
      ' the call takes them as parameters.
      FT_Status = FT_SetFlowControl(FT_Handle, FT_FLOW_RTS_CTS, FT_XON, FT_XOFF)
      If FT_Status <> FT_OK Then
        If Not mblnErrorWritten Then
          mblnErrorWritten = True
          MessageBox.Show("USB device flow error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Exit Function
      End If

      FT_Status = FT_SetRts(FT_Handle)
      If FT_Status <> FT_OK Then
        If Not mblnErrorWritten Then
          mblnErrorWritten = True
          MessageBox.Show("USB device RTS error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Exit Function
      End If

      FT_Status = FT_SetDtr(FT_Handle)
      If FT_Status <> FT_OK Then
        If Not mblnErrorWritten Then
          mblnErrorWritten = True
          MessageBox.Show("USB device DTR error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Exit Function
      End If

      ' Reached only when every earlier check has passed.
      OpenUSBDevice3000 = True

    Catch excError As Exception
      ' Any exception leaves the result False. This handler logs only the source and message,
      ' without the exception type.
      MessageBox.Show(excError.Source & ": " & excError.Message)
      PelsalixGlobal.ErrorLogWrite(conRoutine, excError.Source & ": " & excError.Message)
    End Try
  End Function

  ''' <summary>
  ''' FT_Handle is set to 0 only when FT_Close succeeds. After a failed close the handle keeps its
  ''' value, so the next OpenUSBDevice3000 will try to close it again.
  ''' </summary>
  Friend Sub CloseUSBDevice3000()
    Const conRoutine As String = conThisWinForm & "_" & "CloseUSBDevice3000"
    Try
      FT_Status = FT_Close(FT_Handle)
      If FT_Status <> FT_OK Then Exit Sub

      FT_Handle = 0
    Catch excError As Exception
      MessageBox.Show(excError.Source & ": " & excError.Message)
      PelsalixGlobal.ErrorLogWrite(conRoutine, excError.Source & ": " & excError.Message)
    End Try
  End Sub


  ''' <summary>
  ''' Rebuilds or refreshes the grid from gclsCurrentMeasurement for positions 1 to PositionsCount.
  ''' Existing rows are overwritten in place, and missing rows are appended. For example, after a
  ''' delete leaves 5 rows for 4 positions, the grid is cleared and the loop then adds 4 new rows.
  ''' </summary>
  Friend Sub UpdateDataGrid(ByRef dgridPositions As DataGridView)
    Const conRoutine As String = conThisWinForm & "_" & "UpdateDataGrid"
    Dim intLoop As Integer

    Try
      ' Extra rows are removed by clearing the whole grid, because the loop below only adds or
      ' overwrites rows and never removes them.
      If dgridPositions.RowCount > gclsCurrentMeasurement.PositionsCount Then
        dgridPositions.Rows.Clear()
      End If

      For intLoop = 1 To gclsCurrentMeasurement.PositionsCount
        ' RowCount below intLoop means row intLoop-1 does not exist yet, so a new row is added.
        ' Otherwise the existing row's three cells are overwritten.
        If dgridPositions.RowCount < intLoop Then
          ' A negative RMS value marks a position with no result and shows as "*". AddPosition
          ' stores -1 for new positions. Other values show one decimal place, so 12.34 becomes
          ' "12.3".
          If gclsCurrentMeasurement.RMSValue(intLoop, 1) < 0 Then
            dgridPositions.Rows.Add(intLoop.ToString, gclsCurrentMeasurement.PosDescription(intLoop), "*")
          Else
            dgridPositions.Rows.Add(intLoop.ToString, gclsCurrentMeasurement.PosDescription(intLoop), Format(gclsCurrentMeasurement.RMSValue(intLoop, 1), "0.0"))
          End If
        Else
          dgridPositions.Rows(intLoop - 1).Cells(0).Value = intLoop.ToString
          dgridPositions.Rows(intLoop - 1).Cells(1).Value = gclsCurrentMeasurement.PosDescription(intLoop)
          If gclsCurrentMeasurement.RMSValue(intLoop, 1) < 0 Then
            dgridPositions.Rows(intLoop - 1).Cells(2).Value = "*"
          Else
            dgridPositions.Rows(intLoop - 1).Cells(2).Value = Format(gclsCurrentMeasurement.RMSValue(intLoop, 1), "0.0")
          End If
        End If
      Next
      dgridPositions.Refresh()
    Catch excError As Exception
      PelsalixGlobal.ErrorLogWrite(conRoutine, excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
      MessageBox.Show(gstrLge_UnexpectedError & ":" & excError.GetType.ToString & "/" & excError.Message & "/" & conRoutine, _
                      "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub


  ''' <summary>
  ''' Swaps the selected position with the one above it across every per-position array, then moves
  ''' the selection with it. Slot 0 of each array is the temporary holder for the three-step swap,
  ''' so anything stored there is overwritten. Only the second index 1 of each two-index array, and
  ''' samples 1 to 295 of MeasValue, are exchanged.
  ''' </summary>
  Friend Sub MovePositionUp(ByRef dgridPositions As DataGridView)
    Const conRoutine As String = conThisWinForm & "_" & "MovePositionUp"
    Dim intLoop As Integer

    Try
      ' Position 1 has nothing above it, so the call does nothing.
      If gintCurrentViewPositionNo > 1 Then
        ' Copies any descriptions the user edited in the grid into PosDescription before the swap.
        ' Otherwise UpdateDataGrid would write the old text back over the edits.
        For intLoop = 1 To dgridPositions.RowCount
          gclsCurrentMeasurement.PosDescription(intLoop) = dgridPositions.Rows(intLoop - 1).Cells(1).Value
        Next
        ' Step 1 of the swap copies position p-1 into slot 0, where p is the selected position
        ' number.
        gclsCurrentMeasurement.BandStandardNo(0, 1) = gclsCurrentMeasurement.BandStandardNo(gintCurrentViewPositionNo - 1, 1)
        gclsCurrentMeasurement.FreqHiValue(0, 1) = gclsCurrentMeasurement.FreqHiValue(gintCurrentViewPositionNo - 1, 1)
        gclsCurrentMeasurement.FreqSecondValue(0, 1) = gclsCurrentMeasurement.FreqSecondValue(gintCurrentViewPositionNo - 1, 1)
        gclsCurrentMeasurement.HighFreqLimit(0, 1) = gclsCurrentMeasurement.HighFreqLimit(gintCurrentViewPositionNo - 1, 1)
        gclsCurrentMeasurement.HighValue(0, 1) = gclsCurrentMeasurement.HighValue(gintCurrentViewPositionNo - 1, 1)
        gclsCurrentMeasurement.LowFreqLimit(0, 1) = gclsCurrentMeasurement.LowFreqLimit(gintCurrentViewPositionNo - 1, 1)
        gclsCurrentMeasurement.MeasPositionDate(0) = gclsCurrentMeasurement.MeasPositionDate(gintCurrentViewPositionNo - 1)
        For intLoop = 1 To 295
          gclsCurrentMeasurement.MeasValue(0, 1, intLoop) = gclsCurrentMeasurement.MeasValue(gintCurrentViewPositionNo - 1, 1, intLoop)
        Next
        gclsCurrentMeasurement.PosDescription(0) = gclsCurrentMeasurement.PosDescription(gintCurrentViewPositionNo - 1)
        gclsCurrentMeasurement.RMSValue(0, 1) = gclsCurrentMeasurement.RMSValue(gintCurrentViewPositionNo - 1, 1)
        gclsCurrentMeasurement.SecondValue(0, 1) = gclsCurrentMeasurement.SecondValue(gintCurrentViewPositionNo - 1, 1)
        gclsCurrentMeasurement.ZoomMode(0, 1) = gclsCurrentMeasurement.ZoomMode(gintCurrentViewPositionNo - 1, 1)

        ' Step 2 copies the selected position p into slot p-1.
        gclsCurrentMeasurement.BandStandardNo(gintCurrentViewPositionNo - 1, 1) = gclsCurrentMeasurement.BandStandardNo(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.FreqHiValue(gintCurrentViewPositionNo - 1, 1) = gclsCurrentMeasurement.FreqHiValue(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.FreqSecondValue(gintCurrentViewPositionNo - 1, 1) = gclsCurrentMeasurement.FreqSecondValue(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.HighFreqLimit(gintCurrentViewPositionNo - 1, 1) = gclsCurrentMeasurement.HighFreqLimit(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.HighValue(gintCurrentViewPositionNo - 1, 1) = gclsCurrentMeasurement.HighValue(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.LowFreqLimit(gintCurrentViewPositionNo - 1, 1) = gclsCurrentMeasurement.LowFreqLimit(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.MeasPositionDate(gintCurrentViewPositionNo - 1) = gclsCurrentMeasurement.MeasPositionDate(gintCurrentViewPositionNo)
        For intLoop = 1 To 295
          gclsCurrentMeasurement.MeasValue(gintCurrentViewPositionNo - 1, 1, intLoop) = gclsCurrentMeasurement.MeasValue(gintCurrentViewPositionNo, 1, intLoop)
        Next
        gclsCurrentMeasurement.PosDescription(gintCurrentViewPositionNo - 1) = gclsCurrentMeasurement.PosDescription(gintCurrentViewPositionNo)
        gclsCurrentMeasurement.RMSValue(gintCurrentViewPositionNo - 1, 1) = gclsCurrentMeasurement.RMSValue(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.SecondValue(gintCurrentViewPositionNo - 1, 1) = gclsCurrentMeasurement.SecondValue(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.ZoomMode(gintCurrentViewPositionNo - 1, 1) = gclsCurrentMeasurement.ZoomMode(gintCurrentViewPositionNo, 1)

        ' Step 3 copies the saved copy of p-1 from slot 0 into slot p, which completes the
        ' exchange.
        gclsCurrentMeasurement.BandStandardNo(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.BandStandardNo(0, 1)
        gclsCurrentMeasurement.FreqHiValue(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.FreqHiValue(0, 1)
        gclsCurrentMeasurement.FreqSecondValue(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.FreqSecondValue(0, 1)
        gclsCurrentMeasurement.HighFreqLimit(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.HighFreqLimit(0, 1)
        gclsCurrentMeasurement.HighValue(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.HighValue(0, 1)
        gclsCurrentMeasurement.LowFreqLimit(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.LowFreqLimit(0, 1)
        gclsCurrentMeasurement.MeasPositionDate(gintCurrentViewPositionNo) = gclsCurrentMeasurement.MeasPositionDate(0)
        For intLoop = 1 To 295
          gclsCurrentMeasurement.MeasValue(gintCurrentViewPositionNo, 1, intLoop) = gclsCurrentMeasurement.MeasValue(0, 1, intLoop)
        Next
        gclsCurrentMeasurement.PosDescription(gintCurrentViewPositionNo) = gclsCurrentMeasurement.PosDescription(0)
        gclsCurrentMeasurement.RMSValue(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.RMSValue(0, 1)
        gclsCurrentMeasurement.SecondValue(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.SecondValue(0, 1)
        gclsCurrentMeasurement.ZoomMode(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.ZoomMode(0, 1)

        UpdateDataGrid(dgridPositions)
        ' Row p-1 holds the old position p, and row p-2 is now where it sits. For example, with p
        ' = 3, the selection moves from row 2 to row 1, and the current position becomes 2.
        dgridPositions.Rows(gintCurrentViewPositionNo - 1).Selected = False
        dgridPositions.Rows(gintCurrentViewPositionNo - 2).Selected = True
        gintCurrentViewPositionNo = gintCurrentViewPositionNo - 1
        ' The position number is 1-based and FirstDisplayedScrollingRowIndex is 0-based. The view
        ' scrolls up one row when the moved position's row goes above the top visible row, but
        ' not when it reaches position 1.
        If gintCurrentViewPositionNo - 1 < dgridPositions.FirstDisplayedScrollingRowIndex And gintCurrentViewPositionNo > 1 Then
          dgridPositions.FirstDisplayedScrollingRowIndex -= 1
        End If
      End If
    Catch excError As Exception
      PelsalixGlobal.ErrorLogWrite(conRoutine, excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
      MessageBox.Show(gstrLge_UnexpectedError & ":" & excError.GetType.ToString & "/" & excError.Message & "/" & conRoutine, _
                      "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  ''' <summary>
  ''' Mirrors MovePositionUp: it swaps the selected position p with p+1 through slot 0, then moves
  ''' the selection down one row.
  ''' </summary>
  Friend Sub MovePositionDown(ByRef dgridPositions As DataGridView)
    Const conRoutine As String = conThisWinForm & "_" & "MovePositionDown"
    Dim intLoop As Integer

    Try
      ' Runs only when a row exists below the selected one. The guard compares against the grid's
      ' RowCount, not PositionsCount.
      If gintCurrentViewPositionNo < dgridPositions.RowCount Then
        ' Saves edited grid descriptions into PosDescription first, so the swap moves the text the
        ' user typed.
        For intLoop = 1 To dgridPositions.RowCount
          gclsCurrentMeasurement.PosDescription(intLoop) = dgridPositions.Rows(intLoop - 1).Cells(1).Value
        Next
        ' Step 1 of the swap saves position p+1 into slot 0.
        gclsCurrentMeasurement.BandStandardNo(0, 1) = gclsCurrentMeasurement.BandStandardNo(gintCurrentViewPositionNo + 1, 1)
        gclsCurrentMeasurement.FreqHiValue(0, 1) = gclsCurrentMeasurement.FreqHiValue(gintCurrentViewPositionNo + 1, 1)
        gclsCurrentMeasurement.FreqSecondValue(0, 1) = gclsCurrentMeasurement.FreqSecondValue(gintCurrentViewPositionNo + 1, 1)
        gclsCurrentMeasurement.HighFreqLimit(0, 1) = gclsCurrentMeasurement.HighFreqLimit(gintCurrentViewPositionNo + 1, 1)
        gclsCurrentMeasurement.HighValue(0, 1) = gclsCurrentMeasurement.HighValue(gintCurrentViewPositionNo + 1, 1)
        gclsCurrentMeasurement.LowFreqLimit(0, 1) = gclsCurrentMeasurement.LowFreqLimit(gintCurrentViewPositionNo + 1, 1)
        gclsCurrentMeasurement.MeasPositionDate(0) = gclsCurrentMeasurement.MeasPositionDate(gintCurrentViewPositionNo + 1)
        For intLoop = 1 To 295
          gclsCurrentMeasurement.MeasValue(0, 1, intLoop) = gclsCurrentMeasurement.MeasValue(gintCurrentViewPositionNo + 1, 1, intLoop)
        Next
        gclsCurrentMeasurement.PosDescription(0) = gclsCurrentMeasurement.PosDescription(gintCurrentViewPositionNo + 1)
        gclsCurrentMeasurement.RMSValue(0, 1) = gclsCurrentMeasurement.RMSValue(gintCurrentViewPositionNo + 1, 1)
        gclsCurrentMeasurement.SecondValue(0, 1) = gclsCurrentMeasurement.SecondValue(gintCurrentViewPositionNo + 1, 1)
        gclsCurrentMeasurement.ZoomMode(0, 1) = gclsCurrentMeasurement.ZoomMode(gintCurrentViewPositionNo + 1, 1)

        ' Step 2 copies position p into slot p+1.
        gclsCurrentMeasurement.BandStandardNo(gintCurrentViewPositionNo + 1, 1) = gclsCurrentMeasurement.BandStandardNo(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.FreqHiValue(gintCurrentViewPositionNo + 1, 1) = gclsCurrentMeasurement.FreqHiValue(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.FreqSecondValue(gintCurrentViewPositionNo + 1, 1) = gclsCurrentMeasurement.FreqSecondValue(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.HighFreqLimit(gintCurrentViewPositionNo + 1, 1) = gclsCurrentMeasurement.HighFreqLimit(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.HighValue(gintCurrentViewPositionNo + 1, 1) = gclsCurrentMeasurement.HighValue(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.LowFreqLimit(gintCurrentViewPositionNo + 1, 1) = gclsCurrentMeasurement.LowFreqLimit(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.MeasPositionDate(gintCurrentViewPositionNo + 1) = gclsCurrentMeasurement.MeasPositionDate(gintCurrentViewPositionNo)
        For intLoop = 1 To 295
          gclsCurrentMeasurement.MeasValue(gintCurrentViewPositionNo + 1, 1, intLoop) = gclsCurrentMeasurement.MeasValue(gintCurrentViewPositionNo, 1, intLoop)
        Next
        gclsCurrentMeasurement.PosDescription(gintCurrentViewPositionNo + 1) = gclsCurrentMeasurement.PosDescription(gintCurrentViewPositionNo)
        gclsCurrentMeasurement.RMSValue(gintCurrentViewPositionNo + 1, 1) = gclsCurrentMeasurement.RMSValue(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.SecondValue(gintCurrentViewPositionNo + 1, 1) = gclsCurrentMeasurement.SecondValue(gintCurrentViewPositionNo, 1)
        gclsCurrentMeasurement.ZoomMode(gintCurrentViewPositionNo + 1, 1) = gclsCurrentMeasurement.ZoomMode(gintCurrentViewPositionNo, 1)

        ' Step 3 restores the saved p+1 data from slot 0 into slot p.
        gclsCurrentMeasurement.BandStandardNo(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.BandStandardNo(0, 1)
        gclsCurrentMeasurement.FreqHiValue(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.FreqHiValue(0, 1)
        gclsCurrentMeasurement.FreqSecondValue(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.FreqSecondValue(0, 1)
        gclsCurrentMeasurement.HighFreqLimit(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.HighFreqLimit(0, 1)
        gclsCurrentMeasurement.HighValue(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.HighValue(0, 1)
        gclsCurrentMeasurement.LowFreqLimit(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.LowFreqLimit(0, 1)
        gclsCurrentMeasurement.MeasPositionDate(gintCurrentViewPositionNo) = gclsCurrentMeasurement.MeasPositionDate(0)
        For intLoop = 1 To 295
          gclsCurrentMeasurement.MeasValue(gintCurrentViewPositionNo, 1, intLoop) = gclsCurrentMeasurement.MeasValue(0, 1, intLoop)
        Next
        gclsCurrentMeasurement.PosDescription(gintCurrentViewPositionNo) = gclsCurrentMeasurement.PosDescription(0)
        gclsCurrentMeasurement.RMSValue(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.RMSValue(0, 1)
        gclsCurrentMeasurement.SecondValue(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.SecondValue(0, 1)
        gclsCurrentMeasurement.ZoomMode(gintCurrentViewPositionNo, 1) = gclsCurrentMeasurement.ZoomMode(0, 1)

        UpdateDataGrid(dgridPositions)
        ' Row p-1 is the old place and row p the new place. After this, gintCurrentViewPositionNo
        ' is p+1.
        dgridPositions.Rows(gintCurrentViewPositionNo - 1).Selected = False
        dgridPositions.Rows(gintCurrentViewPositionNo).Selected = True
        gintCurrentViewPositionNo = gintCurrentViewPositionNo + 1
        ' The new row index is the position number minus 1, and the visible rows run from F to
        ' F+D-1, where F is FirstDisplayedScrollingRowIndex and D is DisplayedRowCount(False). So
        ' the row is below the view when the position number is greater than F+D. For example,
        ' with F = 0 and D = 10, moving to position 11 scrolls one row, but only when the grid has
        ' at least 13 rows, because of the second condition.
        If gintCurrentViewPositionNo > dgridPositions.FirstDisplayedScrollingRowIndex + dgridPositions.DisplayedRowCount(False) And gintCurrentViewPositionNo < dgridPositions.Rows.Count - 1 Then
          dgridPositions.FirstDisplayedScrollingRowIndex += 1
        End If
      End If
    Catch excError As Exception
      PelsalixGlobal.ErrorLogWrite(conRoutine, excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
      MessageBox.Show(gstrLge_UnexpectedError & ":" & excError.GetType.ToString & "/" & excError.Message & "/" & conRoutine, _
                      "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  ''' <summary>
  ''' Removes the selected position by shifting every later position down one slot, then reduces
  ''' PositionsCount. The last old slot keeps its data but lies past the new count. For example,
  ''' with 5 positions and position 2 deleted, slots 2, 3 and 4 take the data of 3, 4 and 5, and the
  ''' count becomes 4.
  ''' </summary>
  Friend Sub DeletePosition(ByRef dgridPositions As DataGridView)
    Const conRoutine As String = conThisWinForm & "_" & "DeletePosition"
    Dim intLoop As Integer
    Dim intNo As Integer

    Try
      ' Copies edited descriptions out of the grid first, so the shift moves the text currently
      ' shown.
      For intLoop = 1 To dgridPositions.RowCount
        gclsCurrentMeasurement.PosDescription(intLoop) = dgridPositions.Rows(intLoop - 1).Cells(1).Value
      Next
      ' When the last position is selected, this loop runs zero times, and the delete only lowers
      ' the count.
      For intNo = gintCurrentViewPositionNo To gclsCurrentMeasurement.PositionsCount - 1
        gclsCurrentMeasurement.BandStandardNo(intNo, 1) = gclsCurrentMeasurement.BandStandardNo(intNo + 1, 1)
        gclsCurrentMeasurement.FreqHiValue(intNo, 1) = gclsCurrentMeasurement.FreqHiValue(intNo + 1, 1)
        gclsCurrentMeasurement.FreqSecondValue(intNo, 1) = gclsCurrentMeasurement.FreqSecondValue(intNo + 1, 1)
        gclsCurrentMeasurement.HighFreqLimit(intNo, 1) = gclsCurrentMeasurement.HighFreqLimit(intNo + 1, 1)
        gclsCurrentMeasurement.HighValue(intNo, 1) = gclsCurrentMeasurement.HighValue(intNo + 1, 1)
        gclsCurrentMeasurement.LowFreqLimit(intNo, 1) = gclsCurrentMeasurement.LowFreqLimit(intNo + 1, 1)
        gclsCurrentMeasurement.MeasPositionDate(intNo) = gclsCurrentMeasurement.MeasPositionDate(intNo + 1)
        For intLoop = 1 To 295
          gclsCurrentMeasurement.MeasValue(intNo, 1, intLoop) = gclsCurrentMeasurement.MeasValue(intNo + 1, 1, intLoop)
        Next
        gclsCurrentMeasurement.PosDescription(intNo) = gclsCurrentMeasurement.PosDescription(intNo + 1)
        gclsCurrentMeasurement.RMSValue(intNo, 1) = gclsCurrentMeasurement.RMSValue(intNo + 1, 1)
        gclsCurrentMeasurement.SecondValue(intNo, 1) = gclsCurrentMeasurement.SecondValue(intNo + 1, 1)
        gclsCurrentMeasurement.ZoomMode(intNo, 1) = gclsCurrentMeasurement.ZoomMode(intNo + 1, 1)
      Next
      gclsCurrentMeasurement.PositionsCount -= 1
      ' The grid still has one row more than the new count, so UpdateDataGrid clears it and
      ' rebuilds it from the shifted arrays.
      UpdateDataGrid(dgridPositions)
      ' After a delete, the view returns to the top and the current position is reset to 1.
      dgridPositions.FirstDisplayedScrollingRowIndex = 0
      gintCurrentViewPositionNo = 1
    Catch excError As Exception
      PelsalixGlobal.ErrorLogWrite(conRoutine, excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
      MessageBox.Show(gstrLge_UnexpectedError & ":" & excError.GetType.ToString & "/" & excError.Message & "/" & conRoutine, _
                      "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  ''' <summary>
  ''' Appends a new position after the last one, with description "---" and no result, then scrolls
  ''' to it and selects it.
  ''' </summary>
  Friend Sub AddPosition(ByRef dgridPositions As DataGridView)
    Const conRoutine As String = conThisWinForm & "_" & "AddPosition"
    Dim intLoop As Integer
    Dim intPosNo As Integer

    Try
      ' Saves edited descriptions before the grid is redrawn, so the edits survive UpdateDataGrid.
      For intLoop = 1 To dgridPositions.RowCount
        gclsCurrentMeasurement.PosDescription(intLoop) = dgridPositions.Rows(intLoop - 1).Cells(1).Value
      Next
      intPosNo = gclsCurrentMeasurement.PositionsCount + 1
      gclsCurrentMeasurement.PosDescription(intPosNo) = "---"
      ' -1 marks the new position as having no result, so the grid shows "*" for it.
      gclsCurrentMeasurement.RMSValue(intPosNo, 1) = -1.0F
      ' The row is added before PositionsCount is raised, so UpdateDataGrid finds a matching row
      ' count. It then overwrites the "0" in this row with "*", because the stored RMS value is
      ' negative.
      dgridPositions.Rows.Add(intPosNo.ToString, gclsCurrentMeasurement.PosDescription(intPosNo), "0")
      gclsCurrentMeasurement.PositionsCount += 1
      UpdateDataGrid(dgridPositions)
      ' Scrolls so that the last row sits at the bottom of the view. For example, with 20 rows and
      ' 10 fully displayed, the first visible row index becomes 10.
      dgridPositions.FirstDisplayedScrollingRowIndex = dgridPositions.RowCount - dgridPositions.DisplayedRowCount(False)
      dgridPositions.Rows(dgridPositions.RowCount - 1).Selected = True
      ' The last row's 1-based position number equals RowCount.
      gintCurrentViewPositionNo = dgridPositions.RowCount
    Catch excError As Exception
      PelsalixGlobal.ErrorLogWrite(conRoutine, excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
      MessageBox.Show(gstrLge_UnexpectedError & ":" & excError.GetType.ToString & "/" & excError.Message & "/" & conRoutine, _
                      "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub


  ''' <summary>
  ''' Sets up the print dialog for the given document and prints only when the user confirms with
  ''' OK. The pages themselves are drawn by the document's PrintPage event handlers, which
  ''' PrintDocument.Print raises.
  ''' </summary>
  Friend Sub Printout(ByRef PDocMeas As PrintDocument, ByRef PDialogMeas As PrintDialog)
    Const conRoutine As String = conThisWinForm & "_" & "Printout"
    Dim dlgResult As System.Windows.Forms.DialogResult

    Try
      With PDocMeas
        PDocMeas.DocumentName = "Measurement"
        ' Turns off help, print-to-file, network printers, selection and page ranges. Only the
        ' current-page choice stays available.
        PDialogMeas.ShowHelp = False
        PDialogMeas.AllowPrintToFile = False
        PDialogMeas.ShowNetwork = False
        PDialogMeas.AllowSelection = False
        PDialogMeas.AllowSomePages = False
        PDialogMeas.AllowCurrentPage = True
        PDialogMeas.PrintToFile = False
        PDialogMeas.Document = PDocMeas
        ' Measurement - Document
        .DefaultPageSettings.Landscape = False
        dlgResult = PDialogMeas.ShowDialog()
        If dlgResult = System.Windows.Forms.DialogResult.OK Then
          ' Copies the printer and options the user chose onto the document before printing.
          PDocMeas.PrinterSettings = PDialogMeas.PrinterSettings
          PDocMeas.Print()
        End If
      End With
    Catch excError As Exception
      PelsalixGlobal.ErrorLogWrite(conRoutine, excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
      MessageBox.Show(gstrLge_UnexpectedError & ":" & excError.GetType.ToString & "/" & excError.Message & "/" & conRoutine, _
                      "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      ' Forces a garbage collection after every print attempt, whether the user cancelled,
      ' printed, or hit an exception.
      System.GC.Collect()
    End Try
  End Sub

  ''' <summary>
  ''' Draws three lines inside the same horizontal band, which starts at x 100 and is 600 wide: the
  ''' centred title at y 100, the centred description at y 140, and "Page n" right-aligned at y 150.
  ''' Font sizes are given in pixels. The fonts and brush are created here and disposed here after
  ''' use.
  ''' </summary>
  Friend Sub PrintPageHeader(ByRef grphPage As Graphics, ByVal intPageNo As Integer, ByVal strHeader As String, ByVal strDescription As String)
    Const conRoutine As String = conThisWinForm & "_" & "PrintPageHeader"
    Dim fontTitle As Font
    Dim fontLine As Font
    Dim fontPage As Font
    Dim brushText As SolidBrush

    fontTitle = New Font("Arial", 18, FontStyle.Bold, GraphicsUnit.Pixel)
    fontLine = New Font("Arial", 14, FontStyle.Bold, GraphicsUnit.Pixel)
    fontPage = New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)
    brushText = New SolidBrush(Color.Black)

    PrinterString(grphPage, strHeader, fontTitle, brushText, 100.0F, 100.0F, 600.0F, StringAlignment.Center, 1)
    PrinterString(grphPage, strDescription, fontLine, brushText, 100.0F, 140.0F, 600.0F, StringAlignment.Center, 1)
    PrinterString(grphPage, "Page " & intPageNo.ToString, fontPage, brushText, 100.0F, 150.0F, 600.0F, StringAlignment.Far, 1)
    fontTitle.Dispose()
    fontLine.Dispose()
    fontPage.Dispose()
    brushText.Dispose()
  End Sub

  ''' <summary>
  ''' Draws text in a box at (sngXpos, sngYpos) that is sngWidth wide and tall enough for intRows
  ''' lines of fontText on this Graphics. alignText sets the horizontal placement: Near for the
  ''' left, Center for the middle, and Far for the right edge with left-to-right text. The caller
  ''' owns fontText and brushText and disposes them. Only the StringFormat created here is disposed
  ''' here.
  ''' </summary>
  Friend Sub PrinterString(ByRef grphPage As Graphics, ByVal strText As String, ByVal fontText As Font, ByVal brushText As SolidBrush, _
                           ByVal sngXpos As Single, ByVal sngYpos As Single, ByVal sngWidth As Single, ByVal alignText As StringAlignment, ByVal intRows As Integer)
    Dim rectText As RectangleF  'declares a rectangle in which to write the text
    Dim formText As StringFormat

    ' GetHeight(grphPage) gives the line spacing in the page's current units, so the box height
    ' follows the Graphics unit and resolution. For example, intRows = 2 makes the box two lines
    ' tall.
    rectText = New RectangleF(sngXpos, sngYpos, sngWidth, fontText.GetHeight(grphPage) * intRows)

    formText = New StringFormat
    formText.Alignment = alignText

    grphPage.DrawString(strText, fontText, brushText, rectText, formText)
    formText.Dispose()
  End Sub


End Module
