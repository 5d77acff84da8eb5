''' <summary>
''' About: the program's name and version.
''' </summary>
Friend Class frmInfo
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    Friend WithEvents lblProduct As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button

    ''' <summary>
    ''' A fixed-size dialog without a maximize button. The label centres its text in its 300 by 50
    ''' area.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        Me.lblProduct = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.lblProduct.Location = New System.Drawing.Point(12, 20)
        Me.lblProduct.Size = New System.Drawing.Size(300, 50)
        Me.lblProduct.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnOK.Location = New System.Drawing.Point(124, 85)
        Me.btnOK.Text = "OK"
        Me.ClientSize = New System.Drawing.Size(324, 120)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblProduct, Me.btnOK})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmInfo"
        Me.Text = "About"
    End Sub
#End Region

    Private Sub frmInfo_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Product name and version come from the attributes of the assembly holding frmInfo, so
        ' the text follows the build settings with no change here.
        Dim asmInfo As New ApplicationServices.AssemblyInfo(GetType(frmInfo).Assembly)

        lblProduct.Text = asmInfo.ProductName & vbCrLf & "Version " & asmInfo.Version.ToString
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
        ' Clears the shared reference so gfrmInfo no longer points at the closed form.
        gfrmInfo = Nothing
    End Sub

End Class
