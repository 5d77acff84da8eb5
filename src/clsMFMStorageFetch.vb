' Pulls every spectrum held in the measurement device's storage over a USB serial link, saves them
' to a file and then erases the device store. StorageFetchInit opens the device, sends a status
' query and arms the fetch. The caller then calls StorageFetchTimer repeatedly, and each tick
' first drains and parses incoming bytes through CommunicationTimer before choosing the next
' command. OpenUSBDevice reopens the port before every command, and SendUSBString raises
' mblnFirstAnswer until a frame, an ACK/NAK/CAN byte or two seconds of silence clears it, so the
' timer sends only while no reply is pending.
Option Strict Off
Option Explicit On
Partial Friend Class clsMFMStorageFetch
    '******************************************************************************
    'PURPOSE: Class module to fetch data from the measurement storage
    'GLOBALS: none
    'EXTERNS: none
    '******************************************************************************
    Private Const mstrModName As String = "clsMFMStorageFetch"

    ''' <summary>
    ''' Reports whether a fetch is running; StorageFetchTimer sets it False when it finishes but
    ''' never reads it, so the caller decides whether to keep ticking.
    ''' </summary>
    Private mblnInProgress As Boolean
    ''' <summary>
    ''' Time of the last send; CommunicationTimer drops a pending reply once two seconds have passed
    ''' from it with an empty receive queue.
    ''' </summary>
    Private mdtmPrevious As Date
    ''' <summary>
    ''' True from each send until a reply or the timeout clears it; while True, StorageFetchTimer
    ''' sends no fetch or erase command.
    ''' </summary>
    Private mblnFirstAnswer As Boolean
    ''' <summary>
    ''' Set once the file is written; an ACK clears it again, which tells the timer the erase was
    ''' accepted.
    ''' </summary>
    Private mblnLoggingDone As Boolean
    Private mblnLoggingStoreDelete As Boolean
    ''' <summary>
    ''' Spectrum to request next; StorageFetchTimer only reads it, and a value above
    ''' mintStoredSpectrumCount moves on to writing the file.
    ''' </summary>
    Private mintCurrentSpectrumNo As Integer
    Private mdtmStartDate(3, 8500) As Date
    Private mintSpectrumSettings(3) As Integer
    ''' <summary>
    ''' -1 while unknown, 0 when the device holds nothing, above 0 when spectra are to be fetched;
    ''' with 3, numbers 1 to 3 are requested and 4 triggers the file write.
    ''' </summary>
    Private mintStoredSpectrumCount As Integer
    Private mstrStatusText As String
    ''' <summary>
    ''' Receive buffer kept across ticks, so a reply split over several reads is joined before
    ''' parsing.
    ''' </summary>
    Private mstrUSBAnswer As String

    Friend Property InProgress() As Boolean
        Get
            InProgress = mblnInProgress
        End Get
        Set(ByVal Value As Boolean)
            mblnInProgress = Value
        End Set
    End Property

    Friend Property CurrentSpectrumNo() As Integer
        Get
            CurrentSpectrumNo = mintCurrentSpectrumNo
        End Get
        Set(ByVal Value As Integer)
            mintCurrentSpectrumNo = Value
        End Set
    End Property

    Friend Property StoredSpectrumCount() As Integer
        Get
            StoredSpectrumCount = mintStoredSpectrumCount
        End Get
        Set(ByVal Value As Integer)
            mintStoredSpectrumCount = Value
        End Set
    End Property
    Friend Property StatusText() As String
        Get
            StatusText = mstrStatusText
        End Get
        Set(ByVal Value As String)
            mstrStatusText = Value
        End Set
    End Property


    Friend Sub StorageFetchInit()
        Dim strFunction As String = ":STAT:SYST?"

        ' Without a device licence the fetch never starts and no state changes.
        If Not gflagDeviceLicence Then
            LicenceMessage()
            Exit Sub
        End If

        ' Each frame is STX, the command text, its checksum as three digits and ETX; a checksum of
        ' 7 is sent as 007.
        If OpenUSBDevice(gstrUSBDeviceName(gintCurrentDeviceNo), 115000) Then
            Call SendUSBString(STX & strFunction & Format(Checksum(strFunction), "000") & ETX)
        Else
            ' Without the device the fetch ends at once, saying why.
            mblnInProgress = False
            mstrStatusText = "USB device error!"
            Exit Sub
        End If

        ' With the counts at -1, StorageFetchTimer only polls for replies until
        ' mintStoredSpectrumCount becomes 0 or more.
        mintStoredSpectrumCount = -1
        mintCurrentSpectrumNo = -1
        mblnInProgress = True
        mblnLoggingDone = False
        mblnLoggingStoreDelete = False
        CommLogWrite(Now.ToString & " Loading...")
        mstrStatusText = "Loading..."
    End Sub

    Friend Sub StorageFetchTimer()
        Dim strFunction As String = Nothing

        ' Replies are parsed first, so the branches below see whatever arrived since the last
        ' tick.
        CommunicationTimer()

        If mintStoredSpectrumCount > 0 Then
            ' One spectrum is requested per tick; with count 5 and current 2 it sends
            ' :FETC:SPECT:STOR?2; and waits. If the port cannot be opened nothing is sent,
            ' mblnFirstAnswer stays False and the next tick tries again.
            If mintCurrentSpectrumNo > 0 And mintCurrentSpectrumNo <= mintStoredSpectrumCount And Not mblnFirstAnswer Then
                strFunction = ":FETC:SPECT:STOR?" & mintCurrentSpectrumNo.ToString & ";"
                If OpenUSBDevice(gstrUSBDeviceName(gintCurrentDeviceNo), 115000) Then
                    Call SendUSBString(STX & strFunction & Format(Checksum(strFunction), "000") & ETX)
                End If
            ElseIf mintCurrentSpectrumNo > mintStoredSpectrumCount And Not mblnLoggingDone And Not mblnLoggingStoreDelete Then
                StoredMeasurementFileWrite(mintStoredSpectrumCount)
                CommLogWrite(Now.ToString & " Loading done!")
                mstrStatusText = "Loading done!"
                mblnLoggingDone = True
            ElseIf mblnLoggingDone And Not mblnFirstAnswer Then
                ' An ACK to the erase clears mblnLoggingDone, so the next tick reaches the final
                ' branch; any other reply leaves it set and the erase is sent again on the next
                ' idle tick.
                strFunction = ":SYST:ERASE;"
                If OpenUSBDevice(gstrUSBDeviceName(gintCurrentDeviceNo), 115000) Then
                    Call SendUSBString(STX & strFunction & Format(Checksum(strFunction), "000") & ETX)
                End If
                mblnLoggingStoreDelete = True
            ElseIf mblnLoggingStoreDelete And Not mblnFirstAnswer Then
                ' With the count back at -1, later ticks only poll and change nothing.
                mintStoredSpectrumCount = -1
                mblnInProgress = False
            End If
        ElseIf mintStoredSpectrumCount = 0 Then
            mstrStatusText = "No stored values!"
            mblnInProgress = False
        End If
    End Sub

    Private Sub SendUSBString(ByVal strFunction As String)
        Dim lngReceived As Integer

        ' The timestamp and pending flag are set even when the write fails, so a failed send can
        ' later be cleared by the two-second timeout.
        mdtmPrevious = Now
        mblnFirstAnswer = True

        ' btx000477
        FT_Status = FT_Write_String(FT_Handle, strFunction, Len(strFunction), lngReceived)
        If gflagCommLogging Then CommLogWrite("Send: " & strFunction)
        If FT_Status <> FT_OK Then
            MessageBox.Show("FT_Write_String error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
    End Sub

    Private Sub CommunicationTimer()
        Dim BytesReceived As Integer
        Dim lngPosStart, lngPosEnd As Integer
        Dim strFncName As String
        Dim RxBuffer As String
        Dim bytChecksum As Byte
        Dim lngRes As Integer

        strFncName = mstrModName & "_CommunicationTimer"

        lngRes = 0

        Try
            ' BTX000083
            ' Wait for full start end end characters (otherwise you can loose staring characters

            'Has valid handle
            If FT_Handle <> 0 Then

                lngRes = 1

                ' A zero byte count leads to the timeout check below instead of a read.
                FT_Status = FT_GetQueueStatus(FT_Handle, FT_RxQ_Bytes)

                lngRes = 2

                If FT_Status = FT_OK Then

                    lngRes = 3

                    If FT_RxQ_Bytes > 0 Then

                        ' The buffer is one byte longer than the queued count; only BytesReceived
                        ' of it is used.
                        RxBuffer = Space(FT_RxQ_Bytes + 1)

                        FT_Status = FT_Read_String(FT_Handle, RxBuffer, FT_RxQ_Bytes, BytesReceived)

                        lngRes = 4

                        ' btx000477
                        If FT_Status = FT_OK Then

                            lngRes = 5

                            ' Only the bytes read are taken, which drops the padding from Space
                            ' and keeps the spaces in the data. Data builds up across ticks until
                            ' a complete reply is present.
                            mstrUSBAnswer = mstrUSBAnswer & Left(RxBuffer, BytesReceived)

                            If gflagCommLogging Then CommLogWrite("Receive: " & mstrUSBAnswer)
                            ' ETX is searched only after the first STX, so an ETX lying before the
                            ' frame start is skipped.
                            lngPosStart = InStr(mstrUSBAnswer, STX)
                            lngPosEnd = InStr(lngPosStart + 1, mstrUSBAnswer, ETX)
                            gflagAck = False
                            gflagNAck = False
                            gflagBusy = False

                            If lngPosStart > 0 And lngPosEnd > 0 Then
                                ' The checksum is the three characters before ETX, and the payload
                                ' lies between STX and them. Example: STX at 1, ABC at 2 to 4, 123
                                ' at 5 to 7, ETX at 8 gives checksum 123 and payload length 8 - 1
                                ' - 4 = 3. Checksum text that is non-numeric or above 255 throws
                                ' into the Catch.
                                bytChecksum = CType(Mid(mstrUSBAnswer, lngPosEnd - 3, 3), Byte)
                                mstrUSBAnswer = Mid(mstrUSBAnswer, lngPosStart + 1, lngPosEnd - lngPosStart - 4)
                                If Checksum(mstrUSBAnswer) = bytChecksum Then
                                    CommunicationEvaluate(mstrUSBAnswer)
                                Else
                                    ErrorLogWrite(strFncName, "Checksum Error " & Checksum(mstrUSBAnswer).ToString & " >< " & bytChecksum.ToString)
                                End If
                                ' The whole buffer is cleared after a frame, whether or not the
                                ' checksum matched, and any bytes after its ETX are dropped
                                ' with it.
                                mstrUSBAnswer = Nothing
                                mblnFirstAnswer = False
                            ElseIf InStr(mstrUSBAnswer, ACK) > 0 Then
                                gflagAck = True
                                mstrUSBAnswer = Nothing
                                mblnFirstAnswer = False
                                mblnLoggingDone = False
                            ElseIf InStr(mstrUSBAnswer, NAK) > 0 Then
                                gflagNAck = True
                                mstrUSBAnswer = Nothing
                                mblnFirstAnswer = False
                            ElseIf InStr(mstrUSBAnswer, CAN) > 0 Then
                                gflagBusy = True
                                mstrUSBAnswer = Nothing
                                mblnFirstAnswer = False
                            End If
                        Else
                            ErrorLogWrite(strFncName, "FT_Read_String error " & FT_Status.ToString)
                            ' The device is closed, which clears the handle, so later ticks skip
                            ' polling and a new fetch can open it again.
                            CloseUSBDevice()
                            Exit Sub
                        End If
                    Else
                        ' A partial reply is discarded and the pending flag cleared so the timer
                        ' can send again.
                        If DateAndTime.DateDiff(DateInterval.Second, mdtmPrevious, Now) >= 2 Then
                            mstrUSBAnswer = Nothing
                            mblnFirstAnswer = False
                        End If
                    End If
                Else
                    ErrorLogWrite(strFncName, "FT_GetQueueStatus error " & FT_Status.ToString)
                    CloseUSBDevice()
                    Exit Sub
                End If

            End If

        Catch excError As Exception
            ' lngRes records how far the poll got (0 to 5), so the log shows which step threw. A
            ' reply that can't be taken apart is dropped, so the next tick does not fail on it again.
            mstrUSBAnswer = Nothing
            ErrorLogWrite(strFncName, excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message & " #" & lngRes.ToString)
            MessageBox.Show(LanguageGlobal.gstrLge_UnexpectedError & ":" & excError.GetType.ToString & "/" & excError.Message & "/" & strFncName, "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Function OpenUSBDevice(ByVal strSerial As String, ByVal lngBaud As Integer) As Boolean
        Dim strFncName As String

        strFncName = mstrModName & "_OpenUSBDevice"

        'Default failure condition
        OpenUSBDevice = False

        Try

            'Close device if open
            If FT_Handle <> 0 Then
                ' Closing first means every command starts on a freshly opened port, and a handle
                ' left open by an earlier failed setup step is released here.
                CloseUSBDevice()
            End If
            FT_Status = FT_OpenBySerialNumber(strSerial, FT_OPEN_BY_SERIAL_NUMBER, FT_Handle)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            ' btx000477
            FT_Status = FT_ResetDevice(FT_Handle)
            ' Any step failing after the open returns False with the handle still set; the next
            ' OpenUSBDevice call closes it.
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device reset error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            ' Reset and purge empty the driver's queues, so bytes not yet read when a command is
            ' sent are lost; mstrUSBAnswer itself is kept.
            FT_Status = FT_Purge(FT_Handle, FT_PURGE_RX Or FT_PURGE_TX)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device purge error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            'BW000299
            FT_Status = FT_SetBaudRate(FT_Handle, lngBaud)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device baudrate error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            FT_Status = FT_SetDataCharacteristics(FT_Handle, FT_DATA_BITS_8, FT_STOP_BITS_1, FT_PARITY_NONE)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device parameter error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            FT_Status = FT_SetFlowControl(FT_Handle, FT_FLOW_RTS_CTS, FT_XON, FT_XOFF)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device flow error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            FT_Status = FT_SetRts(FT_Handle)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device RTS error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            FT_Status = FT_SetDtr(FT_Handle)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device DTR error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            OpenUSBDevice = True

        Catch excError As Exception
            MessageBox.Show(excError.Source & ": " & excError.Message)
            ErrorLogWrite(strFncName, excError.Source & ": " & excError.Message)
        End Try

    End Function

    Private Sub CloseUSBDevice()
        Dim strFncName As String

        strFncName = mstrModName & "_CloseUSBDevice"

        Try

            FT_Status = FT_Close(FT_Handle)
            If FT_Status <> FT_OK Then
                Exit Sub
            End If
            ' The handle is zeroed only on a successful close; otherwise it keeps its value,
            ' CommunicationTimer keeps polling it and the next OpenUSBDevice tries to close it
            ' again.
            FT_Handle = 0

        Catch excError As Exception
            MessageBox.Show(excError.Source & ": " & excError.Message)
            ErrorLogWrite(strFncName, excError.Source & ": " & excError.Message)
        End Try

    End Sub

End Class
