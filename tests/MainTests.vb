''' <summary>
''' Checks the main window as it opens on a freshly read configuration: two menu items carry their
''' expected texts, one set of items is visible and a second set is hidden, and each failed assert
''' is named by the item's text.
''' </summary>
Public Class MainTests

    <Fact>
    Public Sub MainWindowLeavesTheJobsMenusVisible()
        ' Starts from the tests' own registry key, deleted and read again, so the visibility
        ' checked is that of an empty configuration.
        StartProgram()
        Using frm As New frmMain
            frm.Show()
            Assert.Equal("MFM 2000 Device", frm.mnuFileConfigUSBDevice.Text)
            Assert.Equal("Std 1 Standard", frm.mnuFileNew1.Text)
            For Each mnuItem As MenuItem In {frm.mnuFileDatabase, frm.mnuFileNew1, frm.mnuFileNew4, frm.mnuFileOpen, frm.mnuFileApplicant, _
                    frm.mnuFileLangEnglish, frm.mnuFileConfigUSBDevice, frm.mnuFileConfigEFMDevice, frm.mnuCommLogging, frm.mnuFileExit, frm.mnuInfoAbout}
                Assert.True(mnuItem.Visible, mnuItem.Text)
            Next
            For Each mnuItem As MenuItem In {frm.mnuFileNew5, frm.mnuFileImport, frm.mnuFileExport, frm.mnuFileConfigEraseUSBDevice, frm.mnuFileConfigStoragePath, _
                    frm.mnuFileConfigUSB_4761, frm.mnuFileConfigUSBDeviceUp, frm.mnuFileLangSwedish, frm.mnuOptions, frm.mnuCommunication}
                Assert.False(mnuItem.Visible, mnuItem.Text)
            Next
        End Using
    End Sub

End Class
