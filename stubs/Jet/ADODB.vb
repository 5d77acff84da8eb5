' Stand-in for Microsoft's ADODB COM library (with the Jet engine), doing the work on SQLite.

Namespace ADODB

    Public Enum DataTypeEnum
        adEmpty = 0
        adInteger = 3
        adSingle = 4
        adDate = 7
        adLongVarWChar = 203
    End Enum

    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum

    Public Class Connection

        Private mConnection As SqliteConnection

        Public Property ConnectionString As String = ""

        ' Opens the database file named by the Data Source key; fails if it does not exist or is
        ' not a database.
        Public Sub Open(Optional ByVal ConnectionString As String = "")
            If mConnection IsNot Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            mConnection = JetFile.OpenFile(JetFile.DataSource(Me.ConnectionString), True)
        End Sub

        ''' <summary>
        ''' Only the command text is taken here, unlike ADO, whose Execute also accepts
        ''' RecordsAffected and Options.
        ''' </summary>
        Public Function Execute(ByVal CommandText As String) As Recordset
            Return Run(CommandText, New List(Of Object))
        End Function

        Public Sub Close()
            If mConnection IsNot Nothing Then mConnection.Dispose()
            mConnection = Nothing
        End Sub

        ' Runs the SQL with the values bound to its ? placeholders in order, and reads all rows.
        Friend Function Run(ByVal CommandText As String, ByVal Values As List(Of Object)) As Recordset
            If mConnection Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Using cmd As SqliteCommand = JetFile.NewCommand(mConnection, CommandText, Values.ToArray())
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    Return New Recordset(reader)
                End Using
            End Using
        End Function

    End Class

    Public Class Command

        Public Property ActiveConnection As Connection
        Public Property CommandText As String = ""
        Public ReadOnly Property Parameters As New Parameters

        ''' <summary>
        ''' Name, Type, Direction and Size are ignored and only Value is kept, unlike ADO, where the
        ''' parameter carries all of them and Type governs how the value is sent.
        ''' </summary>
        Public Function CreateParameter(Optional ByVal Name As String = "", Optional ByVal Type As DataTypeEnum = DataTypeEnum.adEmpty, Optional ByVal Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional ByVal Size As Integer = 0, Optional ByVal Value As Object = Nothing) As Parameter
            Return New Parameter With {.Value = Value}
        End Function

        Public Function Execute() As Recordset
            If ActiveConnection Is Nothing Then Throw New InvalidOperationException("The command has no active connection.")
            Return ActiveConnection.Run(CommandText, Parameters.Items.ConvertAll(Function(p) p.Value))
        End Function

    End Class

    Public Class Parameter
        Public Property Value As Object
    End Class

    Public Class Parameters

        Friend ReadOnly Items As New List(Of Parameter)

        Public Sub Append(ByVal [Object] As Parameter)
            Items.Add([Object])
        End Sub

    End Class

    Public Class Recordset

        Private mNames As String() = {}
        Private mRows As New List(Of Object())
        Private mPosition As Integer

        ' Reads all rows, converting values to the types Jet would give.
        Friend Sub New(ByVal Reader As SqliteDataReader)
            ReDim mNames(Reader.FieldCount - 1)
            For i As Integer = 0 To Reader.FieldCount - 1
                mNames(i) = Reader.GetName(i)
            Next
            While Reader.Read()
                Dim row(Reader.FieldCount - 1) As Object
                For i As Integer = 0 To Reader.FieldCount - 1
                    row(i) = JetFile.JetValue(Reader.GetValue(i), Reader.GetDataTypeName(i))
                Next
                mRows.Add(row)
            End While
        End Sub

        ' True when there is no current row.
        Public ReadOnly Property EOF As Boolean
            Get
                Return mPosition >= mRows.Count
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal Name As String) As Field
            Get
                Dim index As Integer = Array.FindIndex(mNames, Function(n) String.Equals(n, Name, StringComparison.OrdinalIgnoreCase))
                If index < 0 Then Throw New IndexOutOfRangeException("Item cannot be found in the collection: " & Name)
                Return Fields(index)
            End Get
        End Property

        Public ReadOnly Property Fields(ByVal Index As Integer) As Field
            Get
                If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
                Return New Field With {.Value = mRows(mPosition)(Index)}
            End Get
        End Property

        Public Sub MoveNext()
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            mPosition += 1
        End Sub

        ''' <summary>
        ''' After Close, reading a field fails with the EOF error, unlike ADO, where any access to a
        ''' closed recordset raises "operation is not allowed when the object is closed".
        ''' </summary>
        Public Sub Close()
            mRows.Clear()
            mPosition = 0
        End Sub

    End Class

    ' The column value at the current row when the field was taken; DBNull.Value for NULL.
    Public Class Field
        Public Property Value As Object
    End Class

    ' Opening files and running SQL on SQLite, shared by ADOX, ADODB and JRO.
    Friend Module JetFile

        ' The file named by the Data Source key of a Jet connection string.
        Function DataSource(ByVal ConnectString As String) As String
            For Each part As String In ConnectString.Split(";"c)
                Dim pair As String() = part.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso String.Equals(pair(0).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then
                    Return pair(1).Trim().Trim(""""c)
                End If
            Next
            Throw New ArgumentException("The connection string has no Data Source: " & ConnectString)
        End Function

        ' Opens the file, and reads the schema so that a file that is not a database fails here.
        Function OpenFile(ByVal FileName As String, ByVal MustExist As Boolean) As SqliteConnection
            If MustExist AndAlso Not File.Exists(FileName) Then Throw New FileNotFoundException("Could not find file '" & FileName & "'.", FileName)
            Dim builder As New SqliteConnectionStringBuilder With {.DataSource = FileName, .FailIfMissing = MustExist}
            Dim cn As New SqliteConnection(builder.ToString())
            Try
                cn.Open()
                RunNonQuery(cn, "SELECT COUNT(*) FROM sqlite_master")
            Catch
                cn.Dispose()
                Throw
            End Try
            Return cn
        End Function

        Function NewCommand(ByVal Cn As SqliteConnection, ByVal Sql As String, ByVal ParamArray Values As Object()) As SqliteCommand
            Dim cmd As SqliteCommand = Cn.CreateCommand()
            cmd.CommandText = Sql
            For Each value As Object In Values
                cmd.Parameters.Add(New SqliteParameter With {.Value = If(value, DBNull.Value)})
            Next
            Return cmd
        End Function

        Sub RunNonQuery(ByVal Cn As SqliteConnection, ByVal Sql As String, ByVal ParamArray Values As Object())
            Using cmd As SqliteCommand = NewCommand(Cn, Sql, Values)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        ' Jet has no 64-bit integers; SINGLE columns give Single.
        Function JetValue(ByVal Value As Object, ByVal DeclaredType As String) As Object
            If TypeOf Value Is Long AndAlso CLng(Value) >= Integer.MinValue AndAlso CLng(Value) <= Integer.MaxValue Then Return CInt(Value)
            If TypeOf Value Is Double AndAlso String.Equals(DeclaredType, "SINGLE", StringComparison.OrdinalIgnoreCase) Then Return CSng(Value)
            Return Value
        End Function

    End Module

End Namespace
