''' <summary>
''' The device form for the EFM 200 meter.
''' </summary>
Friend Class frmEFMDevice
    Inherits frmMFMDevice

    Friend Sub New()
        MyBase.New()
        Me.Text = "EFM 200 Device"
    End Sub

End Class
