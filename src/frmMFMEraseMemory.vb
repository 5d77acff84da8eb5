''' <summary>
''' Dialog that erases the meter's stored measurements. Its designer timer ticks every 10 ms from
''' load, sends :SYST:ERASE; and closes the form once the meter answers with ACK.
''' </summary>
Friend Class frmMFMEraseMemory
    '+++ Version 1.0.3056 +++

    '+++ Started 2011.08.17 +++

    '--- Last updated 2011.08.24 ---

    '++++++++++ Commands to MFM device ++++++++++

#Region "Global declarations"

    ''' <summary>
    ''' Prefix of the error-log locations, for example frmMFMEraseMemory_OpenUSBDevice.
    ''' </summary>
    Private Const c_frmName As String = "frmMFMEraseMemory"

    Private dteCommTimeOut_p1 As Date 'Remeber time when command was sent
    Private flagWaitAnswer As Boolean 'True if waiting for MFM device answer 
    ''' <summary>
    ''' Stays set until an ACK arrives or the device can't be opened. NAK, CAN, a timeout or a
    ''' failed read leave it set, so the tick sends the command again.
    ''' </summary>
    Private flagEraseCmd As Boolean 'True if send the erase command
    Private intCommSteps As Integer 'Index of actual communication step

    Private Const c_CmdSteps_STX As Integer = 0
    Private Const c_CmdSteps_Cmd As Integer = 1
    Private Const c_CmdSteps_Checksum As Integer = 2
    Private Const c_CmdSteps_End As Integer = 3

#End Region

#Region " Windows Form Designer generated code "

#End Region

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
        gfrmMFMEraseMemory = Nothing
    End Sub

    Private Sub frmMFMEraseMemory_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Cursor = Cursors.WaitCursor
        flagEraseCmd = True
        If Not gflagDeviceLicence Then
            LicenceMessage()
            Exit Sub
        End If

        Me.Text = "Erasing memory"
        lblStatus.Visible = True


        CommLogWrite(Now.ToString & " Erasing...")

    End Sub

    Private Sub MFM_CommandSend(ByVal strCommand As String)

        Dim lngBytesWritten As Integer

        ' The send time and wait flag are set before writing, so a failed write still ends through
        ' the 2-second timeout.
        dteCommTimeOut_p1 = Now   'Start measurement of time when command was sent to the MFM device
        flagWaitAnswer = True

        FT_Status = FT_Write_String(FT_Handle, strCommand, Len(strCommand), lngBytesWritten)

        If gflagCommLogging Then
            CommLogWrite("Send: " & strCommand)
        End If

        If FT_Status <> FT_OK Then 'USB communication error
            MessageBox.Show("FT_Write_String error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub

    Private Sub tmrEraseMemory_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrEraseMemory.Tick

        Dim strCommand As String
        Static flagCommandConfirmed As Boolean

        ' Stopped during the tick so that ticks cannot run again while a message box from this
        ' tick is open. Re-enabling at the end restarts the 10 ms interval; a tick that closes the form
        ' leaves it stopped.
        tmrEraseMemory.Enabled = False

        MFM_USB_CommunicationTimer()


        ' Sent only when no answer is pending. OpenUSBDevice reopens, resets and purges the device
        ' before every attempt, including a resend after NAK, CAN or timeout.
        If flagEraseCmd And Not flagWaitAnswer Then 'Send erase memory commanad
            strCommand = ":SYST:ERASE;"
            If OpenUSBDevice(gstrUSBDeviceName(gintCurrentDeviceNo), 115000) = True Then
                ' The frame is STX, the command, the checksum of the command text only as three
                ' digits, then ETX. A checksum of 7 is sent as 007.
                Call MFM_CommandSend(STX & strCommand & Format(Checksum(strCommand), "000") & ETX)
            Else
                ' Without the device the erase is given up: the next tick closes the form.
                flagEraseCmd = False
            End If
            ' This marks the command as attempted. The form still closes only after an ACK, or a
            ' device that could not be opened, has cleared flagEraseCmd.
            flagCommandConfirmed = True
        ElseIf flagCommandConfirmed And Not flagWaitAnswer Then
            'Erase complete or given up, close the form
            Me.Close()
            gfrmMFMEraseMemory = Nothing
            Exit Sub
        End If

        ' Undoes the wait cursor set in Load.
        Me.Cursor = Cursors.Default

        tmrEraseMemory.Enabled = True


    End Sub

    Private Sub MFM_USB_CommunicationTimer()

        Dim lngBytesRead As Integer

        Const c_ErrorLocation As String = c_frmName & "_" & "CommunicationTimer"

        Dim intCommunicationError As Integer

        ' Static so that an answer split over several reads builds up across ticks. It is cleared
        ' only when ACK, NAK or CAN is found, or on timeout.
        Static strMFM_AnswerString As String 'Content of received string
        Dim intStopCharInRxBuffer As Integer
        Dim intStartCharInRxBuffer As Integer 'start character in the input buffer

        Try

            ' Step marker added to the error log on an exception. For example, #3 means the
            ' exception was thrown while allocating or reading the receive buffer.
            intCommunicationError = 0

            If FT_Handle <> 0 Then
                intCommunicationError = 1
                FT_Status = FT_GetQueueStatus(FT_Handle, FT_RxQ_Bytes)
                intCommunicationError = 2
                If FT_Status = FT_OK Then
                    intCommunicationError = 3
                    If FT_RxQ_Bytes > 0 Then
                        ' The buffer is one character longer than the read. Trim below drops the
                        ' unused padding, and with it any leading or trailing spaces in the data.
                        Dim sTemp As String = Space(FT_RxQ_Bytes + 1)
                        FT_Status = FT_Read_String(FT_Handle, sTemp, FT_RxQ_Bytes, lngBytesRead)
                        intCommunicationError = 4
                        If FT_Status = FT_OK Then
                            intCommunicationError = 5

                            strMFM_AnswerString = strMFM_AnswerString & Trim(sTemp)
                            If gflagCommLogging Then
                                CommLogWrite("Receive: " & strMFM_AnswerString)
                            End If

                            intStartCharInRxBuffer = InStr(strMFM_AnswerString, STX)
                            intStopCharInRxBuffer = InStr(strMFM_AnswerString, ETX)

                            ' The answer flags are reset on every read, so they describe only the
                            ' latest answer.
                            gflagAck = False
                            gflagNAck = False
                            gflagBusy = False
                            ' ACK is tested before NAK and CAN, so it wins when several arrive in
                            ' one buffer. Only ACK clears flagEraseCmd. NAK and CAN just end the
                            ' wait, and the next tick sends the erase command again.
                            If InStr(strMFM_AnswerString, ACK) > 0 Then
                                gflagAck = True
                                strMFM_AnswerString = Nothing
                                flagWaitAnswer = False
                                flagEraseCmd = False
                            ElseIf InStr(strMFM_AnswerString, NAK) > 0 Then
                                gflagNAck = True
                                strMFM_AnswerString = Nothing
                                flagWaitAnswer = False
                            ElseIf InStr(strMFM_AnswerString, CAN) > 0 Then
                                gflagBusy = True
                                strMFM_AnswerString = Nothing
                                flagWaitAnswer = False
                            End If

                        Else
                            ErrorLogWrite(c_ErrorLocation, "FT_Read_String error " & FT_Status.ToString)
                            ' The device is closed and the wait ends, so the next tick sends the
                            ' command again on a reopened device.
                            CloseUSBDevice() 'Error in the Read string
                            flagWaitAnswer = False
                        End If
                    Else
                        ' The timeout is only checked when nothing is queued. After 2 s the
                        ' partial answer is dropped and the wait ends. flagEraseCmd stays set, so
                        ' the command is sent again.
                        If DateDiff(DateInterval.Second, dteCommTimeOut_p1, Now) >= 2 Then 'MFM time-out timer
                            strMFM_AnswerString = Nothing
                            flagWaitAnswer = False
                        End If
                    End If

                Else 'Error in the FT_GetQueueStatus call
                    ErrorLogWrite(c_ErrorLocation, "FT_GetQueueStatus error " & FT_Status.ToString)
                    CloseUSBDevice() 'Error in the FT_GetQueuestatus call
                    flagWaitAnswer = False
                End If
            End If

        Catch exc As Exception
            ErrorLogWrite(c_ErrorLocation, exc.Source & ": " & exc.GetType.ToString & "/" & exc.Message & " #" & intCommunicationError.ToString)
            MessageBox.Show(gstrLge_UnexpectedError & ":" & exc.GetType.ToString & "/" & exc.Message & "/" & c_ErrorLocation, "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    Private Function OpenUSBDevice(ByVal strSerialNumber As String, ByVal intBaudrate As Integer) As Boolean

        'Open port
        'Set Baudrate
        'Set databits
        'Set stopbits
        'Set parity
        'Set flow control settings
        'Set Request to send
        'Set Data terminal ready

        Const c_ErrorLocation As String = c_frmName & "_" & "OpenUSBDevice"

        OpenUSBDevice = False
        Try

            ' Any previous handle is closed first so only one is held. A failing step below
            ' returns False with the new handle still open, and the next call closes it.
            If FT_Handle <> 0 Then CloseUSBDevice()
            FT_Status = FT_OpenBySerialNumber(strSerialNumber, FT_OPEN_BY_SERIAL_NUMBER, FT_Handle)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            FT_Status = FT_ResetDevice(FT_Handle)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device reset error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            ' Purged after the reset so bytes left from an earlier exchange cannot be read as the
            ' answer to this command.
            FT_Status = FT_Purge(FT_Handle, FT_PURGE_RX Or FT_PURGE_TX)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device purge error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            FT_Status = FT_SetBaudRate(FT_Handle, intBaudrate)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device baudrate error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            FT_Status = FT_SetDataCharacteristics(FT_Handle, FT_DATA_BITS_8, FT_STOP_BITS_1, FT_PARITY_NONE)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device parameter error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            ' Hardware RTS/CTS handshaking. The XON/XOFF characters passed here are only used in
            ' XON/XOFF mode.
            FT_Status = FT_SetFlowControl(FT_Handle, FT_FLOW_RTS_CTS, FT_XON, FT_XOFF)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device flow error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            FT_Status = FT_SetRts(FT_Handle)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device RTS error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            FT_Status = FT_SetDtr(FT_Handle)
            If FT_Status <> FT_OK Then
                MessageBox.Show("USB device DTR error!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If

            OpenUSBDevice = True

        Catch exc As Exception
            MessageBox.Show(exc.Source & ": " & exc.Message)
            ErrorLogWrite(c_ErrorLocation, exc.Source & ": " & exc.Message)
        End Try


    End Function

    Private Sub CloseUSBDevice()

        Const c_ErrorLocation As String = c_frmName & "_" & "CloseUSBDevice"

        Try

            'Close USB device
            FT_Status = FT_Close(FT_Handle)
            ' The handle is only cleared after a successful close. On failure it keeps its value.
            If FT_Status <> FT_OK Then Exit Sub 'Error in the close
            FT_Handle = 0

        Catch exc As Exception
            MessageBox.Show(exc.Source & ": " & exc.Message)
            ErrorLogWrite(c_ErrorLocation, exc.Source & ": " & exc.Message)
        End Try

    End Sub

    Private Sub CmdEraseMemoryClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Me.Close()
        gfrmMFMEraseMemory = Nothing

    End Sub

End Class
