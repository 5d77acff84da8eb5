' Stand-in for Microsoft's ADOX COM library (with the Jet engine), doing the work on SQLite.

Namespace ADOX

    Public Class Catalog

        ' The connection that Create leaves open on the new file, for the caller to close.
        Public Property ActiveConnection As ADODB.Connection

        ' Creates a new, empty database file; fails if the file already exists, as Jet does.
        ' Returns the connection it leaves open.
        Public Function Create(ByVal ConnectString As String) As Object
            Dim fileName As String = ADODB.JetFile.DataSource(ConnectString)
            If File.Exists(fileName) Then Throw New IOException("Database already exists.")
            Using cn As SqliteConnection = ADODB.JetFile.OpenFile(fileName, False)
                ' Writes the database header, so the file is a valid SQLite database.
                ADODB.JetFile.RunNonQuery(cn, "PRAGMA user_version = 0")
            End Using
            ActiveConnection = New ADODB.Connection
            ActiveConnection.Open(ConnectString)
            Return ActiveConnection
        End Function

    End Class

End Namespace
