''' <summary>
''' Keeps a serial link over USB for each of four device slots, and every call acts on the slot
''' chosen by gintCurrentDeviceNo. OpenUSBDevice must run first: it opens the device by serial
''' number and sets it up. CloseUSBDevice sets the slot's handle back to zero when the close
''' succeeds. CommunicationGlobalTimer polls the receive queue and builds up a module-level buffer
''' across ticks. It takes STX-to-ETX frames from that buffer, checks them with Checksum and passes
''' them to Read2000GlobalMessage, and it turns ACK, NAK and CAN bytes into global flags. Traffic in
''' both directions can be appended to Comm.log.
''' </summary>
Module USBCommGlobal
    Private Const cstrModuleName As String = "USBCommGlobal"
    ''' <summary>
    ''' Received text not yet used. It is kept between timer ticks so a partial frame can be
    ''' finished later, and it is set to Nothing after an ACK, NAK or CAN, or after an exception in
    ''' the timer.
    ''' </summary>
    Private _strBuffer As String
    Friend gstrCommtestLogPath As String = Application.StartupPath
    ''' <summary>
    ''' One handle per slot, indexes 0 to 3. Zero means closed; any nonzero value counts as True in
    ''' the open and poll checks.
    ''' </summary>
    Friend FT_CurrentHandle(3) As Integer
    Private FT_CurrentSerial(3) As Integer
    Private FT_CurrentVID(3) As Integer
    Private FT_CurrentPID(3) As Integer
    Private FT_CurrentUnitLoc(3) As Integer
    Private FT_CurrentRecoverHandle(3) As Integer
    Private FT_CurrentReserve(3) As Integer
    Private FT_CurrentDeviceType(3) As Integer
    Private dateRead(3, 8500) As DateTime

    Friend Function OpenUSBDevice(ByVal strDeviceName As String, ByVal intBaudRate As Integer) As Boolean
        Dim strProcedureName As String = "USBCommGlobal_OpenUSBDevice"

        ' Stays False unless every setup step succeeds. A failing step shows a warning and returns
        ' at once, so the later steps are not attempted.
        OpenUSBDevice = False
        Try

            ' A nonzero handle in the current slot is closed before the device is opened again in
            ' that slot.
            If FT_CurrentHandle(gintCurrentDeviceNo) Then CloseUSBDevice()

            ' The driver writes the new handle straight into the current slot through the ByRef
            ' argument.
            FT_Status = FT_OpenBySerialNumber(strDeviceName, FT_OPEN_BY_SERIAL_NUMBER, FT_CurrentHandle(gintCurrentDeviceNo))
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            FT_Status = FT_ResetDevice(FT_CurrentHandle(gintCurrentDeviceNo))
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device reset error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            ' Both receive and transmit buffers are emptied, so bytes left from before the open
            ' are not read as part of a frame.
            FT_Status = FT_Purge(FT_CurrentHandle(gintCurrentDeviceNo), FT_Purge_RX + FT_Purge_TX)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device purge error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            FT_Status = FT_SetBaudRate(FT_CurrentHandle(gintCurrentDeviceNo), intBaudRate)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device baudrate error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            ' Sets 8 data bits, 1 stop bit and no parity; RTS/CTS hardware flow control follows.
            FT_Status = FT_SetDataCharacteristics(FT_CurrentHandle(gintCurrentDeviceNo), FT_DATA_BITS_8, FT_STOP_BITS_1, FT_PARITY_NONE)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device parameter error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            FT_Status = FT_SetFlowControl(FT_CurrentHandle(gintCurrentDeviceNo), FT_FLOW_RTS_CTS, FT_XON, FT_XOFF)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device flow error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            ' RTS and DTR are raised last, after the line settings are in place.
            FT_Status = FT_SetRts(FT_CurrentHandle(gintCurrentDeviceNo))
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device RTS error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            FT_Status = FT_SetDtr(FT_CurrentHandle(gintCurrentDeviceNo))
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device DTR error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            OpenUSBDevice = True
        Catch ex As Exception
            ' An exception is shown and logged, and the function still returns False.
            MessageBox.Show(ex.Source & ": " & ex.Message)
            ErrorLogWrite(strProcedureName, ex.Source & ": " & ex.Message)
        End Try
    End Function

    Friend Sub CloseUSBDevice()
        Dim strProcedureName As String = "USBCommGlobal_CloseUSBDevice"

        Try
            ' The handle is zeroed only when the close succeeds. If the close fails, the slot
            ' keeps its nonzero handle and the timer goes on polling it.
            FT_Status = FT_Close(FT_CurrentHandle(gintCurrentDeviceNo))
            If FT_Status <> FT_OK Then Exit Sub
            FT_CurrentHandle(gintCurrentDeviceNo) = 0

        Catch ex As Exception
            MessageBox.Show(ex.Source & ": " & ex.Message)
            ErrorLogWrite(strProcedureName, ex.Source & ": " & ex.Message)
        End Try

    End Sub

    Friend Function WriteUSBString(ByVal strOutput As String) As Integer
        ' The byte count the driver reports is written into the function's return variable. The
        ' send is logged even when the write fails.
        FT_Status = FT_Write_String(FT_CurrentHandle(gintCurrentDeviceNo), strOutput, Len(strOutput), WriteUSBString)
        If gflagCommLogging Then CommLogWrite("Send: " & strOutput)
        If FT_Status <> FT_OK Then
            MessageBox.Show("WriteUSBString!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Function

    Friend Function ReadUSBString(ByRef strInput As String) As Integer
        Dim strProcedureName As String = "USBCommGlobal_ReadUSBString"

        FT_Status = FT_GetQueueStatus(FT_CurrentHandle(gintCurrentDeviceNo), FT_RxQ_Bytes)
        If FT_Status <> FT_OK Then
            MessageBox.Show("FT_GetQueueStatus!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        If FT_RxQ_Bytes > 0 Then
            ' The buffer holds one more character than is requested, so strInput keeps a trailing
            ' pad space after the bytes read. When the queue is empty, strInput is left unchanged
            ' and 0 is returned.
            strInput = Space(FT_RxQ_Bytes + 1)
            FT_Status = FT_Read_String(FT_CurrentHandle(gintCurrentDeviceNo), strInput, FT_RxQ_Bytes, ReadUSBString)
            If Not FT_Status = FT_OK Then
                ErrorLogWrite(strProcedureName, "FT_Read_String error " & FT_Status.ToString)
                ' Closing the device clears the handle, which stops the timer from polling the
                ' device until it is reopened.
                CloseUSBDevice()
            End If
        End If

    End Function

    Friend Function USBInBufferCount() As Integer

        FT_Status = FT_GetQueueStatus(FT_CurrentHandle(gintCurrentDeviceNo), FT_RxQ_Bytes)
        If FT_Status <> FT_OK Then
            MessageBox.Show("FT_GetQueueStatus!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        ' The count of bytes waiting in the receive queue, as last reported by the driver.
        USBInBufferCount = FT_RxQ_Bytes

    End Function

    Friend Sub CommunicationGlobalTimer()
        Dim strProcedureName As String = "USBCommGlobal_CommunicationGlobalTimer"
        ' Records how far the tick got, and is added to the exception log entry as "#n".
        Dim intfunc As Integer = 0
        Dim strInput As String
        Dim bytCS As Byte
        Dim intTXBegin As Integer, intTXEnd As Integer
        Dim intByteRead As Integer

        Try
            ' Polls only while the current slot's handle is nonzero, so a closed device makes
            ' every tick do nothing.
            If FT_CurrentHandle(gintCurrentDeviceNo) Then
                intfunc = 1
                FT_Status = FT_GetQueueStatus(FT_CurrentHandle(gintCurrentDeviceNo), FT_RxQ_Bytes)
                intfunc = 2
                If FT_Status = FT_OK Then
                    intfunc = 3
                    If FT_RxQ_Bytes > 0 Then
                        strInput = Space(FT_RxQ_Bytes + 1)
                        FT_Status = FT_Read_String(FT_CurrentHandle(gintCurrentDeviceNo), strInput, FT_RxQ_Bytes, intByteRead)
                        intfunc = 4
                        If FT_Status = FT_OK Then
                            intfunc = 5
                            ' Only the bytes read are taken, which drops the padding from
                            ' Space(n + 1) and keeps any spaces in the received data. The log line
                            ' below gets strInput as it was read.
                            _strBuffer = _strBuffer & Left(strInput, intByteRead)

                            If gflagCommLogging Then CommLogWrite("Receive: " & strInput)

                            ' A frame is STX up to the first ETX after it. Until one is complete
                            ' the buffer is kept, so a frame split across timer ticks is joined
                            ' on a later tick.
                            intTXBegin = InStr(_strBuffer, STX)
                            ' When there is no STX, InStr returns 0 and the ETX search starts at
                            ' position 1. The test below then rejects the pair because intTXBegin
                            ' is 0.
                            intTXEnd = InStr(intTXBegin + 1, _strBuffer, ETX)
                            ' The flags are cleared whenever bytes arrive, so each flag reflects
                            ' only the latest read.
                            gflagAck = False
                            gflagNAck = False
                            gflagBusy = False
                            ' Only the first complete frame is taken on each tick. A second
                            ' complete frame waits in the buffer until a later tick brings more
                            ' bytes, because the buffer is examined only when new data arrives.
                            If intTXBegin > 0 And intTXEnd > intTXBegin Then
                                ' The three characters before ETX are the checksum in decimal.
                                ' Example: STX at 1, ETX at 7 gives checksum from positions 4 to 6
                                ' and payload from positions 2 to 3 (length 7 - 1 - 4 = 2). For
                                ' payload "AB" that is 65 + 66 = 131.
                                ' What follows ETX stays in the buffer: the start of the next frame,
                                ' or an ACK, NAK or CAN that the tests below take at once.
                                bytCS = CByte(Mid(_strBuffer, intTXEnd - 3, 3))
                                strInput = Mid(_strBuffer, intTXBegin + 1, intTXEnd - intTXBegin - 4)
                                ' The frame is removed from the buffer before its checksum is
                                ' tested, so a frame that fails the check is dropped rather than
                                ' tried again.
                                _strBuffer = Mid(_strBuffer, intTXEnd + 1)
                                If Checksum(strInput) = bytCS Then
                                    Read2000GlobalMessage(strInput)
                                Else
                                    MessageBox.Show("Checksum Error!  " & Checksum(strInput).ToString & " >< " & bytCS.ToString)
                                End If
                            End If
                            ' ACK, NAK and CAN are searched for anywhere in what is left, in that
                            ' order of priority. A match throws away the whole buffer, including
                            ' any partial frame after it.
                            If InStr(_strBuffer, ACK) > 0 Then
                                gflagAck = True
                                _strBuffer = Nothing
                            ElseIf InStr(_strBuffer, NAK) > 0 Then
                                gflagNAck = True
                                _strBuffer = Nothing
                            ElseIf InStr(_strBuffer, CAN) > 0 Then
                                gflagBusy = True
                                _strBuffer = Nothing
                            End If
                        Else
                            ErrorLogWrite(strProcedureName, "FT_Read_String error " & FT_Status.ToString)
                            ' Closing the device zeroes the handle, so the check at the top skips
                            ' every later poll until the device is reopened.
                            CloseUSBDevice()
                        End If
                    End If
                Else
                    ' A failed queue query closes the device, which stops polling until
                    ' OpenUSBDevice runs again.
                    ErrorLogWrite(strProcedureName, "FT_GetQueueStatus error " & FT_Status.ToString)
                    CloseUSBDevice()
                End If
            End If
        Catch ex As Exception
            ' A frame that can't be taken apart is dropped, so the next read does not fail on it again.
            _strBuffer = Nothing
            ErrorLogWrite(strProcedureName, ex.Source & ": " & ex.GetType.ToString & "/" & ex.Message & " #" & intfunc.ToString)

            MessageBox.Show(LanguageGlobal.gstrLge_UnexpectedError & ":" & ex.GetType.ToString & "/" & ex.Message & "/" & strProcedureName, "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Takes the MFM 2000 reply :MEAS:SPECT rms;highest;its Hz;second;its Hz;295 codes into band 1
    ''' of the current position of gclsCurrentMeasurement.
    ''' </summary>
    Friend Sub Read2000GlobalMessage(ByVal strMessage As String)
        Dim strFields() As String
        Dim strCodes() As String
        Dim intLoop As Integer

        ' Any message other than the spectrum reply is ignored. Mid from position 13 skips the
        ' 12-character prefix ":MEAS:SPECT ".
        If Not strMessage.StartsWith(":MEAS:SPECT ") Then Exit Sub
        strFields = Split(Mid(strMessage, 13), ";")
        ' Field 5 holds the comma-separated codes. A reply with fewer than six fields, or fewer
        ' than 295 codes, throws; when this runs from the timer, that exception reaches the
        ' timer's Catch, which clears the buffer.
        strCodes = Split(strFields(5), ",")
        With gclsCurrentMeasurement
            .RMSValue(gintCurrentViewPositionNo, 1) = DeviceNumber(strFields(0))
            .HighValue(gintCurrentViewPositionNo, 1) = DeviceNumber(strFields(1))
            .FreqHiValue(gintCurrentViewPositionNo, 1) = DeviceNumber(strFields(2))
            .SecondValue(gintCurrentViewPositionNo, 1) = DeviceNumber(strFields(3))
            .FreqSecondValue(gintCurrentViewPositionNo, 1) = DeviceNumber(strFields(4))
            ' Code n is taken from strCodes(n - 1), so codes past the 295th are ignored.
            For intLoop = 1 To 295
                .MeasValue(gintCurrentViewPositionNo, 1, intLoop) = CInt(strCodes(intLoop - 1))
            Next
            ' Stamps the position with the local time at which the reply was parsed.
            .MeasPositionDate(gintCurrentViewPositionNo) = Now
        End With
    End Sub

    ''' <summary>
    ''' A number sent by the meter, with "." as its decimal point.
    ''' </summary>
    Private Function DeviceNumber(ByVal strNumber As String) As Single
        ' Under a culture whose decimal separator is a comma, "1.25" becomes "1,25" before CSng
        ' parses it. Under a dot culture the text does not change.
        Return CSng(Replace(strNumber, ".", DecimalSeparator()))
    End Function

    Friend Function Checksum(ByVal strText As String) As Byte
        Dim idx As Integer
        Dim checks As Int64
        Dim strProcedureName As String = "USBCommGlobal_Checksum"

        Try
            checks = 0
            ' Asc of Mid from idx gives the code of the character at idx. An empty string skips
            ' the loop and gives 0.
            For idx = 1 To Len(strText)
                checks += Asc(Mid(strText, idx))
            Next
            ' The sum of character codes modulo 256. For example, "zzz" gives 122 * 3 = 366 and
            ' 366 Mod 256 = 110. The Int64 sum does not overflow before the Mod is taken. If an
            ' exception is logged, the result is 0, the Byte default.
            Checksum = CByte(checks Mod 256)
        Catch ex As Exception
            ErrorLogWrite(strProcedureName, ex.Source & ": " & ex.GetType.ToString & "/" & ex.Message)
        End Try

    End Function

    Friend Sub CommLogWrite(ByVal strCommString As String)
        Dim myFileStream As System.IO.StreamWriter
        Dim strFullFileName As String
        Dim strProcedureName As String = "USBCommGlobal_CommLogWrite"

        ' Always writes to Comm.log beside the executable. Each call opens, appends one line
        ' stamped to the second, and closes the file.
        strFullFileName = Application.StartupPath & "\Comm.log"

        Try
            myFileStream = System.IO.File.AppendText(strFullFileName)
            myFileStream.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & ", " & strCommString)
            myFileStream.Flush()
            myFileStream.Close()
        Catch ex As Exception
            MessageBox.Show(LanguageGlobal.gstrLge_UnexpectedError & ":" & ex.GetType.ToString & "/" & ex.Message & "/" & strProcedureName, "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs after every write, whether it succeeded or failed, and waits until pending
            ' finalizers have finished.
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    Friend Function DecimalSeparator() As String
        ' Formats 0.5 under the current culture, as "0.5" or "0,5", and takes the second character
        ' as the separator.
        Return Mid(0.5.ToString, 2, 1)
    End Function

    Private Function ProgramIsAlreadyRunning() As Boolean
        Dim AllMyProcesses() As System.Diagnostics.Process

        AllMyProcesses = System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)
        ' The list includes the current process. One instance gives one element and UBound 0, so
        ' the result is False; a second instance makes UBound 1.
        If UBound(AllMyProcesses) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
