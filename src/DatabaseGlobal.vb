''' <summary>
''' The Access database: opening it, creating the tables it lacks, and repairing it.
''' </summary>
Module DatabaseGlobal
    Private Const cstrModuleName As String = "DatabaseGlobal"
    Private Const cstrProvider As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="

    ''' <summary>
    ''' Sets gstrDBConnection for gstructConfig.DatabaseName, opens the database once and brings its
    ''' tables up to date. False, with a message, when it can't be opened.
    ''' </summary>
    Friend Function AccessDatabaseInit() As Boolean
        Dim cnDB As New ADODB.Connection

        AccessDatabaseInit = False
        gstrDBConnection = cstrProvider & gstructConfig.DatabaseName
        Try
            cnDB.Open(gstrDBConnection)
            cnDB.Close()
            UpdateAccessDatabase()
            AccessDatabaseInit = True
        Catch ex As Exception
            ErrorLogWrite(cstrModuleName & "_AccessDatabaseInit", ex.Source & ": " & ex.GetType.ToString & "/" & ex.Message)
            MessageBox.Show("The database " & gstructConfig.DatabaseName & " can't be opened!", "MFM Software for TCO testing", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Creates each table of the program that the database does not hold yet.
    ''' </summary>
    Friend Sub UpdateAccessDatabase()
        Dim cnDB As New ADODB.Connection

        Try
            cnDB.Open(gstrDBConnection)
            CreateMissingTable(cnDB, "tblTCOMeasurement", "MeasID INTEGER, Description TEXT(255), MeasStandardNo INTEGER, PositionsCount INTEGER, MeasDate DATETIME")
            CreateMissingTable(cnDB, "tblTCOPosition", "MeasID INTEGER, PosNo INTEGER, PosDescription TEXT(255), MeasPositionDate DATETIME, " & _
                "BandStandardNo INTEGER, RMSValue SINGLE, HighValue SINGLE, FreqHiValue SINGLE, SecondValue SINGLE, FreqSecondValue SINGLE, " & _
                "LowFreqLimit SINGLE, HighFreqLimit SINGLE, ZoomMode INTEGER, MeasValues MEMO")
            CreateMissingTable(cnDB, "tblApplicant", "Name TEXT(255), Address TEXT(255), Contact TEXT(255)")
        Catch ex As Exception
            ErrorLogWrite(cstrModuleName & "_UpdateAccessDatabase", ex.Source & ": " & ex.GetType.ToString & "/" & ex.Message)
        Finally
            cnDB.Close()
        End Try
    End Sub

    Private Sub CreateMissingTable(ByVal cnDB As ADODB.Connection, ByVal strTable As String, ByVal strColumns As String)
        Try
            cnDB.Execute("SELECT COUNT(*) FROM " & strTable).Close()
        Catch
            cnDB.Execute("CREATE TABLE " & strTable & " (" & strColumns & ")")
        End Try
    End Sub

    ''' <summary>
    ''' Compacts the database into a new file and puts that in place of the old one.
    ''' </summary>
    Friend Sub RepairAndCompactDatabase()
        Dim jroEngine As New JRO.JetEngine
        Dim strNewName As String = gstructConfig.DatabaseName & ".new"

        Try
            KillFile(strNewName)
            jroEngine.CompactDatabase(gstrDBConnection, cstrProvider & strNewName)
            Kill(gstructConfig.DatabaseName)
            Rename(strNewName, gstructConfig.DatabaseName)
        Catch ex As Exception
            ErrorLogWrite(cstrModuleName & "_RepairAndCompactDatabase", ex.Source & ": " & ex.GetType.ToString & "/" & ex.Message)
            MessageBox.Show("The database can't be repaired: " & ex.Message, "MFM Software for TCO testing", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Runs SQL on an open connection with its ? placeholders taken from objValues, in order.
    ''' </summary>
    Friend Function ExecuteCommand(ByVal cnDB As ADODB.Connection, ByVal strSQL As String, ByVal ParamArray objValues() As Object) As ADODB.Recordset
        Dim cmdDB As New ADODB.Command
        Dim objValue As Object
        Dim enmType As ADODB.DataTypeEnum

        cmdDB.ActiveConnection = cnDB
        cmdDB.CommandText = strSQL
        For Each objValue In objValues
            Select Case VarType(objValue)
                Case VariantType.Integer
                    enmType = ADODB.DataTypeEnum.adInteger
                Case VariantType.Single
                    enmType = ADODB.DataTypeEnum.adSingle
                Case VariantType.Date
                    enmType = ADODB.DataTypeEnum.adDate
                Case Else
                    objValue = "" & objValue
                    enmType = ADODB.DataTypeEnum.adLongVarWChar
            End Select
            cmdDB.Parameters.Append(cmdDB.CreateParameter("", enmType, ADODB.ParameterDirectionEnum.adParamInput, Len(objValue) + 1, objValue))
        Next
        ExecuteCommand = cmdDB.Execute()
    End Function

End Module
