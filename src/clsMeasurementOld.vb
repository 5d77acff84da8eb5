' Holds the settings and summary values of one stored measurement and loads them from the
' tblMeasurement table. A caller sets ID to the sequence ID, calls DBRead and then reads the
' properties. DBRead fills every field except the sequence ID from the matching row. NULL text
' columns become "?", numeric ones 0 and dates the current time, so callers never receive a
' database null.
Option Strict Off
Option Explicit On
Friend Class clsMeasurementOld
    '******************************************************************************
    'PURPOSE: Class module for old database read
    'GLOBALS: none
    'EXTERNS: none
    '******************************************************************************
    Private Const mstrModName As String = "clsMeasurementOld"
    '----- Properties --------------------------------------------------------------
    '----- Property variables ------------------------------------------------------
    Private mstrName As String 'name of measurement
    Private mlngSequenceID As Integer 'sequence ID
    Private mstrProject As String           'project String
    Private mstrOrganization As String      'organization String
    Private mstrDepartment As String      'department String
    Private mstrNote As String      'note String
    Private mstrStopReason As String
    Private mstrInstrument As String
    ''' <summary>
    ''' Mode and Store are copied as whole numbers from the row, and a NULL column gives 0, so 0
    ''' cannot be told apart from a missing value.
    ''' </summary>
    Private mintMode As Integer
    Private mintStore As Integer
    ''' <summary>
    ''' The three statistics are Single, so CSng keeps only about seven significant digits of a more
    ''' precise database value.
    ''' </summary>
    Private msngMeanValue As Single    'mean value (only input)
    Private msngMinValue As Single  'min value
    Private msngMaxValue As Single   'max value
    Private mintDataCount As Integer 'value count
    ''' <summary>
    ''' Start and stop default to Now on NULL, so a missing date reads as the moment of the read
    ''' rather than an empty date.
    ''' </summary>
    Private mdtmStartDate As Date 'start of measurement
    Private mdtmStopDate As Date 'stop of measurement
    Private mstrStartMethod As String
    ''' <summary>
    ''' Interval, burst length and frequency fields read 0 when their column is NULL, so 0 also
    ''' covers a missing value.
    ''' </summary>
    Private mintMeasInterval As Integer
    Private mintBurstLength As Integer
    Private mintSpectrumInterval As Integer
    Private mintWaveInterval As Integer
    Private mintUpperFreq As Integer
    Private mintLowerFreq As Integer

    'OK7DE-743, OK7DE-758
    Friend Property ID() As Integer
        Get
            ID = mlngSequenceID
        End Get
        Set(ByVal Value As Integer)
            mlngSequenceID = Value
        End Set
    End Property

    ''' <summary>
    ''' The setters only change the in-memory fields; nothing here writes them to the database, and
    ''' a DBRead that finds the row overwrites them.
    ''' </summary>
    Friend Property Name() As String
        Get
            Name = mstrName
        End Get
        Set(ByVal Value As String)
            mstrName = Value
        End Set
    End Property

    Friend Property Organization() As String
        Get
            Organization = mstrOrganization
        End Get
        Set(ByVal Value As String)
            mstrOrganization = Value
        End Set
    End Property

    Friend Property Department() As String
        Get
            Department = mstrDepartment
        End Get
        Set(ByVal Value As String)
            mstrDepartment = Value
        End Set
    End Property

    Friend Property Note() As String
        Get
            Note = mstrNote
        End Get
        Set(ByVal Value As String)
            mstrNote = Value
        End Set
    End Property

    Friend Property MinValue() As Single
        Get
            MinValue = msngMinValue
        End Get
        Set(ByVal Value As Single)
            msngMinValue = Value
        End Set
    End Property

    Friend Property MaxValue() As Single
        Get
            MaxValue = msngMaxValue
        End Get
        Set(ByVal Value As Single)
            msngMaxValue = Value
        End Set
    End Property

    Friend Property MeanValue() As Single
        Get
            MeanValue = msngMeanValue
        End Get
        Set(ByVal Value As Single)
            msngMeanValue = Value
        End Set
    End Property

    Friend Property DataCount() As Integer
        Get
            DataCount = mintDataCount
        End Get
        Set(ByVal Value As Integer)
            mintDataCount = Value
        End Set
    End Property

    Friend Property Instrument() As String
        Get
            Instrument = mstrInstrument
        End Get
        Set(ByVal Value As String)
            mstrInstrument = Value
        End Set
    End Property

    Friend Property StartDate() As Date
        Get
            StartDate = mdtmStartDate
        End Get
        Set(ByVal Value As Date)
            mdtmStartDate = Value
        End Set
    End Property

    Friend Property StopDate() As Date
        Get
            StopDate = mdtmStopDate
        End Get
        Set(ByVal Value As Date)
            mdtmStopDate = Value
        End Set
    End Property

    Friend Property StopReason() As String
        Get
            StopReason = mstrStopReason
        End Get
        Set(ByVal Value As String)
            mstrStopReason = Value
        End Set
    End Property
    Friend Property StartMethod() As String
        Get
            StartMethod = mstrStartMethod
        End Get
        Set(ByVal Value As String)
            mstrStartMethod = Value
        End Set
    End Property
    Friend Property Mode() As Integer
        Get
            Mode = mintMode
        End Get
        Set(ByVal Value As Integer)
            mintMode = Value
        End Set
    End Property
    Friend Property Store() As Integer
        Get
            Store = mintStore
        End Get
        Set(ByVal Value As Integer)
            mintStore = Value
        End Set
    End Property
    Friend Property BurstLength() As Integer
        Get
            BurstLength = mintBurstLength
        End Get
        Set(ByVal Value As Integer)
            mintBurstLength = Value
        End Set
    End Property

    Friend Property MeasInterval() As Integer
        Get
            MeasInterval = mintMeasInterval
        End Get
        Set(ByVal Value As Integer)
            mintMeasInterval = Value
        End Set
    End Property

    Friend Property WaveInterval() As Integer
        Get
            WaveInterval = mintWaveInterval
        End Get
        Set(ByVal Value As Integer)
            mintWaveInterval = Value
        End Set
    End Property

    Friend Property SpectrumInterval() As Integer
        Get
            SpectrumInterval = mintSpectrumInterval
        End Get
        Set(ByVal Value As Integer)
            mintSpectrumInterval = Value
        End Set
    End Property


    Friend Property UpperFrequency() As Integer
        Get
            UpperFrequency = mintUpperFreq
        End Get
        Set(ByVal Value As Integer)
            mintUpperFreq = Value
        End Set
    End Property

    Friend Property LowerFrequency() As Integer
        Get
            LowerFrequency = mintLowerFreq
        End Get
        Set(ByVal Value As Integer)
            mintLowerFreq = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns False only when an exception occurs; finding no row is not a failure.
    ''' </summary>
    Friend Function DBRead() As Boolean
        '-----------------------------------------------------------
        'PURPOSE: Read measurement definitions from database
        'PARAMS:  none
        'RETURNS: True if successful, false if failed
        '------------------------------------------------------------
        Dim cnDB As SqlClient.SqlConnection
        Dim cmdDB As SqlClient.SqlCommand
        Dim rsDB As SqlClient.SqlDataReader
        Dim strFncName As String
        Dim intRetries As Integer

        strFncName = mstrModName & "_DBRead"
        'Create new connection


        cnDB = New SqlClient.SqlConnection
        'Create new command to perform default database query
        cmdDB = New SqlClient.SqlCommand
        rsDB = Nothing
        intRetries = 0
        'Set initial failure return value
        DBRead = False

        Try
            Dim sqlquery As String
            ' The batch has two statements: USE switches to the configured database, then SELECT
            ' returns the row. The database name is joined into the text while the sequence ID
            ' travels as a parameter, so with database Meas and ID 12 the text is USE Meas SELECT
            ' * FROM tblMeasurement WHERE ([SequenceID] = @SequenceID); with 12 bound.
            sqlquery = "USE " & gstructConfig.DatabaseName
            'OK7DE-743, OK7DE-758
            sqlquery = sqlquery & " SELECT *"
            sqlquery = sqlquery & " FROM tblMeasurement"
            sqlquery = sqlquery + " WHERE ([SequenceID] = @SequenceID);"

            cmdDB.Connection = cnDB
            ' A new connection is built from gstrDBConnection on every call and closed again
            ' before returning.
            cmdDB.Connection.ConnectionString = gstrDBConnection
            ' Opening inside Try means an unreachable server is logged and reported as False
            ' rather than thrown to the caller.
            cmdDB.Connection.Open()

            cmdDB.CommandText = sqlquery
            cmdDB.Parameters.AddWithValue("@SequenceID", mlngSequenceID)

            'Read DB into recordset, return false if failed
            rsDB = cmdDB.ExecuteReader()

            ' Only the first matching row is read; when none matches, every field keeps its
            ' previous value and DBRead still returns True, so True does not prove the ID exists.
            If rsDB.Read() Then

                ' Each column is tested with IsDBNull first because CStr, CInt, CSng and CDate
                ' reject DBNull with an exception.
                If Not IsDBNull(rsDB.Item("Name")) Then
                    mstrName = CStr(rsDB.Item("Name"))
                Else
                    mstrName = "?"
                End If
                If Not IsDBNull(rsDB.Item("Project")) Then
                    mstrProject = CStr(rsDB.Item("Project"))
                Else
                    mstrProject = "?"
                End If
                If Not IsDBNull(rsDB.Item("Organization")) Then
                    mstrOrganization = CStr(rsDB.Item("Organization"))
                Else
                    mstrOrganization = "?"
                End If
                If Not IsDBNull(rsDB.Item("Department")) Then
                    mstrDepartment = CStr(rsDB.Item("Department"))
                Else
                    mstrDepartment = "?"
                End If
                If Not IsDBNull(rsDB.Item("Note")) Then
                    mstrNote = CStr(rsDB.Item("Note"))
                Else
                    mstrNote = "?"
                End If
                If Not IsDBNull(rsDB.Item("StopReason")) Then
                    mstrStopReason = CStr(rsDB.Item("StopReason"))
                Else
                    mstrStopReason = "?"
                End If

                If Not IsDBNull(rsDB.Item("Instrument")) Then
                    mstrInstrument = CStr(rsDB.Item("Instrument"))
                Else
                    mstrInstrument = "?"
                End If

                ' CInt rounds a fractional value half to even, so 2.5 becomes 2 and 3.5 becomes 4;
                ' a non-numeric value throws.
                If Not IsDBNull(rsDB.Item("Mode")) Then
                    mintMode = CInt(rsDB.Item("Mode"))
                Else
                    mintMode = 0
                End If

                If Not IsDBNull(rsDB.Item("Store")) Then
                    mintStore = CInt(rsDB.Item("Store"))
                Else
                    mintStore = 0
                End If

                If Not IsDBNull(rsDB.Item("MeanValue")) Then
                    msngMeanValue = CSng(rsDB.Item("MeanValue"))
                Else
                    msngMeanValue = 0
                End If

                If Not IsDBNull(rsDB.Item("MinValue")) Then
                    msngMinValue = CSng(rsDB.Item("MinValue"))
                Else
                    msngMinValue = 0
                End If

                If Not IsDBNull(rsDB.Item("MaxValue")) Then
                    msngMaxValue = CSng(rsDB.Item("MaxValue"))
                Else
                    msngMaxValue = 0
                End If

                If Not IsDBNull(rsDB.Item("DataCount")) Then
                    mintDataCount = CInt(rsDB.Item("DataCount"))
                Else
                    mintDataCount = 0
                End If

                If Not IsDBNull(rsDB.Item("StartMethod")) Then
                    mstrStartMethod = CStr(rsDB.Item("StartMethod"))
                Else
                    mstrStartMethod = "?"
                End If
                ' A NULL start and a NULL stop each take Now on their own line, so StopDate can
                ' come out slightly later than StartDate.
                If Not IsDBNull(rsDB.Item("StartDate")) Then
                    mdtmStartDate = CDate(rsDB.Item("StartDate"))
                Else
                    mdtmStartDate = Now
                End If

                If Not IsDBNull(rsDB.Item("StopDate")) Then
                    mdtmStopDate = CDate(rsDB.Item("StopDate"))
                Else
                    mdtmStopDate = Now
                End If

                If Not IsDBNull(rsDB.Item("MeasInterval")) Then
                    mintMeasInterval = CInt(rsDB.Item("MeasInterval"))
                Else
                    mintMeasInterval = 0
                End If

                If Not IsDBNull(rsDB.Item("BurstLength")) Then
                    mintBurstLength = CInt(rsDB.Item("BurstLength"))
                Else
                    mintBurstLength = 0
                End If

                If Not IsDBNull(rsDB.Item("SpectrumInterval")) Then
                    mintSpectrumInterval = CInt(rsDB.Item("SpectrumInterval"))
                Else
                    mintSpectrumInterval = 0
                End If


                If Not IsDBNull(rsDB.Item("WaveInterval")) Then
                    mintWaveInterval = CInt(rsDB.Item("WaveInterval"))
                Else
                    mintWaveInterval = 0
                End If

                If Not IsDBNull(rsDB.Item("UpperFreq")) Then
                    mintUpperFreq = CInt(rsDB.Item("UpperFreq"))
                Else
                    mintUpperFreq = 0
                End If

                If Not IsDBNull(rsDB.Item("LowerFreq")) Then
                    mintLowerFreq = CInt(rsDB.Item("LowerFreq"))
                Else
                    mintLowerFreq = 0
                End If

            End If

            ' True is set only after reader and connection have both closed without error.
            rsDB.Close()
            cnDB.Close()

            DBRead = True
        Catch excError As Exception
            ' A missing column or a value that cannot be converted also lands here; fields
            ' assigned before the failure keep their new values, the rest keep their old ones.
            ErrorLogWrite(strFncName, excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
            DBRead = False
        Finally
            'XP000617
            If cnDB.State <> ConnectionState.Closed Then cnDB.Close()
            ' The Finally block runs on both paths: it closes the connection if still open,
            ' disposes command and connection, then forces a full garbage collection and waits for
            ' pending finalizers, which blocks the caller on every read.
            cmdDB.Dispose()
            cnDB.Dispose()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try

    End Function

End Class
