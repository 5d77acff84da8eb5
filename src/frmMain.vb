' Main window of the application. Its menu handlers open the working forms, mostly as MDI children
' of this window, and keep each form in a global variable such as gfrmApplicant or gfrmEFMDevice;
' the user is asked before an open form is closed and replaced. Shared settings live in
' gstructConfig. The attached database path and the measurement storage path are also written to
' the registry key named by gstrRegistryPath under HKEY_LOCAL_MACHINE, so they survive a restart.
' Menu captions come from the gstrLge_ globals and are re-read after every language change, while
' tmrMain polls gclsMFMStorageFetch so an instrument fetch advances without blocking the UI.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports ADOX
Imports VB = Microsoft.VisualBasic

Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    Private Const THIS_MODULE_NAME As String = "frmMain"

    ''' <summary>
    ''' The designer controls are built first, because SetLanguageOnMenuItems writes captions and
    ''' checkmarks to menu items that exist only once InitializeComponent has run; the menu is
    ''' therefore already labelled before frmMain_Load fires.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        InitializeComponent()
        SetLanguageOnMenuItems()
    End Sub
#End Region

#Region " Menu: File\Exit "

    Private Sub mnuFileExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileExit.Click
        ' Close raises the form's closing events and Dispose then releases the form and its
        ' controls, so nothing may touch this form after these two lines.
        Me.Close()
        Me.Dispose()
    End Sub

#End Region

#Region " Menu: File\Language\... "

    ''' <summary>
    ''' Clears every language checkmark, sets one from gintCurLanguageNo and relabels the menu from
    ''' the gstrLge_ strings. The numbers map as 1 Swedish, 2 English, 3 Danish, 4 Spanish, 5
    ''' Norwegian, 6 Finnish, 7 French and 8 German, and clearing all of them first leaves exactly
    ''' one item checked.
    ''' </summary>
    Private Sub SetLanguageOnMenuItems()
        'Remove all checkmarks
        Me.mnuFileLangEnglish.Checked = False
        Me.mnuFileLangSwedish.Checked = False
        Me.mnuFileLangGerman.Checked = False
        Me.mnuFileLangFrench.Checked = False
        Me.mnuFileLangSpanish.Checked = False
        Me.mnuFileLangDanish.Checked = False
        Me.mnuFileLangFinnish.Checked = False
        Me.mnuFileLangNorwegian.Checked = False
        'Make checkmark to indicate which language that is used
        Select Case gintCurLanguageNo
            Case 1
                Me.mnuFileLangSwedish.Checked = True
            Case 2
                Me.mnuFileLangEnglish.Checked = True
            Case 3
                Me.mnuFileLangDanish.Checked = True
            Case 4
                Me.mnuFileLangSpanish.Checked = True
            Case 5
                Me.mnuFileLangNorwegian.Checked = True
            Case 6
                Me.mnuFileLangFinnish.Checked = True
            Case 7
                Me.mnuFileLangFrench.Checked = True
            Case 8
                Me.mnuFileLangGerman.Checked = True
            ' Any other number falls back to English. For example, with gintCurLanguageNo at 0,
            ' LanguageEnglish.SetEnglish runs and the English item is checked, but
            ' gintCurLanguageNo itself stays 0. Because the captions are copied below the Select,
            ' they are read after SetEnglish has run.
            Case Else
                LanguageEnglish.SetEnglish()
                Me.mnuFileLangEnglish.Checked = True
        End Select
        ' Set Texts for menu items
        Me.mnuFile.Text = gstrLge_Mnu_File
        Me.mnuFileExit.Text = gstrLge_Mnu_Exit
        Me.mnuOptions.Text = gstrLge_Options
        Me.mnuOptionsConfig.Text = gstrLge_Configuration
        Me.mnuInfo.Text = gstrLge_Mnu_Info
        Me.mnuInfoAbout.Text = gstrLge_MnuInfo_About
        Me.mnuFileLanguage.Text = gstrLge_Language
        Me.mnuFileLangEnglish.Text = gstrLge_English
        Me.mnuFileLangSwedish.Text = gstrLge_Swedish
        Me.mnuFileLangGerman.Text = gstrLge_German
        Me.mnuFileLangFrench.Text = gstrLge_French
        Me.mnuFileLangSpanish.Text = gstrLge_Spanish
        Me.mnuFileLangDanish.Text = gstrLge_Danish
        Me.mnuFileLangFinnish.Text = gstrLge_Finnish
        Me.mnuFileLangNorwegian.Text = gstrLge_Norwegian
    End Sub

    ''' <summary>
    ''' Each language handler keeps the same order: store the number, persist it with
    ''' WriteLanguageToRegistry, call SetLanguage, then relabel the menu. SetLanguageOnMenuItems
    ''' comes last because it copies the gstrLge_ globals and sets the checkmark from the
    ''' gintCurLanguageNo just stored.
    ''' </summary>
    Private Sub mnuFileLangNorwegian_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileLangNorwegian.Click
        gintCurLanguageNo = 5
        WriteLanguageToRegistry()
        SetLanguage()
        SetLanguageOnMenuItems()
    End Sub

    Private Sub mnuFileLangFinnish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileLangFinnish.Click
        gintCurLanguageNo = 6
        WriteLanguageToRegistry()
        SetLanguage()
        SetLanguageOnMenuItems()
    End Sub

    Private Sub mnuFileLangDanish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileLangDanish.Click
        gintCurLanguageNo = 3
        WriteLanguageToRegistry()
        SetLanguage()
        SetLanguageOnMenuItems()
    End Sub

    Private Sub mnuFileLangSpanish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileLangSpanish.Click
        gintCurLanguageNo = 4
        WriteLanguageToRegistry()
        SetLanguage()
        SetLanguageOnMenuItems()
    End Sub

    Private Sub mnuFileLangFrench_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileLangFrench.Click
        gintCurLanguageNo = 7
        WriteLanguageToRegistry()
        SetLanguage()
        SetLanguageOnMenuItems()
    End Sub

    Private Sub mnuFileLangGerman_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileLangGerman.Click
        gintCurLanguageNo = 8
        WriteLanguageToRegistry()
        SetLanguage()
        SetLanguageOnMenuItems()
    End Sub

    Private Sub mnuFileLangSwedish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileLangSwedish.Click
        gintCurLanguageNo = 1
        WriteLanguageToRegistry()
        SetLanguage()
        SetLanguageOnMenuItems()
    End Sub

    ''' <summary>
    ''' English is number 2, the same item that SetLanguageOnMenuItems checks when it falls back for
    ''' an unknown number.
    ''' </summary>
    Private Sub mnuFileLangEnglish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileLangEnglish.Click
        gintCurLanguageNo = 2
        WriteLanguageToRegistry()
        SetLanguage()
        SetLanguageOnMenuItems()
    End Sub

