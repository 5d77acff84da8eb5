''' <summary>
''' The applicant of the TCO test: name, address and contact person, kept in tblApplicant.
''' </summary>
Friend Class frmApplicant
    Inherits System.Windows.Forms.Form
    Private Const c_frmName As String = "frmApplicant"

#Region " Windows Form Designer generated code "
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents txtContact As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button

    ''' <summary>
    ''' Builds the form in code. The label loop places the three labels 30 px apart, and the text
    ''' boxes sit 3 px higher at x 115. The labels get no fields because nothing reads them later.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        Dim strLabels() As String = {"Name", "Address", "Contact person"}
        Dim intLoop As Integer

        Me.txtName = New System.Windows.Forms.TextBox
        Me.txtAddress = New System.Windows.Forms.TextBox
        Me.txtContact = New System.Windows.Forms.TextBox
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        For intLoop = 0 To 2
            ' Example: intLoop 2 gives y = 15 + 60 = 75, beside txtContact at y 72.
            Me.Controls.Add(New System.Windows.Forms.Label With {.Text = strLabels(intLoop), _
                .Location = New System.Drawing.Point(12, 15 + 30 * intLoop), .Size = New System.Drawing.Size(100, 20)})
        Next
        Me.txtName.Location = New System.Drawing.Point(115, 12)
        Me.txtName.Size = New System.Drawing.Size(300, 20)
        Me.txtAddress.Location = New System.Drawing.Point(115, 42)
        Me.txtAddress.Size = New System.Drawing.Size(300, 20)
        Me.txtContact.Location = New System.Drawing.Point(115, 72)
        Me.txtContact.Size = New System.Drawing.Size(300, 20)
        Me.btnSave.Location = New System.Drawing.Point(259, 105)
        Me.btnSave.Text = "Save"
        Me.btnClose.Location = New System.Drawing.Point(340, 105)
        Me.btnClose.Text = "Close"
        Me.ClientSize = New System.Drawing.Size(427, 140)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtName, Me.txtAddress, Me.txtContact, Me.btnSave, Me.btnClose})
        Me.Name = c_frmName
        Me.Text = "Applicant"
    End Sub
#End Region

    ''' <summary>
    ''' Shows the first row of tblApplicant. On an empty table the boxes stay empty, and "" &amp;
    ''' turns a Null field into an empty text.
    ''' </summary>
    Private Sub frmApplicant_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim cnDB As New ADODB.Connection
        Dim rsDB As ADODB.Recordset

        Try
            cnDB.Open(gstrDBConnection)
            rsDB = cnDB.Execute("SELECT Name, Address, Contact FROM tblApplicant")
            If Not rsDB.EOF Then
                txtName.Text = "" & rsDB.Fields("Name").Value
                txtAddress.Text = "" & rsDB.Fields("Address").Value
                txtContact.Text = "" & rsDB.Fields("Contact").Value
            End If
            rsDB.Close()
        Catch excError As Exception
            ' A failure is only logged, and the form still opens with empty boxes.
            ErrorLogWrite(c_frmName & "_Load", excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
        Finally
            cnDB.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The table holds one applicant, so the old row gives way to the new one.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim cnDB As New ADODB.Connection

        Try
            cnDB.Open(gstrDBConnection)
            ' Emptying the table first keeps it at one row, the one saved next.
            cnDB.Execute("DELETE FROM tblApplicant")
            ' The texts are bound as parameters, so quotes or commas in a name go in as typed
            ' without changing the SQL.
            ExecuteCommand(cnDB, "INSERT INTO tblApplicant (Name, Address, Contact) VALUES (?, ?, ?)", txtName.Text, txtAddress.Text, txtContact.Text)
        Catch excError As Exception
            ErrorLogWrite(c_frmName & "_btnSave_Click", excError.Source & ": " & excError.GetType.ToString & "/" & excError.Message)
            MessageBox.Show("The applicant could not be saved!", "MFM Software for TCO testing", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            cnDB.Close()
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
        ' Clears the shared reference after closing, so gfrmApplicant no longer points at the
        ' closed form.
        gfrmApplicant = Nothing
    End Sub

End Class
