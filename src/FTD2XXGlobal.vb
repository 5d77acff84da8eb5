''' <summary>
''' Declarations of the FTDI D2XX driver (FTD2XX.DLL) and the control characters of the MFM
''' protocol. String buffers are passed ByVal, so the driver can fill them.
''' </summary>
Module FTD2XXGlobal
    Friend Declare Function FT_ListDevices Lib "FTD2XX.DLL" (ByVal intIndex As Integer, ByVal strBuffer As String, ByVal intFlags As Integer) As Integer
    ''' <summary>
    ''' The same FT_ListDevices entry point as the declaration above, but with a ByRef first
    ''' argument. With FT_LIST_NUMBER_ONLY the driver writes the number of connected devices into
    ''' intCount.
    ''' </summary>
    Friend Declare Function FT_GetNumDevices Lib "FTD2XX.DLL" Alias "FT_ListDevices" (ByRef intCount As Integer, ByVal strBuffer As String, ByVal intFlags As Integer) As Integer
    ''' <summary>
    ''' FT_OpenEx under another name. With FT_OPEN_BY_SERIAL_NUMBER the first argument is read as a
    ''' serial number, and the handle for all later calls comes back in intHandle.
    ''' </summary>
    Friend Declare Function FT_OpenBySerialNumber Lib "FTD2XX.DLL" Alias "FT_OpenEx" (ByVal strSerialNumber As String, ByVal intFlags As Integer, ByRef intHandle As Integer) As Integer
    Friend Declare Function FT_Close Lib "FTD2XX.DLL" (ByVal intHandle As Integer) As Integer
    Friend Declare Function FT_ResetDevice Lib "FTD2XX.DLL" (ByVal intHandle As Integer) As Integer
    Friend Declare Function FT_Purge Lib "FTD2XX.DLL" (ByVal intHandle As Integer, ByVal intMask As Integer) As Integer
    Friend Declare Function FT_SetBaudRate Lib "FTD2XX.DLL" (ByVal intHandle As Integer, ByVal intBaudRate As Integer) As Integer
    Friend Declare Function FT_SetDataCharacteristics Lib "FTD2XX.DLL" (ByVal intHandle As Integer, ByVal bytWordLength As Byte, ByVal bytStopBits As Byte, ByVal bytParity As Byte) As Integer
    Friend Declare Function FT_SetFlowControl Lib "FTD2XX.DLL" (ByVal intHandle As Integer, ByVal shtFlowControl As Short, ByVal bytXon As Byte, ByVal bytXoff As Byte) As Integer
    Friend Declare Function FT_SetRts Lib "FTD2XX.DLL" (ByVal intHandle As Integer) As Integer
    Friend Declare Function FT_SetDtr Lib "FTD2XX.DLL" (ByVal intHandle As Integer) As Integer
    ''' <summary>
    ''' intBufferSize is the count of bytes to send from strBuffer, and intBytesWritten reports how
    ''' many the driver actually took.
    ''' </summary>
    Friend Declare Function FT_Write_String Lib "FTD2XX.DLL" Alias "FT_Write" (ByVal intHandle As Integer, ByVal strBuffer As String, ByVal intBufferSize As Integer, ByRef intBytesWritten As Integer) As Integer
    Friend Declare Function FT_Read_String Lib "FTD2XX.DLL" Alias "FT_Read" (ByVal intHandle As Integer, ByVal strBuffer As String, ByVal intBufferSize As Integer, ByRef intBytesReturned As Integer) As Integer
    ''' <summary>
    ''' intRxBytes receives how many bytes wait in the receive queue, so a read can ask for exactly
    ''' that many.
    ''' </summary>
    Friend Declare Function FT_GetQueueStatus Lib "FTD2XX.DLL" (ByVal intHandle As Integer, ByRef intRxBytes As Integer) As Integer

    ''' <summary>
    ''' Every FT_ function returns a status code: FT_OK means success and any other value a failure.
    ''' </summary>
    Friend Const FT_OK As Integer = 0
    Friend Const FT_DEVICE_NOT_FOUND As Integer = 2
    Friend Const FT_OPEN_BY_SERIAL_NUMBER As Integer = 1
    ''' <summary>
    ''' Flags for FT_ListDevices. frmMFMDevice ORs FT_LIST_BY_INDEX with FT_OPEN_BY_SERIAL_NUMBER to
    ''' get the serial number of the device at a given index.
    ''' </summary>
    Friend Const FT_LIST_NUMBER_ONLY As Integer = &H80000000
    Friend Const FT_LIST_BY_INDEX As Integer = &H40000000
    ''' <summary>
    ''' Masks for FT_Purge. They can be ORed to clear both queues in one call.
    ''' </summary>
    Friend Const FT_PURGE_RX As Integer = 1
    Friend Const FT_PURGE_TX As Integer = 2
    Friend Const FT_DATA_BITS_8 As Byte = 8
    Friend Const FT_STOP_BITS_1 As Byte = 0
    Friend Const FT_PARITY_NONE As Byte = 0
    Friend Const FT_FLOW_RTS_CTS As Short = &H100
    Friend Const FT_XON As Byte = &H11
    Friend Const FT_XOFF As Byte = &H13

    ''' <summary>
    ''' Shared by every caller: FT_Handle is the device opened last, and FT_Status holds the result
    ''' of the latest driver call (frmMFMDevice writes it while listing).
    ''' </summary>
    Friend FT_Handle As Integer
    Friend FT_Status As Integer
    Friend FT_RxQ_Bytes As Integer

    Friend Const STX As String = Chr(2)
    Friend Const ETX As String = Chr(3)
    Friend Const ACK As String = Chr(6)
    Friend Const NAK As String = Chr(21)
    Friend Const CAN As String = Chr(24)

End Module
