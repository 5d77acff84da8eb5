' Stand-in for Microsoft's ADOX COM library (with the Jet engine), doing the work on SQLite.

Namespace ADOX

    Public Class Catalog

        ' Creates a new, empty database file; fails if the file already exists, as Jet does.
        ' Returns Nothing: no connection is left open on the new file.
        Public Function Create(ByVal ConnectString As String) As Object
            Dim fileName As String = ADODB.JetFile.DataSource(ConnectString)
            If File.Exists(fileName) Then Throw New IOException("Database already exists.")
            Using cn As SqliteConnection = ADODB.JetFile.OpenFile(fileName, False)
                ' Writes the database header, so the file is a valid SQLite database.
                ADODB.JetFile.RunNonQuery(cn, "PRAGMA user_version = 0")
            End Using
            Return Nothing
        End Function

    End Class

End Namespace
