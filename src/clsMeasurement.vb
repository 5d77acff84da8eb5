''' <summary>
''' One TCO measurement: its description and standard, and for each position (1 to PositionsCount;
''' slot 0 is the scratch slot that the moves use) the values of each band (band 1 is measured).
''' </summary>
Friend Class clsMeasurement
    ''' <summary>
    ''' Prefix of the routine names written to the error log.
    ''' </summary>
    Private Const mstrModName As String = "clsMeasurement"

    Private mintID As Integer
    Private mstrDescription As String = ""
    Private mintMeasStandardNo As Integer
    Private mintPositionsCount As Integer

    ''' <summary>
    ''' Position arrays run 0 to gconMaxPositions, which is 101 slots. The band dimension runs 0 to
    ''' 3, but DBRead and DBWrite fill and save band 1 only.
    ''' </summary>
    Friend PosDescription(gconMaxPositions) As String
    Friend MeasPositionDate(gconMaxPositions) As Date
    Friend BandStandardNo(gconMaxPositions, 3) As Integer
    Friend ZoomMode(gconMaxPositions, 3) As Integer
    Friend RMSValue(gconMaxPositions, 3) As Single
    Friend HighValue(gconMaxPositions, 3) As Single
    Friend FreqHiValue(gconMaxPositions, 3) As Single
    Friend SecondValue(gconMaxPositions, 3) As Single
    Friend FreqSecondValue(gconMaxPositions, 3) As Single
    Friend LowFreqLimit(gconMaxPositions, 3) As Single
    Friend HighFreqLimit(gconMaxPositions, 3) As Single
    ''' <summary>
    ''' The 295 spectrum codes (1 to 295) of each position and band.
    ''' </summary>
    Friend MeasValue(gconMaxPositions, 3, 295) As Integer

    ''' <summary>
    ''' MeasID in the database; 0 until the measurement has been saved.
    ''' </summary>
    Friend Property ID() As Integer
        Get
            ID = mintID
        End Get
        Set(ByVal Value As Integer)
            mintID = Value
        End Set
    End Property

    Friend Property Description() As String
        Get
            Description = mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    Friend Property MeasStandardNo() As Integer
        Get
            MeasStandardNo = mintMeasStandardNo
        End Get
        Set(ByVal Value As Integer)
            mintMeasStandardNo = Value
        End Set
    End Property

    Friend Property PositionsCount() As Integer
        Get
            PositionsCount = mintPositionsCount
        End Get
        Set(ByVal Value As Integer)
            ' DBWrite saves positions 1 to this value, and nothing checks it. A value above
            ' gconMaxPositions raises an index error inside DBWrite, which is logged and makes it
            ' return False.
            mintPositionsCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the measurement whose MeasID is ID, with its positions. False when an error was logged.
    ''' </summary>
    Friend Function DBRead() As Boolean
        Dim cnDB As New ADODB.Connection
        Dim rsDB As ADODB.Recordset
        Dim strCodes() As String
        Dim intPos As Integer
        Dim intLoop As Integer
        Dim strFncName As String = mstrModName & "_DBRead"

        ' Set first, so every exception path leaves the result False.
        DBRead = False
        Try
            cnDB.Open(gstrDBConnection)
            ' When no measurement row has this ID, Description and MeasStandardNo keep their
            ' earlier values. The positions are still read, and the function can still return
            ' True.
            rsDB = ExecuteCommand(cnDB, "SELECT * FROM tblTCOMeasurement WHERE MeasID = ?", mintID)
            If Not rsDB.EOF Then
                mstrDescription = "" & rsDB.Fields("Description").Value
                mintMeasStandardNo = rsDB.Fields("MeasStandardNo").Value
            End If
            rsDB.Close()

            ' Reset so a measurement without position rows ends with 0. Afterwards the count is
            ' the last PosNo read, which is the highest because of ORDER BY. Example: PosNo 1, 2,
            ' 5 gives 5, and slots 3 and 4 keep whatever they held before.
            mintPositionsCount = 0
            rsDB = ExecuteCommand(cnDB, "SELECT * FROM tblTCOPosition WHERE MeasID = ? ORDER BY PosNo", mintID)
            Do While Not rsDB.EOF
                ' PosNo is the array index as it stands. A row above gconMaxPositions raises an
                ' index error that is caught and logged.
                intPos = rsDB.Fields("PosNo").Value
                PosDescription(intPos) = "" & rsDB.Fields("PosDescription").Value
                MeasPositionDate(intPos) = rsDB.Fields("MeasPositionDate").Value
                BandStandardNo(intPos, 1) = rsDB.Fields("BandStandardNo").Value
                RMSValue(intPos, 1) = rsDB.Fields("RMSValue").Value
                HighValue(intPos, 1) = rsDB.Fields("HighValue").Value
                FreqHiValue(intPos, 1) = rsDB.Fields("FreqHiValue").Value
                SecondValue(intPos, 1) = rsDB.Fields("SecondValue").Value
                FreqSecondValue(intPos, 1) = rsDB.Fields("FreqSecondValue").Value
                LowFreqLimit(intPos, 1) = rsDB.Fields("LowFreqLimit").Value
                HighFreqLimit(intPos, 1) = rsDB.Fields("HighFreqLimit").Value
                ZoomMode(intPos, 1) = rsDB.Fields("ZoomMode").Value
                ' MeasValues is the comma list DBWrite stores. Element k-1 becomes code k:
                ' "12,7,…" sets code 1 to 12 and code 2 to 7. Each text converts to Integer on
                ' assignment. A list with fewer than 295 entries raises an index error, which is
                ' logged and returns False.
                strCodes = Split(rsDB.Fields("MeasValues").Value, ",")
                For intLoop = 1 To 295
                    MeasValue(intPos, 1, intLoop) = strCodes(intLoop - 1)
                Next
                mintPositionsCount = intPos
                rsDB.MoveNext()
            Loop
            rsDB.Close()
            DBRead = True
        Catch excError As Exception
            ErrorLogWrite(strFncName, excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
        Finally
            ' Runs on success and on failure alike.
            cnDB.Close()
        End Try
    End Function

    ''' <summary>
    ''' Saves the measurement with its positions: under ID when it has one (its old rows are
    ''' replaced), else under a new MeasID, MAX(MeasID) + 1. False when an error was logged.
    ''' </summary>
    Friend Function DBWrite() As Boolean
        Dim cnDB As New ADODB.Connection
        Dim rsDB As ADODB.Recordset
        Dim strCodes(294) As String
        Dim intPos As Integer
        Dim intLoop As Integer
        Dim strFncName As String = mstrModName & "_DBWrite"

        DBWrite = False
        Try
            cnDB.Open(gstrDBConnection)
            ' ID 0 means the measurement was never saved. MAX gives Null on an empty table, so the
            ' first ID is 1. Otherwise it is MAX + 1: IDs 1, 2 and 7 give 8.
            If mintID = 0 Then
                rsDB = cnDB.Execute("SELECT MAX(MeasID) AS MaxID FROM tblTCOMeasurement")
                If IsDBNull(rsDB.Fields("MaxID").Value) Then
                    mintID = 1
                Else
                    mintID = rsDB.Fields("MaxID").Value + 1
                End If
                rsDB.Close()
            Else
                ' The old rows are deleted, not updated, because PositionsCount may have shrunk
                ' and higher positions must not linger.
                ExecuteCommand(cnDB, "DELETE FROM tblTCOMeasurement WHERE MeasID = ?", mintID)
                ExecuteCommand(cnDB, "DELETE FROM tblTCOPosition WHERE MeasID = ?", mintID)
            End If
            ' MeasDate is the time of saving, not a value held by the class. ExecuteCommand types
            ' each value by VarType: Integer, Date, and everything else as text.
            ExecuteCommand(cnDB, "INSERT INTO tblTCOMeasurement (MeasID, Description, MeasStandardNo, PositionsCount, MeasDate) VALUES (?, ?, ?, ?, ?)", _
                           mintID, mstrDescription, mintMeasStandardNo, mintPositionsCount, Now)
            ' Only positions 1 to PositionsCount are saved. Slot 0 and bands 2 and 3 never reach
            ' the database.
            For intPos = 1 To mintPositionsCount
                For intLoop = 1 To 295
                    ' The codes are joined in the order 1 to 295, which is the format DBRead
                    ' splits.
                    strCodes(intLoop - 1) = MeasValue(intPos, 1, intLoop).ToString
                Next
                ' The values follow the column order exactly, because ExecuteCommand fills the ?
                ' placeholders by position.
                ExecuteCommand(cnDB, "INSERT INTO tblTCOPosition (MeasID, PosNo, PosDescription, MeasPositionDate, BandStandardNo, RMSValue, HighValue, " & _
                               "FreqHiValue, SecondValue, FreqSecondValue, LowFreqLimit, HighFreqLimit, ZoomMode, MeasValues) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", _
                               mintID, intPos, PosDescription(intPos), MeasPositionDate(intPos), BandStandardNo(intPos, 1), RMSValue(intPos, 1), HighValue(intPos, 1), _
                               FreqHiValue(intPos, 1), SecondValue(intPos, 1), FreqSecondValue(intPos, 1), LowFreqLimit(intPos, 1), HighFreqLimit(intPos, 1), _
                               ZoomMode(intPos, 1), Join(strCodes, ","))
            Next
            DBWrite = True
        Catch excError As Exception
            ErrorLogWrite(strFncName, excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
        Finally
            cnDB.Close()
        End Try
    End Function

End Class