#End Region

#Region " Menu: Alternativ\Konfiguration "

    ''' <summary>
    ''' Opens the device configuration form as an MDI child. If gfrmEFMDevice already holds a form,
    ''' the user must confirm, and answering No leaves that form open and unchanged.
    ''' mnuFileConfigEfmDevice_Click opens the same form through the same variable, so either item
    ''' replaces the form the other opened.
    ''' </summary>
    Private Sub mnuOptionsConfig_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOptionsConfig.Click
        If Not (gfrmEFMDevice Is Nothing) Then
            If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            ' The old form is closed and the variable cleared before the new instance is assigned,
            ' so two copies are not left open side by side.
            gfrmEFMDevice.Close()
            gfrmEFMDevice = Nothing
        End If
        ' Show configuration form
        gfrmEFMDevice = New frmEFMDevice
        ' Setting MdiParent before Show makes the form open inside this window rather than as a
        ' separate top-level window.
        gfrmEFMDevice.MdiParent = Me
        gfrmEFMDevice.Show()
        gfrmEFMDevice.Activate()
    End Sub

#End Region

#Region " Menu: Info\Om... "

    ''' <summary>
    ''' Follows the same confirm, close and replace pattern for the information form held in
    ''' gfrmInfo.
    ''' </summary>
    Private Sub mnuInfoAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuInfoAbout.Click
        If Not (gfrmInfo Is Nothing) Then
            If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            gfrmInfo.Close()
            gfrmInfo = Nothing
        End If
        ' Show info form
        gfrmInfo = New frmInfo
        gfrmInfo.MdiParent = Me
        gfrmInfo.Show()
        gfrmInfo.Activate()
    End Sub

#End Region

