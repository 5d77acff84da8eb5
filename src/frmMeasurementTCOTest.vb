''' <summary>
''' A saved measurement, read into gclsCurrentMeasurement; Save writes it back under its ID.
''' </summary>
Friend Class frmMeasurementTCOTest
    Inherits frmNewMeasTCOTest

    Friend Sub New()
        MyBase.New(False)
        Me.Text = "Measurement"
    End Sub

End Class
