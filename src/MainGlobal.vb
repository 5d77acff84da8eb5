Imports Microsoft.Win32

''' <summary>
''' Start of the program and the objects, forms and settings that every part of it shares.
''' </summary>
Module MainGlobal
    Private Const cstrModuleName As String = "MainGlobal"

    ''' <summary>
    ''' The highest position number a measurement holds. Slot 0 is the scratch slot of the moves.
    ''' </summary>
    Friend Const gconMaxPositions As Integer = 100

    Friend Structure structConfig
        Dim DatabaseName As String
        Dim MeasStoragePath As String
    End Structure

    Friend gstructConfig As structConfig
    Friend gstrRegistryPath As String = "SOFTWARE\MFM Software for TCO testing"
    Friend gstrDBConnection As String
    Friend gclsCurrentMeasurement As clsMeasurement
    Friend gclsMFMStorageFetch As clsMFMStorageFetch

    Friend gfrmEFMDevice As frmEFMDevice
    Friend gfrmInfo As frmInfo
    Friend gfrmApplicant As frmApplicant
    Friend gfrmMeasTCOTestSearch As frmMeasTCOTestSearch
    Friend gfrmMeasurementTCOTest As frmMeasurementTCOTest
    Friend gfrmNewMeasTCOTest As frmNewMeasTCOTest
    Friend gfrmUSBDevice As frmMFMDevice
    Friend gfrmUSB_4761 As frmUSB_4761
    Friend gfrmMeasConfig As frmMeasConfig
    Friend gfrmMFMStorageFetch As frmMFMStorageFetch
    Friend gfrmMFMEraseMemory As frmMFMEraseMemory

    ''' <summary>
    ''' Serial numbers of the devices, by device number: 0 the MFM 2000 (and EFM 200), 1 to 3 the
    ''' -300mm, Center and +300mm meters.
    ''' </summary>
    Friend gintCurrentDeviceNo As Integer
    Friend gstrUSBDeviceName(3) As String

    Friend gflagCommLogging As Boolean
    Friend gflagAck As Boolean
    Friend gflagNAck As Boolean
    Friend gflagBusy As Boolean
    ''' <summary>
    ''' Import and erase need the device licence. Nothing in the program sets it.
    ''' </summary>
    Friend gflagDeviceLicence As Boolean

    Friend gintCurLanguageNo As Integer
    Friend gintCurrentViewPositionNo As Integer
    Friend gintCurrentViewBandNo As Integer = 1

    Friend gstrTCOStandard() As String = {"", "Std 1", "Std 2", "Std 3", "Std 4", "Std 5"}
    Friend gstrTCOPosDegrees(gconMaxPositions) As String
    Friend gstrTCOPosDistance(gconMaxPositions) As String
    Friend gstrTCOPosBackground(gconMaxPositions) As String
    Friend gstrTCOPosition(gconMaxPositions) As String

    Friend Sub Main()
        Application.EnableVisualStyles()
        ReadConfiguration()
        Application.Run(New frmMain)
    End Sub

    ''' <summary>
    ''' Reads the settings from the registry, sets the language, creates the global objects and
    ''' opens the database when one is set.
    ''' </summary>
    Friend Sub ReadConfiguration()
        Dim objRegKey As RegistryKey
        Dim intNo As Integer

        gstructConfig.DatabaseName = ""
        gstructConfig.MeasStoragePath = ""
        gintCurLanguageNo = 2
        Try
            objRegKey = Registry.LocalMachine.OpenSubKey(gstrRegistryPath)
            If Not (objRegKey Is Nothing) Then
                gstructConfig.DatabaseName = objRegKey.GetValue("DatabaseName", "")
                gstructConfig.MeasStoragePath = objRegKey.GetValue("MeasStoragePath", "")
                gintCurLanguageNo = objRegKey.GetValue("Language", 2)
                For intNo = 0 To 3
                    gstrUSBDeviceName(intNo) = objRegKey.GetValue("USBDeviceName" & intNo.ToString, "")
                Next
                objRegKey.Close()
            End If
        Catch ex As Exception
            ErrorLogWrite(cstrModuleName & "_ReadConfiguration", ex.Source & ": " & ex.GetType.ToString & "/" & ex.Message)
        End Try
        SetLanguage()

        gclsCurrentMeasurement = New clsMeasurement
        gclsMFMStorageFetch = New clsMFMStorageFetch
        If Len(Trim(gstructConfig.DatabaseName)) > 0 Then AccessDatabaseInit()
    End Sub

End Module
