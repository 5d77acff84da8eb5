<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmNewMeasTCOTest
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents dgridPositions As System.Windows.Forms.DataGridView
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Friend WithEvents btnMeasure As System.Windows.Forms.Button
    Friend WithEvents btnSpectrum As System.Windows.Forms.Button
    Friend WithEvents btnPrintout As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents tmrMeasure As System.Windows.Forms.Timer
    Friend WithEvents PDocMeas As System.Drawing.Printing.PrintDocument
    Friend WithEvents PDialogMeas As System.Windows.Forms.PrintDialog

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.lblDescription = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.dgridPositions = New System.Windows.Forms.DataGridView
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnUp = New System.Windows.Forms.Button
        Me.btnDown = New System.Windows.Forms.Button
        Me.btnMeasure = New System.Windows.Forms.Button
        Me.btnSpectrum = New System.Windows.Forms.Button
        Me.btnPrintout = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.tmrMeasure = New System.Windows.Forms.Timer(Me.components)
        Me.PDocMeas = New System.Drawing.Printing.PrintDocument
        Me.PDialogMeas = New System.Windows.Forms.PrintDialog
        CType(Me.dgridPositions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(12, 15)
        Me.lblDescription.Size = New System.Drawing.Size(80, 20)
        Me.lblDescription.Text = "Description"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(95, 12)
        Me.txtDescription.Size = New System.Drawing.Size(390, 20)
        Me.txtDescription.TabIndex = 0
        '
        'dgridPositions
        '
        Me.dgridPositions.AllowUserToAddRows = False
        Me.dgridPositions.AllowUserToDeleteRows = False
        Me.dgridPositions.MultiSelect = False
        Me.dgridPositions.RowHeadersVisible = False
        Me.dgridPositions.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgridPositions.Location = New System.Drawing.Point(12, 42)
        Me.dgridPositions.Size = New System.Drawing.Size(373, 330)
        Me.dgridPositions.TabIndex = 1
        '
        'buttons
        '
        Me.btnAdd.Location = New System.Drawing.Point(395, 42)
        Me.btnAdd.Text = "Add"
        Me.btnDelete.Location = New System.Drawing.Point(395, 72)
        Me.btnDelete.Text = "Delete"
        Me.btnUp.Location = New System.Drawing.Point(395, 102)
        Me.btnUp.Text = "Up"
        Me.btnDown.Location = New System.Drawing.Point(395, 132)
        Me.btnDown.Text = "Down"
        Me.btnMeasure.Location = New System.Drawing.Point(395, 182)
        Me.btnMeasure.Text = "Measure"
        Me.btnSpectrum.Location = New System.Drawing.Point(395, 212)
        Me.btnSpectrum.Text = "Spectrum"
        Me.btnPrintout.Location = New System.Drawing.Point(250, 385)
        Me.btnPrintout.Text = "Printout"
        Me.btnSave.Location = New System.Drawing.Point(330, 385)
        Me.btnSave.Text = "Save"
        Me.btnClose.Location = New System.Drawing.Point(410, 385)
        Me.btnClose.Text = "Close"
        '
        'tmrMeasure
        '
        Me.tmrMeasure.Interval = 50
        '
        'frmNewMeasTCOTest
        '
        Me.ClientSize = New System.Drawing.Size(497, 420)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblDescription, Me.txtDescription, Me.dgridPositions, Me.btnAdd, Me.btnDelete, _
            Me.btnUp, Me.btnDown, Me.btnMeasure, Me.btnSpectrum, Me.btnPrintout, Me.btnSave, Me.btnClose})
        Me.Name = "frmNewMeasTCOTest"
        Me.Text = "New measurement"
        CType(Me.dgridPositions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