#Region " Menu: Import\From Instrument "

    Private Sub mnuFileImportFromInstrument_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileImportFromInstrument.Click
        ' When gflagDeviceLicence is False, only LicenceMessage is shown and nothing is fetched.
        If gflagDeviceLicence = False Then
            Call LicenceMessage()
            Exit Sub
        End If
        ' Fetch storage data from instrument
        gfrmMFMStorageFetch = New frmMFMStorageFetch
        gfrmMFMStorageFetch.Show()
    End Sub

#End Region

#Region " Menu: Configuration\Stored Measurements Path... "

    ''' <summary>
    ''' Lets the user pick the folder for stored measurements. The dialog opens on the current
    ''' gstructConfig.MeasStoragePath. On OK with a non-empty path, the folder is stored in
    ''' gstructConfig and in the registry value MeasStoragePath; Cancel changes nothing.
    ''' frmMain_Load hides this menu item.
    ''' </summary>
    Private Sub mnuFileConfigStoragePath_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileConfigStoragePath.Click
        Dim objRegKey As RegistryKey
        Const PROC_NAME As String = "frmMain_mnuFileConfigStoragePath_Click"

        ' Default to null
        objRegKey = Nothing

        Try
            ' Create FolderBrowserDialog Objects
            Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
            Me.FolderBrowserDialog.SelectedPath = gstructConfig.MeasStoragePath

            ' FolderBrowserDialog Dialog to Storage Path
            If FolderBrowserDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Verify that path is not empty
                If Len(Me.FolderBrowserDialog.SelectedPath) > 0 Then
                    ' Path has been selected
                    gstructConfig.MeasStoragePath = Me.FolderBrowserDialog.SelectedPath
                    ' Write Storage Path to Registry
                    objRegKey = Registry.LocalMachine.OpenSubKey(gstrRegistryPath, True)
                    ' OpenSubKey returns Nothing when the key does not exist yet, for example on
                    ' first run, and CreateSubKey then makes it, so SetValue has a key to write
                    ' to.
                    If objRegKey Is Nothing Then
                        objRegKey = Registry.LocalMachine.CreateSubKey(gstrRegistryPath)
                    End If
                    ' Write Storage Path to Registry
                    objRegKey.SetValue("MeasStoragePath", gstructConfig.MeasStoragePath)
                    objRegKey.Close()
                End If
            End If

        Catch ex As Exception
            ' The message box shows the exception source and message. ErrorLogWrite also records
            ' the exception type, giving a log text such as "Source:
            ' System.UnauthorizedAccessException/message" under this handler's PROC_NAME.
            MessageBox.Show(ex.Source & ": " & ex.Message)
            Call ErrorLogWrite(PROC_NAME, ex.Source & ": " & ex.GetType().ToString & "/" & ex.Message)

        Finally
            ' Garbage Collection
            System.GC.Collect()
            ' The Finally block runs on success, cancel and error alike. Collect followed by
            ' WaitForPendingFinalizers forces a full collection and blocks until pending
            ' finalizers have finished.
            System.GC.WaitForPendingFinalizers()

        End Try

    End Sub

#End Region

