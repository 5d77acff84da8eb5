''' <summary>
''' Drives the main window's option menus through their items and checks what each one leaves
''' behind: applicant details saved in the database and read by a newly opened form, English texts
''' in the menus and the language in the registry, communication log lines written while logging is
''' on, and the About box and Exit.
''' </summary>
Public Class OptionsTests

    <Fact>
    Public Sub AnApplicantSavedIsReadBackByANewForm()
        StartProgram()
        CreateDatabase()
        Using frm As New frmMain
            frm.Show()
            frm.mnuFileApplicant.PerformClick()
            gfrmApplicant.txtName.Text = "Earlier name"
            ' A first save followed by a second one checks that the reopened form shows the later
            ' values.
            gfrmApplicant.btnSave.PerformClick()
            gfrmApplicant.txtName.Text = "Display AB"
            gfrmApplicant.txtAddress.Text = "Main Street 1"
            gfrmApplicant.txtContact.Text = "A. Person"
            gfrmApplicant.btnSave.PerformClick()
            gfrmApplicant.btnClose.PerformClick()
            frm.mnuFileApplicant.PerformClick()
            Assert.Equal({"Display AB", "Main Street 1", "A. Person"}, {gfrmApplicant.txtName.Text, gfrmApplicant.txtAddress.Text, gfrmApplicant.txtContact.Text})
            gfrmApplicant.btnClose.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub EnglishIsStoredAsLanguage2AndGivesTheMenusTheirTexts()
        StartProgram()
        ' With the stored File text cleared, the texts asserted below can only come from choosing
        ' English.
        gstrLge_Mnu_File = ""
        Using frm As New frmMain
            frm.Show()
            frm.mnuFileLangEnglish.PerformClick()
            Assert.Equal({"File", "Exit", "Info", "About...", "Language", "English"}, _
                         {frm.mnuFile.Text, frm.mnuFileExit.Text, frm.mnuInfo.Text, frm.mnuInfoAbout.Text, frm.mnuFileLanguage.Text, frm.mnuFileLangEnglish.Text})
            Assert.True(frm.mnuFileLangEnglish.Checked)
        End Using
        ' English is stored as 2 under the tests' own key in LocalMachine.
        Assert.Equal(2, Microsoft.Win32.Registry.LocalMachine.OpenSubKey(gstrRegistryPath).GetValue("Language"))
    End Sub

    <Fact>
    Public Sub WithLoggingOnAFrameSentAndReceivedIsLogged()
        StartProgram()
        WriteDeviceFile("SERIAL M1", "READING 1.5;1.0;50.0;0.5;150.0;" & Spectrum())
        ' The log's length before the test lets the checks below look only at text written by this
        ' run.
        Dim intLogLength As Integer = LogText("Comm.log").Length
        Using frm As New frmMain
            frm.Show()
            frm.mnuCommLogging.PerformClick()
            Assert.True(frm.mnuCommLogging.Checked)
            Assert.True(OpenUSBDevice("M1", 115000))
            DeviceTests.Send(":MEAS:SPECT?")
            Assert.True(WaitFor(Function()
                                    ' Calling the communication timer on each pass processes the
                                    ' meter's reply while messages are pumped.
                                    CommunicationGlobalTimer()
                                    Return LogText("Comm.log").Contains("Receive: 1.5;")
                                End Function))
            CloseUSBDevice()
            frm.mnuCommLogging.PerformClick()
            Assert.False(gflagCommLogging)
        End Using
        Assert.Contains(", Send: " & STX & ":MEAS:SPECT?", LogText("Comm.log").Substring(intLogLength))
        ' The meter sends the reply's name first and its data when it has them.
        Assert.Contains(", Receive: " & STX & ":MEAS:SPECT ", LogText("Comm.log").Substring(intLogLength))
        Assert.Contains(", Receive: 1.5;1.0;50.0;", LogText("Comm.log").Substring(intLogLength))
    End Sub

    <Fact>
    Public Sub AboutShowsTheNameAndVersionAndExitClosesTheProgram()
        StartProgram()
        ' No Using block here, because Exit is expected to dispose the window.
        Dim frm As New frmMain
        frm.Show()
        frm.mnuInfoAbout.PerformClick()
        Assert.Equal("MFM Software for TCO testing" & vbCrLf & "Version 1.0.0.0", gfrmInfo.lblProduct.Text)
        gfrmInfo.btnOK.PerformClick()
        Assert.Null(gfrmInfo)
        frm.mnuFileExit.PerformClick()
        Assert.True(frm.IsDisposed)
    End Sub

End Class
