''' <summary>
''' The replies of the MFM 3000 to the fetch, and the file the fetched spectra are written to.
''' </summary>
Partial Friend Class clsMFMStorageFetch
    Private mintSpectrumBand(8500) As Integer
    Private mstrSpectrumCodes(8500) As String

    ''' <summary>
    ''' Takes a checked reply: the count of stored spectra, which starts the fetch at spectrum 1, or
    ''' one stored spectrum, which moves the fetch on to the next.
    ''' </summary>
    Private Sub CommunicationEvaluate(ByVal strAnswer As String)
        Dim strFields() As String
        Dim intNo As Integer

        If strAnswer.StartsWith(":STAT:SYST ") Then
            mintStoredSpectrumCount = CInt(Mid(strAnswer, 12))
            If mintStoredSpectrumCount > 0 Then mintCurrentSpectrumNo = 1 Else mintCurrentSpectrumNo = 0
        ElseIf strAnswer.StartsWith(":FETC:SPECT:STOR ") Then
            ' <n>;<band>;<date>;<codes>
            strFields = Split(Mid(strAnswer, 18), ";", 4)
            intNo = CInt(strFields(0))
            mintSpectrumBand(intNo) = CInt(strFields(1))
            mdtmStartDate(mintSpectrumBand(intNo), intNo) = Date.ParseExact(strFields(2), "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            mstrSpectrumCodes(intNo) = strFields(3)
            mintCurrentSpectrumNo = intNo + 1
            mstrStatusText = "Loading " & intNo.ToString & " of " & mintStoredSpectrumCount.ToString & "..."
        End If
    End Sub

    ''' <summary>
    ''' Writes spectra 1 to intCount into one new file in MeasStoragePath (the startup folder when
    ''' none is set), a line each: number;band;date;codes.
    ''' </summary>
    Private Sub StoredMeasurementFileWrite(ByVal intCount As Integer)
        Dim strPath As String = gstructConfig.MeasStoragePath
        Dim myFileStream As System.IO.StreamWriter
        Dim intNo As Integer

        If Len(strPath) = 0 Then strPath = Application.StartupPath
        Try
            myFileStream = System.IO.File.CreateText(System.IO.Path.Combine(strPath, "MFM3000_" & Format(Now, "yyyyMMdd_HHmmss") & ".txt"))
            For intNo = 1 To intCount
                myFileStream.WriteLine(intNo.ToString & ";" & mintSpectrumBand(intNo).ToString & ";" & _
                    Format(mdtmStartDate(mintSpectrumBand(intNo), intNo), "yyyy-MM-dd HH:mm:ss") & ";" & mstrSpectrumCodes(intNo))
            Next
            myFileStream.Close()
        Catch excError As Exception
            ErrorLogWrite(mstrModName & "_StoredMeasurementFileWrite", excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
            MessageBox.Show(excError.Message, "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
