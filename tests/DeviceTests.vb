''' <summary>
''' Drives the meter communication against a device file written by WriteDeviceFile from lines such
''' as SERIAL M1 and READING followed by values. Tests open a device by serial, send framed commands
''' with Send, then call CommunicationGlobalTimer inside WaitFor until a flag or a stored value
''' shows the reply was handled, and close the device before asserting. The checks cover a chosen
''' device surviving ReadConfiguration, readings landing in the current view position, recovery
''' after a partly lost reply, the ACK and NAK flags, and refusal of an unknown serial.
''' </summary>
Public Class DeviceTests

    ''' <summary>
    ''' Frames a command as STX, the command, its checksum as three zero-padded digits (a checksum
    ''' of 7 becomes 007), then ETX.
    ''' </summary>
    Friend Shared Sub Send(ByVal strCommand As String)
        WriteUSBString(STX & strCommand & Format(Checksum(strCommand), "000") & ETX)
    End Sub

    <Fact>
    Public Sub TheDeviceChosenInTheFormIsKeptAfterARestart()
        StartProgram()
        WriteDeviceFile("SERIAL M1", "SERIAL M2")
        gintCurrentDeviceNo = 0
        Using frm As New frmMFMDevice
            frm.Show()
            Assert.Equal({"M1", "M2"}, frm.lstDevices.Items.Cast(Of String))
            frm.lstDevices.SelectedIndex = 1
            frm.btnSave.PerformClick()
        End Using
        ' Clearing the name first means M2 can only come back from the saved configuration.
        gstrUSBDeviceName(0) = ""
        ReadConfiguration()
        Assert.Equal("M2", gstrUSBDeviceName(0))
        Using frm As New frmEFMDevice
            frm.Show()
            Assert.Equal("M2", frm.lstDevices.SelectedItem)
        End Using
    End Sub

    <Fact>
    Public Sub MeasuringFillsTheCurrentPositionFromTheMeter()
        StartProgram()
        WriteDeviceFile("SERIAL M1", "READING 12.5;10.25;50.0;3.5;150.0;" & Spectrum())
        gintCurrentViewPositionNo = 2
        Assert.True(OpenUSBDevice("M1", 115000))
        Send(":MEAS:SPECT?")
        ' The timer is run by hand in the wait loop; the date of position 2 is set once the reply
        ' has been stored.
        Assert.True(WaitFor(Function()
                                CommunicationGlobalTimer()
                                Return gclsCurrentMeasurement.MeasPositionDate(2) <> Nothing
                            End Function))
        CloseUSBDevice()
        Assert.Equal(12.5F, gclsCurrentMeasurement.RMSValue(2, 1))
        Assert.Equal(10.25F, gclsCurrentMeasurement.HighValue(2, 1))
        Assert.Equal(150.0F, gclsCurrentMeasurement.FreqSecondValue(2, 1))
        ' Spectrum bin 6 holds 140 and bin 295 holds 0, and position 1 stays empty, so the reading
        ' went only to the current view position.
        Assert.Equal(140, gclsCurrentMeasurement.MeasValue(2, 1, 6))
        Assert.Equal(0, gclsCurrentMeasurement.MeasValue(2, 1, 295))
        Assert.Equal(0.0F, gclsCurrentMeasurement.RMSValue(1, 1))
    End Sub

    <Fact>
    Public Sub AFrameAfterAReplyWhoseStartWasLostAndAnAckReadWithItAreTaken()
        Dim strLost As String = Space(20)
        Dim intRead As Integer

        StartProgram()
        WriteDeviceFile("SERIAL M1", "READING 12.5;10.25;50.0;3.5;150.0;" & Spectrum())
        gintCurrentViewPositionNo = 3
        Assert.True(OpenUSBDevice("M1", 115000))
        Send(":MEAS:SPECT?")
        ' The bytes queued at this moment are read straight from the driver, so the program never
        ' sees the start of the first reply; the next reply and the ACK of the erase must still be
        ' taken.
        FT_GetQueueStatus(FT_CurrentHandle(0), FT_RxQ_Bytes)
        FT_Read_String(FT_CurrentHandle(0), strLost, FT_RxQ_Bytes, intRead)
        Send(":MEAS:SPECT?")
        Send(":SYST:ERASE;")
        Assert.True(WaitFor(Function()
                                CommunicationGlobalTimer()
                                Return gflagAck
                            End Function))
        CloseUSBDevice()
        Assert.Equal(12.5F, gclsCurrentMeasurement.RMSValue(3, 1))
    End Sub

    <Fact>
    Public Sub AckAndNakSetTheirFlags()
        StartProgram()
        WriteDeviceFile("SERIAL M1")
        Assert.True(OpenUSBDevice("M1", 115000))
        Send(":SYST:ERASE;")
        Assert.True(WaitFor(Function()
                                CommunicationGlobalTimer()
                                Return gflagAck
                            End Function))
        Send(":NO:SUCH?")
        Assert.True(WaitFor(Function()
                                CommunicationGlobalTimer()
                                Return gflagNAck
                            End Function))
        ' After the NAK, the ACK flag from the erase must no longer be set.
        Assert.False(gflagAck)
        CloseUSBDevice()
    End Sub

    <Fact>
    Public Sub AnUnknownSerialDoesNotOpen()
        StartProgram()
        WriteDeviceFile("SERIAL M1")
        Assert.False(OpenUSBDevice("M2", 115000))
        ' A failed open leaves the first handle at 0 and is reported in exactly one message box.
        Assert.Equal(0, FT_CurrentHandle(0))
        Assert.Equal(1, MessageBoxCount)
    End Sub

End Class
