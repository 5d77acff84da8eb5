''' <summary>
''' Lists the saved measurements; Open reads the chosen one and shows it in frmMeasurementTCOTest.
''' </summary>
Friend Class frmMeasTCOTestSearch
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Used as the form's Name and as the prefix of the error-log entries that this form writes.
    ''' </summary>
    Private Const c_frmName As String = "frmMeasTCOTestSearch"

#Region " Windows Form Designer generated code "
    Friend WithEvents lvwMeasurements As System.Windows.Forms.ListView
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button

    Friend Sub New()
        MyBase.New()
        Me.lvwMeasurements = New System.Windows.Forms.ListView
        Me.btnOpen = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.lvwMeasurements.Location = New System.Drawing.Point(12, 12)
        Me.lvwMeasurements.Size = New System.Drawing.Size(470, 300)
        Me.lvwMeasurements.View = System.Windows.Forms.View.Details
        Me.lvwMeasurements.FullRowSelect = True
        Me.lvwMeasurements.MultiSelect = False
        Me.lvwMeasurements.HideSelection = False
        Me.lvwMeasurements.Columns.Add("Description", 250)
        Me.lvwMeasurements.Columns.Add("Standard", 80)
        Me.lvwMeasurements.Columns.Add("Date", 130)
        Me.btnOpen.Location = New System.Drawing.Point(326, 322)
        Me.btnOpen.Text = "Open"
        Me.btnClose.Location = New System.Drawing.Point(407, 322)
        Me.btnClose.Text = "Close"
        Me.ClientSize = New System.Drawing.Size(494, 357)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lvwMeasurements, Me.btnOpen, Me.btnClose})
        Me.Name = c_frmName
        Me.Text = "Open measurement"
    End Sub
#End Region

    ''' <summary>
    ''' The list is filled once, when the form loads, with the newest measurement first. There is no
    ''' refresh, so a measurement saved while this form is open appears only in a new instance.
    ''' </summary>
    Private Sub frmMeasTCOTestSearch_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim cnDB As New ADODB.Connection
        Dim rsDB As ADODB.Recordset
        Dim lviItem As ListViewItem

        Try
            cnDB.Open(gstrDBConnection)
            rsDB = cnDB.Execute("SELECT MeasID, Description, MeasStandardNo, MeasDate FROM tblTCOMeasurement ORDER BY MeasDate DESC")
            Do While Not rsDB.EOF
                ' Joining with "" turns a NULL description into an empty string, so the item is
                ' still added instead of failing.
                lviItem = lvwMeasurements.Items.Add("" & rsDB.Fields("Description").Value)
                ' The Standard column shows gstrTCOStandard for the stored standard number, which
                ' is the same lookup the measurement form uses in its title.
                lviItem.SubItems.Add(gstrTCOStandard(rsDB.Fields("MeasStandardNo").Value))
                lviItem.SubItems.Add(Format(rsDB.Fields("MeasDate").Value, "yyyy-MM-dd HH:mm"))
                ' The MeasID is kept in Tag because the shown columns do not identify a row
                ' uniquely, and btnOpen_Click reads this ID back.
                lviItem.Tag = rsDB.Fields("MeasID").Value
                rsDB.MoveNext()
            Loop
            rsDB.Close()
        Catch excError As Exception
            ' A failure is only logged, and no message is shown. The rows added before the failure
            ' stay in the list.
            ErrorLogWrite(c_frmName & "_Load", excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
        Finally
            ' This runs on success and on failure alike, so the connection is closed even when the
            ' query or the loop throws.
            cnDB.Close()
        End Try
    End Sub

    Private Sub btnOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        ' Clicking Open with no row selected does nothing.
        If lvwMeasurements.SelectedItems.Count = 0 Then Exit Sub
        ' The global is replaced before DBRead runs, so if the read fails, gclsCurrentMeasurement
        ' no longer holds the measurement it held before the click.
        gclsCurrentMeasurement = New clsMeasurement
        gclsCurrentMeasurement.ID = lvwMeasurements.SelectedItems(0).Tag
        If Not gclsCurrentMeasurement.DBRead() Then
            MessageBox.Show("The measurement could not be read!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' frmMeasurementTCOTest is built with mblnNew False, so its Load shows what DBRead filled
        ' instead of starting a fresh measurement.
        gfrmMeasurementTCOTest = New frmMeasurementTCOTest
        gfrmMeasurementTCOTest.MdiParent = Me.MdiParent
        gfrmMeasurementTCOTest.Show()
        Me.Close()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub frmMeasTCOTestSearch_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The global is cleared only if it still points at this instance, so a newer search form
        ' stored there keeps its reference.
        If gfrmMeasTCOTestSearch Is Me Then gfrmMeasTCOTestSearch = Nothing
    End Sub

End Class
