Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mnuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInfoAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInfo As System.Windows.Forms.MenuItem
    Friend MainMenu1 As System.Windows.Forms.MainMenu
    Friend ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsConfig As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileLanguage As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileLangEnglish As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileLangSwedish As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileLangGerman As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileLangFrench As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileLangSpanish As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileLangDanish As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileLangFinnish As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileExport As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileImport As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileExportToDatabase As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileExportMeasurement As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileImportFromInstrument As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileOpen As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsMeasConfig As System.Windows.Forms.MenuItem
    Friend WithEvents tmrMain As System.Windows.Forms.Timer
    Friend WithEvents mnuCommunication As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCommUSB As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMFM2000 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileConfig As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileConfigUSBDevice As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileConfigUSBDeviceUp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileConfigUSBDeviceCenter As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileConfigUSBDeviceDown As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNew1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNew2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNew3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileNew4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileConfigEFMDevice As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileDatabase As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileDatabaseCreate As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileDatabaseAttach As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileDatabaseRepair As System.Windows.Forms.MenuItem
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents mnuFileNew5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileConfigStoragePath As System.Windows.Forms.MenuItem
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents mnuFileConfigEraseUSBDevice As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileApplicant As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileConfigUSB_4761 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCommLogging As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFileLangNorwegian As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuFileDatabase = New System.Windows.Forms.MenuItem
        Me.mnuFileDatabaseCreate = New System.Windows.Forms.MenuItem
        Me.mnuFileDatabaseAttach = New System.Windows.Forms.MenuItem
        Me.mnuFileDatabaseRepair = New System.Windows.Forms.MenuItem
        Me.mnuFileNew = New System.Windows.Forms.MenuItem
        Me.mnuFileNew1 = New System.Windows.Forms.MenuItem
        Me.mnuFileNew2 = New System.Windows.Forms.MenuItem
        Me.mnuFileNew3 = New System.Windows.Forms.MenuItem
        Me.mnuFileNew4 = New System.Windows.Forms.MenuItem
        Me.mnuFileNew5 = New System.Windows.Forms.MenuItem
        Me.mnuFileOpen = New System.Windows.Forms.MenuItem
        Me.mnuSep1 = New System.Windows.Forms.MenuItem
        Me.mnuFileApplicant = New System.Windows.Forms.MenuItem
        Me.mnuSep2 = New System.Windows.Forms.MenuItem
        Me.mnuFileLanguage = New System.Windows.Forms.MenuItem
        Me.mnuFileLangEnglish = New System.Windows.Forms.MenuItem
        Me.mnuFileLangSwedish = New System.Windows.Forms.MenuItem
        Me.mnuFileLangGerman = New System.Windows.Forms.MenuItem
        Me.mnuFileLangFrench = New System.Windows.Forms.MenuItem
        Me.mnuFileLangSpanish = New System.Windows.Forms.MenuItem
        Me.mnuFileLangDanish = New System.Windows.Forms.MenuItem
        Me.mnuFileLangFinnish = New System.Windows.Forms.MenuItem
        Me.mnuFileLangNorwegian = New System.Windows.Forms.MenuItem
        Me.mnuFileConfig = New System.Windows.Forms.MenuItem
        Me.mnuFileConfigUSBDevice = New System.Windows.Forms.MenuItem
        Me.mnuFileConfigUSBDeviceUp = New System.Windows.Forms.MenuItem
        Me.mnuFileConfigUSBDeviceCenter = New System.Windows.Forms.MenuItem
        Me.mnuFileConfigUSBDeviceDown = New System.Windows.Forms.MenuItem
        Me.mnuFileConfigEFMDevice = New System.Windows.Forms.MenuItem
        Me.mnuFileConfigStoragePath = New System.Windows.Forms.MenuItem
        Me.mnuFileConfigEraseUSBDevice = New System.Windows.Forms.MenuItem
        Me.mnuFileConfigUSB_4761 = New System.Windows.Forms.MenuItem
        Me.mnuCommLogging = New System.Windows.Forms.MenuItem()
        Me.mnuSep3 = New System.Windows.Forms.MenuItem
        Me.mnuFileExport = New System.Windows.Forms.MenuItem
        Me.mnuFileExportToDatabase = New System.Windows.Forms.MenuItem
        Me.mnuFileExportMeasurement = New System.Windows.Forms.MenuItem
        Me.mnuFileImport = New System.Windows.Forms.MenuItem
        Me.mnuFileImportFromInstrument = New System.Windows.Forms.MenuItem
        Me.mnuSep4 = New System.Windows.Forms.MenuItem
        Me.mnuFileExit = New System.Windows.Forms.MenuItem
        Me.mnuCommunication = New System.Windows.Forms.MenuItem
        Me.mnuCommUSB = New System.Windows.Forms.MenuItem
        Me.mnuMFM2000 = New System.Windows.Forms.MenuItem
        Me.mnuOptions = New System.Windows.Forms.MenuItem
        Me.mnuOptionsConfig = New System.Windows.Forms.MenuItem
        Me.mnuOptionsMeasConfig = New System.Windows.Forms.MenuItem
        Me.mnuInfo = New System.Windows.Forms.MenuItem
        Me.mnuInfoAbout = New System.Windows.Forms.MenuItem
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.tmrMain = New System.Windows.Forms.Timer(Me.components)
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuCommunication, Me.mnuOptions, Me.mnuInfo})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileDatabase, Me.mnuFileNew, Me.mnuFileOpen, Me.mnuSep1, Me.mnuFileApplicant, Me.mnuSep2, Me.mnuFileLanguage, Me.mnuFileConfig, Me.mnuSep3, Me.mnuFileExport, Me.mnuFileImport, Me.mnuSep4, Me.mnuFileExit})
        Me.mnuFile.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuFile.Text = "File"
        '
        'mnuFileDatabase
        '
        Me.mnuFileDatabase.Index = 0
        Me.mnuFileDatabase.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileDatabaseCreate, Me.mnuFileDatabaseAttach, Me.mnuFileDatabaseRepair})
        Me.mnuFileDatabase.Text = "Database"
        '
        'mnuFileDatabaseCreate
        '
        Me.mnuFileDatabaseCreate.Index = 0
        Me.mnuFileDatabaseCreate.Text = "Create"
        '
        'mnuFileDatabaseAttach
        '
        Me.mnuFileDatabaseAttach.Index = 1
        Me.mnuFileDatabaseAttach.Text = "Attach"
        '
        'mnuFileDatabaseRepair
        '
        Me.mnuFileDatabaseRepair.Index = 2
        Me.mnuFileDatabaseRepair.Text = "Repair"
        '
        'mnuFileNew
        '
        Me.mnuFileNew.Index = 1
        Me.mnuFileNew.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileNew1, Me.mnuFileNew2, Me.mnuFileNew3, Me.mnuFileNew4, Me.mnuFileNew5})
        Me.mnuFileNew.Text = "New..."
        '
        'mnuFileNew1
        '
        Me.mnuFileNew1.Index = 0
        Me.mnuFileNew1.Text = "Std 1"
        '
        'mnuFileNew2
        '
        Me.mnuFileNew2.Index = 1
        Me.mnuFileNew2.Text = "Std 2"
        '
        'mnuFileNew3
        '
        Me.mnuFileNew3.Index = 2
        Me.mnuFileNew3.Text = "Std 3"
        '
        'mnuFileNew4
        '
        Me.mnuFileNew4.Index = 3
        Me.mnuFileNew4.Text = "Std 4"
        '
        'mnuFileNew5
        '
        Me.mnuFileNew5.Index = 4
        Me.mnuFileNew5.Text = "Std 5"
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Index = 2
        Me.mnuFileOpen.Text = "Open..."
        '
        'mnuSep1
        '
        Me.mnuSep1.Index = 3
        Me.mnuSep1.Text = "-"
        '
        'mnuFileApplicant
        '
        Me.mnuFileApplicant.Index = 4
        Me.mnuFileApplicant.Text = "Applicant"
        '
        'mnuSep2
        '
        Me.mnuSep2.Index = 5
        Me.mnuSep2.Text = "-"
        '
        'mnuFileLanguage
        '
        Me.mnuFileLanguage.Index = 6
        Me.mnuFileLanguage.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileLangEnglish, Me.mnuFileLangSwedish, Me.mnuFileLangGerman, Me.mnuFileLangFrench, Me.mnuFileLangSpanish, Me.mnuFileLangDanish, Me.mnuFileLangFinnish, Me.mnuFileLangNorwegian})
        Me.mnuFileLanguage.Text = "Language"
        '
        'mnuFileLangEnglish
        '
        Me.mnuFileLangEnglish.Index = 0
        Me.mnuFileLangEnglish.Text = "Engelska"
        '
        'mnuFileLangSwedish
        '
        Me.mnuFileLangSwedish.Index = 1
        Me.mnuFileLangSwedish.Text = "Svenska"
        '
        'mnuFileLangGerman
        '
        Me.mnuFileLangGerman.Index = 2
        Me.mnuFileLangGerman.Text = "Tyska"
        '
        'mnuFileLangFrench
        '
        Me.mnuFileLangFrench.Index = 3
        Me.mnuFileLangFrench.Text = "Franska"
        '
        'mnuFileLangSpanish
        '
        Me.mnuFileLangSpanish.Index = 4
        Me.mnuFileLangSpanish.Text = "Spanska"
        '
        'mnuFileLangDanish
        '
        Me.mnuFileLangDanish.Index = 5
        Me.mnuFileLangDanish.Text = "Danska"
        '
        'mnuFileLangFinnish
        '
        Me.mnuFileLangFinnish.Index = 6
        Me.mnuFileLangFinnish.Text = "Finska"
        '
        'mnuFileLangNorwegian
        '
        Me.mnuFileLangNorwegian.Index = 7
        Me.mnuFileLangNorwegian.Text = "Norska"
        '
        'mnuFileConfig
        '
        Me.mnuFileConfig.Index = 7
        Me.mnuFileConfig.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileConfigUSBDevice, Me.mnuFileConfigUSBDeviceUp, Me.mnuFileConfigUSBDeviceCenter, Me.mnuFileConfigUSBDeviceDown, Me.mnuFileConfigEFMDevice, Me.mnuFileConfigStoragePath, Me.mnuFileConfigEraseUSBDevice, Me.mnuFileConfigUSB_4761, Me.mnuCommLogging})
        Me.mnuFileConfig.Text = "Configuration"
        '
        'mnuFileConfigUSBDevice
        '
        Me.mnuFileConfigUSBDevice.Index = 0
        Me.mnuFileConfigUSBDevice.Text = "MFM 3000 Device"
        '
        'mnuFileConfigUSBDeviceUp
        '
        Me.mnuFileConfigUSBDeviceUp.Index = 1
        Me.mnuFileConfigUSBDeviceUp.Text = "MFM 2000 +300mm"
        '
        'mnuFileConfigUSBDeviceCenter
        '
        Me.mnuFileConfigUSBDeviceCenter.Index = 2
        Me.mnuFileConfigUSBDeviceCenter.Text = "MFM 2000 Center"
        '
        'mnuFileConfigUSBDeviceDown
        '
        Me.mnuFileConfigUSBDeviceDown.Index = 3
        Me.mnuFileConfigUSBDeviceDown.Text = "MFM 2000 -300mm"
        '
        'mnuFileConfigEFMDevice
        '
        Me.mnuFileConfigEFMDevice.Index = 4
        Me.mnuFileConfigEFMDevice.Text = "EFM 200 Device"
        '
        'mnuFileConfigStoragePath
        '
        Me.mnuFileConfigStoragePath.Index = 5
        Me.mnuFileConfigStoragePath.Text = "Stored Measurements Path"
        '
        'mnuFileConfigEraseUSBDevice
        '
        Me.mnuFileConfigEraseUSBDevice.Index = 6
        Me.mnuFileConfigEraseUSBDevice.Text = "Erase MFM 3000 Memory"
        '
        'mnuFileConfigUSB_4761
        '
        Me.mnuFileConfigUSB_4761.Index = 7
        Me.mnuFileConfigUSB_4761.Text = "USB-4761"
        '
        'mnuCommLogging
        '
        Me.mnuCommLogging.Index = 8
        Me.mnuCommLogging.Text = "Communication logging"
        '
        'mnuSep3
        '
        Me.mnuSep3.Index = 8
        Me.mnuSep3.Text = "-"
        '
        'mnuFileExport
        '
        Me.mnuFileExport.Enabled = False
        Me.mnuFileExport.Index = 9
        Me.mnuFileExport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileExportToDatabase, Me.mnuFileExportMeasurement})
        Me.mnuFileExport.Text = "Export"
        '
        'mnuFileExportToDatabase
        '
        Me.mnuFileExportToDatabase.Index = 0
        Me.mnuFileExportToDatabase.Text = "Expansion binärdata till Databas"
        '
        'mnuFileExportMeasurement
        '
        Me.mnuFileExportMeasurement.Index = 1
        Me.mnuFileExportMeasurement.Text = "Export mätning"
        '
        'mnuFileImport
        '
        Me.mnuFileImport.Index = 10
        Me.mnuFileImport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileImportFromInstrument})
        Me.mnuFileImport.Text = "Import"
        '
        'mnuFileImportFromInstrument
        '
        Me.mnuFileImportFromInstrument.Index = 0
        Me.mnuFileImportFromInstrument.Text = "From Instrument"
        '
        'mnuSep4
        '
        Me.mnuSep4.Index = 11
        Me.mnuSep4.Text = "-"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Index = 12
        Me.mnuFileExit.Text = "Exit"
        '
        'mnuCommunication
        '
        Me.mnuCommunication.Index = 1
        Me.mnuCommunication.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCommUSB, Me.mnuMFM2000})
        Me.mnuCommunication.Text = "Kommunikation"
        Me.mnuCommunication.Visible = False
        '
        'mnuCommUSB
        '
        Me.mnuCommUSB.Index = 0
        Me.mnuCommUSB.Text = "USB"
        '
        'mnuMFM2000
        '
        Me.mnuMFM2000.Index = 1
        Me.mnuMFM2000.Text = "MFM2000"
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 2
        Me.mnuOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOptionsConfig, Me.mnuOptionsMeasConfig})
        Me.mnuOptions.Text = "Alternativ"
        Me.mnuOptions.Visible = False
        '
        'mnuOptionsConfig
        '
        Me.mnuOptionsConfig.Index = 0
        Me.mnuOptionsConfig.Text = "Konfiguration"
        '
        'mnuOptionsMeasConfig
        '
        Me.mnuOptionsMeasConfig.Index = 1
        Me.mnuOptionsMeasConfig.Text = "Mätkonfiguration"
        '
        'mnuInfo
        '
        Me.mnuInfo.Index = 3
        Me.mnuInfo.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuInfoAbout})
        Me.mnuInfo.Text = "Info"
        '
        'mnuInfoAbout
        '
        Me.mnuInfoAbout.Index = 0
        Me.mnuInfoAbout.MergeType = System.Windows.Forms.MenuMerge.Remove
        Me.mnuInfoAbout.Text = "Om..."
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        Me.ErrorProvider1.DataMember = ""
        '
        'tmrMain
        '
        Me.tmrMain.Interval = 10
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(967, 607)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.Location = New System.Drawing.Point(49, 117)
        Me.Menu = Me.MainMenu1
        Me.Name = THIS_MODULE_NAME
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MFM Software"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
