''' <summary>
''' Tests importing the meter's stored spectra and erasing its memory, both reached from the main
''' window's menu and both held back by the device licence flag. StartLicensed writes the device
''' file with M3's serial line and the given stored entries, empties the storage folder and sets the
''' licence flag; StoredLines reads back which stored entries the device file still holds. Most
''' tests start an action, pump messages until gclsMFMStorageFetch stops or the erase form is gone,
''' then compare the storage folder and the device file.
''' </summary>
Public Class StorageFetchTests
    Private ReadOnly mstrStoragePath As String = IO.Path.Combine(TestFolder, "stored")

    ''' <summary>
    ''' The main window, with the meter M3 chosen and the licence flag set by the test itself.
    ''' </summary>
    Private Function StartLicensed(ByVal ParamArray strStored() As String) As frmMain
        Dim frm As New frmMain

        StartProgram()
        WriteDeviceFile({"SERIAL M3"}.Concat(strStored).ToArray)
        ' The folder is emptied each time, so that GetFiles(...).Single finds only the file
        ' written by this test.
        If IO.Directory.Exists(mstrStoragePath) Then IO.Directory.Delete(mstrStoragePath, True)
        IO.Directory.CreateDirectory(mstrStoragePath)
        gstructConfig.MeasStoragePath = mstrStoragePath
        gstrUSBDeviceName(0) = "M3"
        gflagDeviceLicence = True
        frm.Show()
        Return frm
    End Function

    Private Function StoredLines() As String()
        Return IO.File.ReadAllLines(Environment.GetEnvironmentVariable("MFM_DEVICE_FILE")).Where(Function(s) s.StartsWith("STORED")).ToArray
    End Function

    <Fact>
    Public Sub ImportWritesTheStoredSpectraToAFileAndErasesTheMeter()
        Using frm As frmMain = StartLicensed("STORED 1;2026-01-02 03:04:05;" & Spectrum(), "STORED 3;2026-02-03 04:05:06;" & Spectrum())
            frm.mnuFileImportFromInstrument.PerformClick()
            Assert.True(WaitFor(Function() Not gclsMFMStorageFetch.InProgress))
            ' Each line holds a running count, the meter's stored number, then the date and codes:
            ' stored entries 1 and 3 become lines starting 1;1 and 2;3.
            Assert.Equal({"1;1;2026-01-02 03:04:05;" & Spectrum(), "2;3;2026-02-03 04:05:06;" & Spectrum()}, _
                         IO.File.ReadAllLines(IO.Directory.GetFiles(mstrStoragePath).Single))
            ' After a full import the meter's memory is erased, so no STORED lines remain.
            Assert.Empty(StoredLines)
            Assert.True(WaitFor(Function() gfrmMFMStorageFetch.lblStatus.Text = "Loading done!"))
            gfrmMFMStorageFetch.btnClose.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub AnEmptyMemoryEndsTheImportAtOnce()
        Using frm As frmMain = StartLicensed()
            frm.mnuFileImportFromInstrument.PerformClick()
            Assert.True(WaitFor(Function() Not gclsMFMStorageFetch.InProgress))
            ' With nothing stored, no file is written.
            Assert.Equal("No stored values!", gclsMFMStorageFetch.StatusText)
            Assert.Empty(IO.Directory.GetFiles(mstrStoragePath))
            gfrmMFMStorageFetch.btnClose.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub AReplyWithAWrongChecksumIsLoggedAndNotTaken()
        ' The ETX inside the stored codes ends the frame early, so digits of the codes stand where the checksum should.
        Using frm As frmMain = StartLicensed("STORED 1;2026-01-02 03:04:05;1,2,123" & ETX & Spectrum())
            Dim intLogLength As Integer = LogText("Error.log").Length
            frm.mnuFileImportFromInstrument.PerformClick()
            ' The wait is for the error log to grow past its earlier length.
            Assert.True(WaitFor(Function() LogText("Error.log").Length > intLogLength))
            Assert.Contains("clsMFMStorageFetch_CommunicationTimer, Checksum Error", LogText("Error.log").Substring(intLogLength))
            ' The first spectrum is not taken, so the count stays at 1 and the memory is not
            ' erased.
            Assert.Equal(1, gclsMFMStorageFetch.CurrentSpectrumNo)
            gfrmMFMStorageFetch.btnClose.PerformClick()
            Assert.Single(StoredLines)
        End Using
    End Sub

    <Fact>
    Public Sub AnImportWithoutTheMeterEndsAtOnceSayingSo()
        Using frm As frmMain = StartLicensed()
            ' The device file names only M3, so choosing M9 stops the import before the click
            ' returns.
            gstrUSBDeviceName(0) = "M9"
            frm.mnuFileImportFromInstrument.PerformClick()
            Assert.False(gclsMFMStorageFetch.InProgress)
            Assert.True(WaitFor(Function() gfrmMFMStorageFetch.lblStatus.Text = "USB device error!"))
            gfrmMFMStorageFetch.btnClose.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub AnImportCutByUnpluggingTheMeterCanBeStartedAgainOnceItIsBack()
        Using frm As frmMain = StartLicensed("STORED 1;2026-01-02 03:04:05;" & Spectrum())
            frm.mnuFileImportFromInstrument.PerformClick()
            ' Rewriting the file without the serial line unplugs the meter; the wait is for
            ' FT_Handle to drop to 0.
            WriteDeviceFile("STORED 1;2026-01-02 03:04:05;" & Spectrum())
            Assert.True(WaitFor(Function() FT_Handle = 0))
            ' The meter is back with the same stored entry, and the second import writes it as a
            ' single line.
            WriteDeviceFile("SERIAL M3", "STORED 1;2026-01-02 03:04:05;" & Spectrum())
            gfrmMFMStorageFetch.btnClose.PerformClick()
            frm.mnuFileImportFromInstrument.PerformClick()
            Assert.True(WaitFor(Function() Not gclsMFMStorageFetch.InProgress))
            Assert.Equal({"1;1;2026-01-02 03:04:05;" & Spectrum()}, IO.File.ReadAllLines(IO.Directory.GetFiles(mstrStoragePath).Single))
            gfrmMFMStorageFetch.btnClose.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub EraseClosesItsFormOnTheAckAndTheMemoryIsEmpty()
        Using frm As frmMain = StartLicensed("STORED 1;2026-01-02 03:04:05;" & Spectrum())
            ' Every message box is answered Yes.
            AnswerMessageBoxes(DialogResult.Yes)
            frm.mnuFileConfigEraseUSBDevice.PerformClick()
            Assert.NotNull(gfrmMFMEraseMemory)
            ' The erase form goes away once the meter acknowledges, which clears
            ' gfrmMFMEraseMemory.
            Assert.True(WaitFor(Function() gfrmMFMEraseMemory Is Nothing))
            Assert.Empty(StoredLines)
        End Using
    End Sub

    <Fact>
    Public Sub EraseGivesUpWhenTheMeterIsUnpluggedWhileItWaits()
        Using frm As frmMain = StartLicensed("STORED 1;2026-01-02 03:04:05;" & Spectrum())
            AnswerMessageBoxes(DialogResult.Yes)
            frm.mnuFileConfigEraseUSBDevice.PerformClick()
            Assert.True(WaitFor(Function() StoredLines().Length = 0))
            ' A device file with no lines unplugs the meter while the form waits; two boxes are
            ' counted before the form is gone.
            WriteDeviceFile()
            Assert.True(WaitFor(Function() gfrmMFMEraseMemory Is Nothing))
            Assert.Equal(2, MessageBoxCount)
        End Using
    End Sub

    <Fact>
    Public Sub AnImportAfterTheEraseInTheSameRunWritesTheNewSpectraAndEnds()
        Using frm As frmMain = StartLicensed()
            AnswerMessageBoxes(DialogResult.Yes)
            frm.mnuFileConfigEraseUSBDevice.PerformClick()
            Assert.True(WaitFor(Function() gfrmMFMEraseMemory Is Nothing))
            WriteDeviceFile("SERIAL M3", "STORED 2;2026-03-04 05:06:07;" & Spectrum())
            frm.mnuFileImportFromInstrument.PerformClick()
            Assert.True(WaitFor(Function() Not gclsMFMStorageFetch.InProgress))
            ' The count restarts at 1, while the meter's own number 2 is kept.
            Assert.Equal({"1;2;2026-03-04 05:06:07;" & Spectrum()}, IO.File.ReadAllLines(IO.Directory.GetFiles(mstrStoragePath).Single))
            gfrmMFMStorageFetch.btnClose.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub WithoutTheLicenceImportAndEraseShowOnlyTheLicenceMessage()
        Using frm As frmMain = StartLicensed("STORED 1;2026-01-02 03:04:05;" & Spectrum())
            gflagDeviceLicence = False
            AnswerMessageBoxes(DialogResult.Yes)
            frm.mnuFileImportFromInstrument.PerformClick()
            frm.mnuFileConfigEraseUSBDevice.PerformClick()
            ' The two clicks raise three boxes between them, open neither form and leave the
            ' stored entry in place.
            Assert.Equal(3, MessageBoxCount)
            Assert.Null(gfrmMFMStorageFetch)
            Assert.Null(gfrmMFMEraseMemory)
            Assert.Single(StoredLines)
        End Using
    End Sub

End Class
