''' <summary>
''' Options > Mätkonfiguration, hidden by frmMain: the form holds its title only.
''' </summary>
Friend Class frmMeasConfig
    Inherits System.Windows.Forms.Form

    Friend Sub New()
        MyBase.New()
        Me.Text = "Measurement configuration"
    End Sub

End Class
