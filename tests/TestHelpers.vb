Imports Microsoft.Win32

''' <summary>
''' What the tests share: the program started as Sub Main starts it, on a registry key, a database
''' and a meter file of the tests' own, and the pumping of the message loop the forms' timers need.
''' </summary>
Module TestHelpers
    Friend ReadOnly TestFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "mfm-tests")
    Friend Const Codes As String = "0,10,20,35,70,140"
    Friend MessageBoxCount As Integer
    Private mtmrAnswer As Timer
    Private menmAnswer As DialogResult

    ''' <summary>
    ''' Reads the configuration as Sub Main does, from an empty registry key of the tests.
    ''' </summary>
    Friend Sub StartProgram()
        IO.Directory.CreateDirectory(TestFolder)
        gstrRegistryPath = "SOFTWARE\MFM Software tests"
        Registry.LocalMachine.DeleteSubKeyTree(gstrRegistryPath, False)
        gflagDeviceLicence = False
        gflagCommLogging = False
        ReadConfiguration()
        AnswerMessageBoxes(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' The 295 spectrum codes: Codes, then zeros.
    ''' </summary>
    Friend Function Spectrum() As String
        Return Codes & New String(","c, 295 - 6).Replace(",", ",0")
    End Function

    ''' <summary>
    ''' Writes the meter's file that the driver's stand-in reads, and points it there.
    ''' </summary>
    Friend Sub WriteDeviceFile(ByVal ParamArray strLines() As String)
        Dim strFile As String = IO.Path.Combine(TestFolder, "device.txt")

        IO.File.WriteAllLines(strFile, strLines)
        Environment.SetEnvironmentVariable("MFM_DEVICE_FILE", strFile)
    End Sub

    ''' <summary>
    ''' A new database, created and attached as File > Database > Create does it.
    ''' </summary>
    Friend Sub CreateDatabase()
        gstructConfig.DatabaseName = IO.Path.Combine(TestFolder, "test.mdb")
        KillFile(gstructConfig.DatabaseName)
        Call New ADOX.Catalog().Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gstructConfig.DatabaseName).Close()
        Assert.True(AccessDatabaseInit())
    End Sub

    ''' <summary>
    ''' Pumps the message loop until fncDone is True or the seconds have passed.
    ''' </summary>
    Friend Function WaitFor(ByVal fncDone As Func(Of Boolean), Optional ByVal intSeconds As Integer = 5) As Boolean
        Dim dtmEnd As Date = Now.AddSeconds(intSeconds)

        Do Until fncDone() OrElse Now > dtmEnd
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
        Return fncDone()
    End Function

    ''' <summary>
    ''' Prints the document as its PrintDocument raises its events, each page onto a bitmap of its own
    ''' (no printer is installed here), with margins from 100 to 1000 down the page.
    ''' </summary>
    Friend Function PrintPages(ByVal pdocPrint As Printing.PrintDocument) As Bitmap()
        Dim bmpPages As New List(Of Bitmap)
        Dim pageArgs As Printing.PrintPageEventArgs

        RaiseProtected(pdocPrint, "OnBeginPrint", New Printing.PrintEventArgs)
        Do
            bmpPages.Add(New Bitmap(850, 1100))
            pageArgs = New Printing.PrintPageEventArgs(Graphics.FromImage(bmpPages.Last), New Rectangle(100, 100, 650, 900), _
                                                       New Rectangle(0, 0, 850, 1100), pdocPrint.DefaultPageSettings)
            pageArgs.Graphics.Clear(Color.White)
            RaiseProtected(pdocPrint, "OnPrintPage", pageArgs)
        Loop While pageArgs.HasMorePages
        Return bmpPages.ToArray
    End Function

    Private Sub RaiseProtected(ByVal pdocPrint As Printing.PrintDocument, ByVal strMethod As String, ByVal objArgs As Object)
        GetType(Printing.PrintDocument).GetMethod(strMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(pdocPrint, {objArgs})
    End Sub

    ''' <summary>
    ''' Whether anything but white was drawn between the two heights.
    ''' </summary>
    Friend Function HasInk(ByVal bmpPage As Bitmap, ByVal intTop As Integer, ByVal intBottom As Integer) As Boolean
        For intY As Integer = intTop To intBottom - 1
            For intX As Integer = 0 To bmpPage.Width - 1
                If bmpPage.GetPixel(intX, intY).ToArgb <> Color.White.ToArgb Then Return True
            Next
        Next
        Return False
    End Function

    Friend Function LogText(ByVal strName As String) As String
        Dim strFile As String = IO.Path.Combine(Application.StartupPath, strName)

        If IO.File.Exists(strFile) Then Return IO.File.ReadAllText(strFile)
        Return ""
    End Function

    ''' <summary>
    ''' From now on each message box that opens on this thread is counted and answered.
    ''' </summary>
    Friend Sub AnswerMessageBoxes(ByVal enmAnswer As DialogResult)
        If mtmrAnswer IsNot Nothing Then mtmrAnswer.Dispose()
        MessageBoxCount = 0
        menmAnswer = enmAnswer
        mtmrAnswer = New Timer With {.Interval = 20, .Enabled = True}
        AddHandler mtmrAnswer.Tick, AddressOf AnswerTick
    End Sub

    Private Sub AnswerTick(ByVal sender As Object, ByVal e As EventArgs)
        For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList
            If frmOpen.GetType.Name = "MessageBoxForm" AndAlso frmOpen.Visible Then
                MessageBoxCount += 1
                frmOpen.DialogResult = menmAnswer
            End If
        Next
    End Sub

End Module
