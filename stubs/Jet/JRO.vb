' Stand-in for Microsoft's JRO COM library (with the Jet engine), doing the work on SQLite.

Namespace JRO

    Public Class JetEngine

        ' Writes a compacted copy of the source database to the destination file; fails if the
        ' destination already exists, as Jet does.
        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
            Dim source As String = ADODB.JetFile.DataSource(SourceConnection)
            Dim dest As String = ADODB.JetFile.DataSource(Destconnection)
            If File.Exists(dest) Then Throw New IOException("Database already exists.")
            Using cn As SqliteConnection = ADODB.JetFile.OpenFile(source, True)
                ADODB.JetFile.RunNonQuery(cn, "VACUUM INTO ?", dest)
            End Using
        End Sub

    End Class

End Namespace
