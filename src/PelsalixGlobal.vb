''' <summary>
''' General routines: the error log, file removal and the licence message.
''' </summary>
Module PelsalixGlobal

    ''' <summary>
    ''' Appends one timestamped line to Error.log in the startup folder.
    ''' </summary>
    Friend Sub ErrorLogWrite(ByVal strRoutine As String, ByVal strText As String)
        Dim myFileStream As System.IO.StreamWriter

        Try
            myFileStream = System.IO.File.AppendText(Application.StartupPath & "\Error.log")
            myFileStream.WriteLine(Format(Now, "yyyy-MM-dd HH:mm:ss") & ", " & strRoutine & ", " & strText)
            myFileStream.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Source & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the file when it exists.
    ''' </summary>
    Friend Sub KillFile(ByVal strFileName As String)
        Try
            If Len(Dir(strFileName)) > 0 Then Kill(strFileName)
        Catch ex As Exception
            ErrorLogWrite("PelsalixGlobal_KillFile", ex.Source & ": " & ex.GetType.ToString & "/" & ex.Message)
        End Try
    End Sub

    Friend Sub LicenceMessage()
        MessageBox.Show("There is no licence for this function of the device!", "MFM Software for TCO testing", _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

End Module
