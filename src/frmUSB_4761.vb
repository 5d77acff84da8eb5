''' <summary>
''' Configuration > USB-4761, hidden by frmMain: the form holds its title only.
''' </summary>
Friend Class frmUSB_4761
    Inherits System.Windows.Forms.Form

    Friend Sub New()
        MyBase.New()
        Me.Text = "USB-4761"
    End Sub

End Class
