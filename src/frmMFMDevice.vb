Imports Microsoft.Win32

''' <summary>
''' Chooses the meter of device number gintCurrentDeviceNo among the serial numbers the FTDI driver
''' reports; Save keeps the choice in gstrUSBDeviceName and in the registry.
''' </summary>
Friend Class frmMFMDevice
    Inherits System.Windows.Forms.Form
    Private Const c_frmName As String = "frmMFMDevice"

#Region " Windows Form Designer generated code "
    Friend WithEvents lstDevices As System.Windows.Forms.ListBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button

    Friend Sub New()
        MyBase.New()
        Me.lstDevices = New System.Windows.Forms.ListBox
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.lstDevices.Location = New System.Drawing.Point(12, 12)
        Me.lstDevices.Size = New System.Drawing.Size(260, 120)
        Me.btnSave.Location = New System.Drawing.Point(116, 140)
        Me.btnSave.Text = "Save"
        Me.btnClose.Location = New System.Drawing.Point(197, 140)
        Me.btnClose.Text = "Close"
        Me.ClientSize = New System.Drawing.Size(284, 175)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lstDevices, Me.btnSave, Me.btnClose})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Name = c_frmName
        ' The title is picked when the form is constructed, so gintCurrentDeviceNo must already be
        ' 0 to 3 (any other value raises an index error). Example: 2 gives "MFM 2000 Center".
        ' frmEFMDevice replaces the title after this runs.
        Me.Text = New String() {"MFM 2000 Device", "MFM 2000 -300mm", "MFM 2000 Center", "MFM 2000 +300mm"}(gintCurrentDeviceNo)
    End Sub
#End Region

    Private Sub frmMFMDevice_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim intCount As Integer
        Dim intIndex As Integer
        Dim strSerial As String

        Try
            ' The devices are counted first. A failed count is treated as no devices, so the list
            ' stays empty.
            FT_Status = FT_GetNumDevices(intCount, "", FT_LIST_NUMBER_ONLY)
            If FT_Status <> FT_OK Then intCount = 0
            For intIndex = 0 To intCount - 1
                ' A pre-sized buffer for the driver to write a zero-terminated serial into. Only
                ' the text before the first Chr(0) is kept, trimmed.
                strSerial = Space(64)
                ' A device whose serial can't be read is skipped rather than listed.
                If FT_ListDevices(intIndex, strSerial, FT_LIST_BY_INDEX Or FT_OPEN_BY_SERIAL_NUMBER) = FT_OK Then
                    lstDevices.Items.Add(Trim(Split(strSerial, Chr(0))(0)))
                End If
            Next
        Catch excError As Exception
            ErrorLogWrite(c_frmName & "_Load", excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
        End Try
        ' Outside the Try, so it runs even when listing failed. A saved serial that is not in the
        ' list, or an empty one, leaves nothing selected.
        lstDevices.SelectedItem = gstrUSBDeviceName(gintCurrentDeviceNo)
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim objRegKey As RegistryKey

        ' Save without a selection does nothing, and the form stays open.
        If lstDevices.SelectedIndex < 0 Then Exit Sub
        ' The in-memory choice is set before the registry write, so it holds for this run even if
        ' that write fails.
        gstrUSBDeviceName(gintCurrentDeviceNo) = lstDevices.SelectedItem
        Try
            objRegKey = Registry.LocalMachine.CreateSubKey(gstrRegistryPath)
            objRegKey.SetValue("USBDeviceName" & gintCurrentDeviceNo.ToString, gstrUSBDeviceName(gintCurrentDeviceNo))
            objRegKey.Close()
        Catch excError As Exception
            MessageBox.Show(excError.Source & ": " & excError.Message)
            ErrorLogWrite(c_frmName & "_btnSave_Click", excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
        End Try
        ' Closes whether or not the registry write succeeded.
        Me.Close()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' frmEFMDevice inherits this handler, so it clears whichever shared reference points at the
    ''' closing instance.
    ''' </summary>
    Private Sub frmMFMDevice_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If gfrmUSBDevice Is Me Then gfrmUSBDevice = Nothing
        If gfrmEFMDevice Is Me Then gfrmEFMDevice = Nothing
    End Sub

End Class
