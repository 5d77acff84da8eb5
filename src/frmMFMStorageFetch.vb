''' <summary>
''' Shows the progress of fetching stored measurements from the shared gclsMFMStorageFetch object;
''' the form itself does not talk to the device. Load initializes that object. Each tmrStorageFetch
''' tick copies the object's InProgress flag, status text, stored spectrum count and current
''' spectrum number onto the label and progress bar. Closing clears InProgress and the global form
''' reference.
''' </summary>
Friend Class frmMFMStorageFetch
    Inherits System.Windows.Forms.Form

    '+++ Version 1.0.2971 +++

    '+++ Started 2011.07.13 +++

    '--- Last updated 2011.07.13 ---

    '++++++++++ Fetch the stored measurement values ++++++++++

#Region "Global declarations"

    Private Const c_frmName As String = "frmMFMStorageFetch"

    Private dteCommTimeOut_p1 As Date
    Private flagWaitAnswer As Boolean
    Private flagFetchCmd As Boolean
    Private intCommSteps As Integer

    Private Const c_CmdSteps_STX As Integer = 0
    Private Const c_CmdSteps_Cmd As Integer = 1
    Private Const c_CmdSteps_Checksum As Integer = 2
    Private Const c_CmdSteps_End As Integer = 3

    Private intRxDataCounter As Integer
    Private dteRxValueTime(3, 8500) As Date
    Dim intRxValueBins(3) As Integer

#End Region


#Region " Windows Form Designer generated code "

#End Region


    Private Sub frmMFMStorageFetch_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Me.Cursor = Cursors.WaitCursor

        Me.Text = "Stored Measurements"

        gclsMFMStorageFetch.StorageFetchInit()

        lblStatus.Visible = True
        ProgressBar1.Visible = True
        ProgressBar1.Minimum = 0
        ' Maximum stays at 0 until a tick reads the stored spectrum count.
        ProgressBar1.Maximum = 0
        ProgressBar1.Value = 0

        Me.Cursor = Cursors.Default

    End Sub

    Private Sub tmrStorageFetch_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrStorageFetch.Tick

        ' The timer is stopped while the controls are updated and restarted at the end of the
        ' tick.
        tmrStorageFetch.Enabled = False

        If gclsMFMStorageFetch.InProgress Then
            ProgressBar1.Visible = True
        Else
            ProgressBar1.Visible = False
        End If

        lblStatus.Text = gclsMFMStorageFetch.StatusText

        ' A negative count leaves Maximum at 0.
        If gclsMFMStorageFetch.StoredSpectrumCount >= 0 Then
            ProgressBar1.Maximum = gclsMFMStorageFetch.StoredSpectrumCount
        Else
            ProgressBar1.Maximum = 0
        End If

        ' Value must lie between Minimum and Maximum or the progress bar throws, so Maximum is set
        ' first and out-of-range numbers show as 0. With a count of 120, spectrum 45 shows 45 and
        ' spectrum 130 shows 0.
        If gclsMFMStorageFetch.CurrentSpectrumNo >= 0 And _
            gclsMFMStorageFetch.CurrentSpectrumNo <= gclsMFMStorageFetch.StoredSpectrumCount Then
            ProgressBar1.Value = gclsMFMStorageFetch.CurrentSpectrumNo
        Else
            ProgressBar1.Value = 0
        End If


        tmrStorageFetch.Enabled = True

    End Sub

    Private Sub btnClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnClose.Click

        Me.Close()
        gclsMFMStorageFetch.InProgress = False
        gfrmMFMStorageFetch = Nothing

    End Sub

End Class