#Region " Menu: Configuration\Erase MFM 3000 Memory "

    Private Sub mnuFileConfigEraseUSBDevice_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileConfigEraseUSBDevice.Click
        ' Erase memory in instrument
        If MessageBox.Show("Are you sure about erasing memory in instrument?", "MFM Software for TCO testing", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            ' The erase prompt comes before the licence check, so an unlicensed user confirms
            ' first and only then sees LicenceMessage. A Yes opens the erase form as a separate
            ' window, and No does nothing; frmMain_Load hides this item.
            If gflagDeviceLicence = False Then
                Call LicenceMessage()
                Exit Sub
            End If
            gfrmMFMEraseMemory = New frmMFMEraseMemory
            gfrmMFMEraseMemory.Show()
        End If
    End Sub

#End Region

#Region " Menu: Fil\Applicant "

    Private Sub mnuFileApplicant_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileApplicant.Click
        ' A database name that is empty or only spaces (Trim, then Len = 0) counts as no database
        ' attached, and only a warning is shown. The OK-only box ends the handler either way, so
        ' no applicant form opens.
        If VB.Len(Trim(gstructConfig.DatabaseName)) = 0 Then
            If MessageBox.Show("No database is attached!", "MFM Software for TCO testing", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        Else
            ' With a database attached, any open applicant form is replaced after confirmation and
            ' the new one opens as an MDI child.
            If Not (gfrmApplicant Is Nothing) Then
                If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                gfrmApplicant.Close()
                gfrmApplicant = Nothing
            End If
            ' Show applicant form
            gfrmApplicant = New frmApplicant
            gfrmApplicant.MdiParent = Me
            gfrmApplicant.Show()
            gfrmApplicant.Activate()
        End If
    End Sub

#End Region

#Region " Menu: File\Open... "

    Private Sub mnuFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileOpen.Click
        ' The search form needs an attached database; the same empty-or-blank name check as the
        ' other database items applies.
        If VB.Len(Trim(gstructConfig.DatabaseName)) = 0 Then
            If MessageBox.Show("No database is attached!", "MFM Software for TCO testing", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        Else
            ' The prompt appears when either the search form or a measurement form is open, and
            ' one answer covers both. For example, if only gfrmMeasurementTCOTest is set, "A Is
            ' Nothing And B Is Nothing" is False, Not makes it True, the user is asked, and only
            ' that form is closed before the search form opens.
            If Not (gfrmMeasTCOTestSearch Is Nothing And gfrmMeasurementTCOTest Is Nothing) Then
                If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                ' Each form is closed only if it exists, since either reference may be Nothing
                ' when this block runs.
                If Not (gfrmMeasTCOTestSearch Is Nothing) Then
                    gfrmMeasTCOTestSearch.Close()
                    gfrmMeasTCOTestSearch = Nothing
                End If
                If Not (gfrmMeasurementTCOTest Is Nothing) Then
                    gfrmMeasurementTCOTest.Close()
                    gfrmMeasurementTCOTest = Nothing
                End If
            End If
            ' Show search form
            gfrmMeasTCOTestSearch = New frmMeasTCOTestSearch
            gfrmMeasTCOTestSearch.MdiParent = Me
            gfrmMeasTCOTestSearch.Show()
            gfrmMeasTCOTestSearch.Activate()
        End If
    End Sub

#End Region

#Region " Menu: Options\Mätkonfiguration "

    Private Sub mnuOptionsMeasConfig_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOptionsMeasConfig.Click
        ' Follows the same confirm-and-replace pattern for the measurement configuration form;
        ' unlike the measurement items, it needs no database check.
        If Not (gfrmMeasConfig Is Nothing) Then
            If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            gfrmMeasConfig.Close()
            gfrmMeasConfig = Nothing
        End If
        ' Show configuration form
        gfrmMeasConfig = New frmMeasConfig
        gfrmMeasConfig.MdiParent = Me
        gfrmMeasConfig.Show()
        gfrmMeasConfig.Activate()
    End Sub

#End Region

#Region " Form: frmMain load "

    ''' <summary>
    ''' Sets the caption, starts the polling timer and trims the menu to the items in use. Load runs
    ''' after the constructor, so the captions set there stay, while the visibility of items is
    ''' decided here.
    ''' </summary>
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Set caption and start timer
        Me.Text = "MFM Software for TCO testing"
        Me.tmrMain.Enabled = True

        ' This item's caption is set to a fixed text that SetLanguageOnMenuItems never changes.
        ' Its Down, Center and Up variants, which set gintCurrentDeviceNo to 1, 2 and 3, are
        ' hidden, leaving only the item that uses device number 0.
        Me.mnuFileConfigUSBDevice.Visible = True
        Me.mnuFileConfigUSBDevice.Text = "MFM 2000 Device"
        Me.mnuFileConfigUSBDeviceDown.Visible = False
        Me.mnuFileConfigUSBDeviceCenter.Visible = False
        Me.mnuFileConfigUSBDeviceUp.Visible = False
        Me.mnuFileConfigEFMDevice.Visible = True

        ' Create new TCO-menu items + unvisible some items
        Me.mnuFileNew1.Text = gstrTCOStandard(1) & " Standard"
        Me.mnuFileNew2.Text = gstrTCOStandard(2) & " Standard"
        Me.mnuFileNew3.Text = gstrTCOStandard(3) & " Standard"
        Me.mnuFileNew4.Text = gstrTCOStandard(4) & " Standard"
        Me.mnuFileNew5.Visible = False
        Me.mnuFileConfigEraseUSBDevice.Visible = False
        Me.mnuFileConfigStoragePath.Visible = False
        Me.mnuFileConfigUSB_4761.Visible = False
        Me.mnuSep4.Visible = False
        Me.mnuFileExport.Visible = False
        Me.mnuFileImport.Visible = False
        ' Every language item except English is hidden, so after load the language menu offers
        ' only English, even though SetLanguageOnMenuItems still labels and checks the hidden
        ' items.
        Me.mnuFileLangDanish.Visible = False
        Me.mnuFileLangFinnish.Visible = False
        Me.mnuFileLangFrench.Visible = False
        Me.mnuFileLangGerman.Visible = False
        Me.mnuFileLangNorwegian.Visible = False
        Me.mnuFileLangSpanish.Visible = False
        Me.mnuFileLangSwedish.Visible = False

    End Sub

#End Region

#Region " Timer tmrMain "

    ''' <summary>
    ''' Polls the instrument storage fetch on each tick; StorageFetchTimer is called only while
    ''' gclsMFMStorageFetch reports InProgress.
    ''' </summary>
    Private Sub tmrMain_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrMain.Tick
        ' Runs when there is a timeout
        Me.tmrMain.Enabled = False
        ' Storage fetch
        If gclsMFMStorageFetch.InProgress Then
            ' Fetch is started and in progress
            gclsMFMStorageFetch.StorageFetchTimer()
        End If
        ' Re-enabling the timer after the work restarts the interval from here, so ticks do not
        ' pile up while StorageFetchTimer runs. Polling goes on whether or not a fetch is in
        ' progress.
        Me.tmrMain.Enabled = True

    End Sub

#End Region

#Region " Menu: Communication\USB "

    Private Sub mnuCommUSB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCommUSB.Click
    End Sub

#End Region


#Region " Menu: Communication\MFM-2000 "

    Private Sub mnuCommMFM2000_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuMFM2000.Click

    End Sub

#End Region

#Region " Menu: File\Config\UsbDevice "

    ''' <summary>
    ''' gintCurrentDeviceNo is set before the form is created, so the value is in place when
    ''' frmMFMDevice is constructed: 0 for this item, 1 for Down, 2 for Center and 3 for Up. All
    ''' four items share gfrmUSBDevice, so opening one replaces whichever device form is open, and
    ''' the form opens as a separate window because no MdiParent is set.
    ''' </summary>
    Private Sub mnuFileConfigUsbDevice_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileConfigUSBDevice.Click
        ' Show USB-Device
        gintCurrentDeviceNo = 0
        If Not (gfrmUSBDevice Is Nothing) Then
            If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            gfrmUSBDevice.Close()
            gfrmUSBDevice = Nothing
        End If
        ' Show USB-Device form
        gfrmUSBDevice = New frmMFMDevice
        gfrmUSBDevice.Show()
        gfrmUSBDevice.Activate()
    End Sub

#End Region

#Region " Menu: File\Config\UsbDevice\Center "

    ''' <summary>
    ''' Center uses device number 2 and goes through the same shared gfrmUSBDevice
    ''' confirm-and-replace steps as the other device items.
    ''' </summary>
    Private Sub mnuFileConfigUsbDeviceCenter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileConfigUSBDeviceCenter.Click
        ' Show USB-Device
        gintCurrentDeviceNo = 2
        If Not (gfrmUSBDevice Is Nothing) Then
            If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            gfrmUSBDevice.Close()
            gfrmUSBDevice = Nothing
        End If
        ' Show USB-Device form
        gfrmUSBDevice = New frmMFMDevice
        gfrmUSBDevice.Show()
        gfrmUSBDevice.Activate()
    End Sub

#End Region

#Region " Menu: File\Config\UsbDevice\Down "

    Private Sub mnuFileConfigUsbDeviceDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileConfigUSBDeviceDown.Click
        ' Show USB-Device
        gintCurrentDeviceNo = 1
        If Not (gfrmUSBDevice Is Nothing) Then
            If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            gfrmUSBDevice.Close()
            gfrmUSBDevice = Nothing
        End If
        ' Show USB-Device form
        gfrmUSBDevice = New frmMFMDevice
        gfrmUSBDevice.Show()
        gfrmUSBDevice.Activate()
    End Sub

#End Region

#Region " Menu: File\Config\UsbDevice\Up "

    Private Sub mnuFileConfigUsbDeviceUp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileConfigUSBDeviceUp.Click
        ' Show USB-Device
        gintCurrentDeviceNo = 3
        If Not (gfrmUSBDevice Is Nothing) Then
            If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            gfrmUSBDevice.Close()
            gfrmUSBDevice = Nothing
        End If
        ' Show USB-Device form
        gfrmUSBDevice = New frmMFMDevice
        gfrmUSBDevice.Show()
        gfrmUSBDevice.Activate()
    End Sub

#End Region

#Region " Menu: File\New "

    ''' <summary>
    ''' Each New handler stores its standard number in gclsCurrentMeasurement before creating
    ''' frmNewMeasTCOTest. The number is 1 to 4 and matches the gstrTCOStandard index used for the
    ''' item's caption in frmMain_Load, so the value is set before the new form is constructed.
    ''' </summary>
    Private Sub mnuFileNew1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNew1.Click
        If VB.Len(Trim(gstructConfig.DatabaseName)) = 0 Then
            If MessageBox.Show("No database is attached!", "MFM Software for TCO testing", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        Else
            ' Select TCO standard
            gclsCurrentMeasurement.MeasStandardNo = 1
            If Not (gfrmNewMeasTCOTest Is Nothing) Then
                If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                gfrmNewMeasTCOTest.Close()
                gfrmNewMeasTCOTest = Nothing
            End If
            ' Show new measuring form
            gfrmNewMeasTCOTest = New frmNewMeasTCOTest()
            gfrmNewMeasTCOTest.MdiParent = Me
            gfrmNewMeasTCOTest.Show()
            gfrmNewMeasTCOTest.Activate()
        End If
    End Sub

    Private Sub mnuFileNew2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNew2.Click
        If VB.Len(Trim(gstructConfig.DatabaseName)) = 0 Then
            If MessageBox.Show("No database is attached!", "MFM Software for TCO testing", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        Else
            ' Select TCO standard
            gclsCurrentMeasurement.MeasStandardNo = 2
            If Not (gfrmNewMeasTCOTest Is Nothing) Then
                If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                gfrmNewMeasTCOTest.Close()
                gfrmNewMeasTCOTest = Nothing
            End If
            ' Show new measuring form
            gfrmNewMeasTCOTest = New frmNewMeasTCOTest()
            gfrmNewMeasTCOTest.MdiParent = Me
            gfrmNewMeasTCOTest.Show()
            gfrmNewMeasTCOTest.Activate()
        End If
    End Sub

    Private Sub mnuFileNew3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNew3.Click
        If VB.Len(Trim(gstructConfig.DatabaseName)) = 0 Then
            If MessageBox.Show("No database is attached!", "MFM Software for TCO testing", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        Else
            ' Select TCO standard
            gclsCurrentMeasurement.MeasStandardNo = 3
            If Not (gfrmNewMeasTCOTest Is Nothing) Then
                If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                gfrmNewMeasTCOTest.Close()
                gfrmNewMeasTCOTest = Nothing
            End If
            ' Show new measuring form
            gfrmNewMeasTCOTest = New frmNewMeasTCOTest()
            gfrmNewMeasTCOTest.MdiParent = Me
            gfrmNewMeasTCOTest.Show()
            gfrmNewMeasTCOTest.Activate()
        End If
    End Sub

    Private Sub mnuFileNew4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNew4.Click
        If VB.Len(Trim(gstructConfig.DatabaseName)) = 0 Then
            If MessageBox.Show("No database is attached!", "MFM Software for TCO testing", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        Else
            ' Select TCO standard
            gclsCurrentMeasurement.MeasStandardNo = 4
            If Not (gfrmNewMeasTCOTest Is Nothing) Then
                If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                gfrmNewMeasTCOTest.Close()
                gfrmNewMeasTCOTest = Nothing
            End If
            ' Show new measuring form
            gfrmNewMeasTCOTest = New frmNewMeasTCOTest()
            gfrmNewMeasTCOTest.MdiParent = Me
            gfrmNewMeasTCOTest.Show()
            gfrmNewMeasTCOTest.Activate()
        End If
    End Sub

#End Region

#Region " Menu: File\Config\EfmDevice "

    ''' <summary>
    ''' Opens the device configuration form with gintCurrentDeviceNo set to 0, the same number the
    ''' plain USB device item uses. It shares gfrmEFMDevice with Options\Configuration.
    ''' </summary>
    Private Sub mnuFileConfigEfmDevice_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileConfigEFMDevice.Click
        ' Show EFM device
        gintCurrentDeviceNo = 0
        If Not (gfrmEFMDevice Is Nothing) Then
            If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            gfrmEFMDevice.Close()
            gfrmEFMDevice = Nothing
        End If
        ' Show configuration form
        gfrmEFMDevice = New frmEFMDevice
        gfrmEFMDevice.MdiParent = Me
        gfrmEFMDevice.Show()
        gfrmEFMDevice.Activate()
    End Sub

#End Region

#Region " Menu: File\DataBase\Attach "

    ''' <summary>
    ''' Attaches an existing database. The chosen path becomes gstructConfig.DatabaseName, is saved
    ''' as the registry value DatabaseName, and AccessDatabaseInit is then called. Cancel leaves the
    ''' current database attached and writes nothing.
    ''' </summary>
    Private Sub mnuFileDatabaseAttach_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileDatabaseAttach.Click
        Dim oRegKey As Microsoft.Win32.RegistryKey
        Const PROC_NAME As String = "frmMain_mnuFileDatabaseAttach_Click"

        ' Default to null
        oRegKey = Nothing

        Try
            ' Create openFileDialog Objects
            Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
            ' The dialog starts in the program folder with the current name filled in.
            ' RestoreDirectory puts the process's working directory back when the dialog closes,
            ' so relative paths used elsewhere are not redirected to the picked folder.
            Me.OpenFileDialog.InitialDirectory = Windows.Forms.Application.StartupPath
            Me.OpenFileDialog.FileName = gstructConfig.DatabaseName
            Me.OpenFileDialog.Filter = "MS Access database (*.mdb)|*.mdb|All files (*.*)|*.*"
            Me.OpenFileDialog.FilterIndex = 1
            Me.OpenFileDialog.RestoreDirectory = True
            Me.OpenFileDialog.Multiselect = False

            ' Attach to Database Name, unless the user cancels
            If Me.OpenFileDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

            ' Verify that DB name is not empty
            If VB.Len(Me.OpenFileDialog.FileName) > 0 Then
                ' DB has been selected and will be attached
                gstructConfig.DatabaseName = Me.OpenFileDialog.FileName
                ' Store database name in registry
                oRegKey = Registry.LocalMachine.OpenSubKey(gstrRegistryPath, True)
                ' On first use the key is missing and OpenSubKey returns Nothing, so the key is
                ' created instead.
                If oRegKey Is Nothing Then
                    oRegKey = Registry.LocalMachine.CreateSubKey(gstrRegistryPath)
                End If
                ' Store database name in registry
                oRegKey.SetValue("DatabaseName", gstructConfig.DatabaseName)
                ' The name is saved before AccessDatabaseInit runs, so the registry keeps the new
                ' choice even if initialising that database throws and the Catch block reports the
                ' error.
                oRegKey.Close()
                ' Access database if it can be opened
                AccessDatabaseInit()
            End If

        Catch ex As Exception
            ' Errors from the dialog, the registry or AccessDatabaseInit are shown to the user and
            ' logged through ErrorLogWrite under this handler's PROC_NAME.
            MessageBox.Show(ex.Source & ": " & ex.Message)
            Call ErrorLogWrite(PROC_NAME, ex.Source & ": " & ex.GetType().ToString & "/" & ex.Message)

        End Try

    End Sub

#End Region

#Region " Menu: File\DataBase\Create "

    ''' <summary>
    ''' Creates a new empty .mdb at a chosen path and then attaches it the same way Attach does. The
    ''' Catalog is created up front but is used only after the user confirms a file name, so nothing
    ''' is written on Cancel.
    ''' </summary>
    Private Sub mnuFileDatabaseCreate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileDatabaseCreate.Click
        Dim cat As Catalog
        Dim oRegKey As Microsoft.Win32.RegistryKey
        Const PROC_NAME As String = "frmMain_mnuFileDatabaseCreate_Click"

        ' Instantiate Catalog Objects
        cat = New ADOX.Catalog
        ' Default to null
        oRegKey = Nothing

        Try
            ' Create SaveFileDialog Objects
            Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
            ' CreatePrompt asks before a new file name is accepted, and OverwritePrompt asks
            ' before an existing one is, so the Kill below runs only on a file the user has agreed
            ' to replace.
            Me.SaveFileDialog.CreatePrompt = True
            Me.SaveFileDialog.OverwritePrompt = True
            Me.SaveFileDialog.FileName = gstructConfig.DatabaseName
            Me.SaveFileDialog.Filter = "MS Access database (*.mdb)|*.mdb|All files (*.*)|*.*"
            Me.SaveFileDialog.FilterIndex = 1
            Me.SaveFileDialog.RestoreDirectory = True

            ' Save As Database Name
            If SaveFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Verify that DB name is not empty
                If VB.Len(Me.SaveFileDialog.FileName) > 0 Then
                    ' DB name has been selected and save database
                    ' If name is choosen a database with the same name is first deleted
                    If Dir(Me.SaveFileDialog.FileName) <> "" Then
                        ' Dir returns an empty string when the path does not exist, so only an
                        ' existing file is deleted, and Create then starts from a fresh file.
                        Kill(Me.SaveFileDialog.FileName)
                    End If
                    ' Create database
                    cat.Create("Provider=" & "Microsoft.Jet.OLEDB.4.0" & ";Data Source=" & _
                        Me.SaveFileDialog.FileName)
                    ' Create leaves its connection open on the new file.
                    cat.ActiveConnection.Close()
                    ' DatabaseName changes only after Create has succeeded. If Create throws,
                    ' control jumps to Catch, and both gstructConfig and the registry keep the
                    ' previous database.
                    gstructConfig.DatabaseName = Me.SaveFileDialog.FileName
                    ' Store database name in registry
                    oRegKey = Registry.LocalMachine.OpenSubKey(gstrRegistryPath, True)
                    If oRegKey Is Nothing Then
                        oRegKey = Registry.LocalMachine.CreateSubKey(gstrRegistryPath)
                    End If
                    ' Store database name in registry
                    oRegKey.SetValue("DatabaseName", gstructConfig.DatabaseName)
                    oRegKey.Close()
                    ' Access database if it can be opened
                    AccessDatabaseInit()
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Source & ": " & ex.Message)
            Call ErrorLogWrite(PROC_NAME, ex.Source & ": " & ex.GetType().ToString & "/" & ex.Message)

        Finally
            ' Garbage Collection
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()

        End Try

    End Sub

#End Region

#Region " Menu: File\DataBase\Repair "

    Private Sub mnuFileDatabaseRepair_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileDatabaseRepair.Click
        Const PROC_NAME As String = "frmMain_mnuFileDatabaseRepair_Click"

        ' MessageBoxDefaultButton.Button2 makes No the default, so pressing Enter cancels. On Yes,
        ' RepairAndCompactDatabase runs first and UpdateAccessDatabase second, in that fixed
        ' order.
        If MessageBox.Show("Are you sure about repairing the database?", Application.ProductName, _
            MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            ' Repair access database
            Call RepairAndCompactDatabase()
            Call UpdateAccessDatabase()
        End If

    End Sub

#End Region

#Region " Menu: File\New\New5 "

    Private Sub mnuFileNew5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNew5.Click
        ' After the same database check, the fifth New item only stores standard number 5 in
        ' gclsCurrentMeasurement. frmMain_Load hides this item.
        If VB.Len(Trim(gstructConfig.DatabaseName)) = 0 Then
            If MessageBox.Show("No database is attached!", "MFM Software for TCO testing", _
                MessageBoxButtons.OK, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        Else
            'Do not create new form
            gclsCurrentMeasurement.MeasStandardNo = 5
        End If

    End Sub

#End Region

#Region " Menu: File\Configuration\USB_4761 "
    ''' <summary>
    ''' Opens frmUSB_4761 modally with ShowDialog, so this handler blocks until the user closes it
    ''' and the main window cannot be used meanwhile. frmMain_Load hides this item.
    ''' </summary>
    Private Sub mnuFileConfigUSB_4761_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileConfigUSB_4761.Click
        ' If window is opened then close and open again
        If Not (gfrmUSB_4761 Is Nothing) Then
            If MessageBox.Show("Are you sure about closing existing form?", "MFM Software for TCO testing", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            gfrmUSB_4761.Close()
            gfrmUSB_4761 = Nothing
        End If
        ' Show USB_4761 form
        gfrmUSB_4761 = New frmUSB_4761
        gfrmUSB_4761.ShowDialog()
    End Sub

#End Region

#Region " Menu: Communication logging "

    ''' <summary>
    ''' Flips gflagCommLogging on each click and mirrors the new value in the checkmark, so the menu
    ''' shows whether communication logging is on. The first click inverts whatever value the global
    ''' held before.
    ''' </summary>
    Private Sub mnuFileConfigCommunicationLogging_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCommLogging.Click
        ' Toggle flag
        gflagCommLogging = Not gflagCommLogging
        ' Set checkmark
        mnuCommLogging.Checked = gflagCommLogging
    End Sub

#End Region

End Class
