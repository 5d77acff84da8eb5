''' <summary>
''' Tests the database code: each fact first calls StartProgram, then either builds a new database
''' with CreateDatabase or points the configured database name at a prepared file, and checks the
''' result by counting rows, reading the error log or counting message boxes. CountRows opens its
''' own connection from gstrDBConnection for each query and closes it in the Finally, so no
''' connection stays open between assertions.
''' </summary>
Public Class DatabaseTests

    Private Function CountRows(ByVal strTable As String) As Integer
        Dim cnDB As New ADODB.Connection

        cnDB.Open(gstrDBConnection)
        Try
            ' COUNT(*) is aliased as Rows so that the field can be read by name.
            Return cnDB.Execute("SELECT COUNT(*) AS Rows FROM " & strTable).Fields("Rows").Value
        Finally
            cnDB.Close()
        End Try
    End Function

    <Fact>
    Public Sub ACreatedDatabaseHoldsTheThreeTables()
        StartProgram()
        CreateDatabase()
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gstructConfig.DatabaseName, gstrDBConnection)
        For Each strTable As String In {"tblTCOMeasurement", "tblTCOPosition", "tblApplicant"}
            Assert.Equal(0, CountRows(strTable))
        Next
    End Sub

    <Fact>
    Public Sub AFileThatIsNotADatabaseIsRefused()
        StartProgram()
        gstructConfig.DatabaseName = IO.Path.Combine(TestFolder, "notes.mdb")
        IO.File.WriteAllText(gstructConfig.DatabaseName, "These are notes, not a database.")
        ' The log length is taken before the call so that only text added by AccessDatabaseInit is
        ' searched for the routine's name.
        Dim intLogLength As Integer = LogText("Error.log").Length
        Assert.False(AccessDatabaseInit())
        Assert.Contains("DatabaseGlobal_AccessDatabaseInit", LogText("Error.log").Substring(intLogLength))
        Assert.Equal(1, MessageBoxCount)
    End Sub

    <Fact>
    Public Sub RepairKeepsTheRows()
        StartProgram()
        CreateDatabase()
        gclsCurrentMeasurement.Description = "Before repair"
        gclsCurrentMeasurement.PositionsCount = 1
        Assert.True(gclsCurrentMeasurement.DBWrite())
        ' Message boxes raised by the repair are answered Yes. Afterwards exactly one must have
        ' appeared, no file named after the database plus .new may remain, and both the
        ' measurement row and its one position row must still be there.
        AnswerMessageBoxes(DialogResult.Yes)
        Using frm As New frmMain
            frm.Show()
            frm.mnuFileDatabaseRepair.PerformClick()
        End Using
        Assert.Equal(1, MessageBoxCount)
        Assert.False(IO.File.Exists(gstructConfig.DatabaseName & ".new"))
        Assert.Equal(1, CountRows("tblTCOMeasurement"))
        Assert.Equal(1, CountRows("tblTCOPosition"))
    End Sub

End Class
