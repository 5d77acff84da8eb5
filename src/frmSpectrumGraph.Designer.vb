Partial Class frmSpectrumGraph
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Hinweis: Die folgende Prozedur ist für den Windows Form Designer erforderlich.
    'Sie kann mit dem Windows Form Designer modifiziert werden.  
    'Die Verwendung des Code-Editors zum Bearbeiten ist NICHT möglich.
    Private components As System.ComponentModel.IContainer

    Friend ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents TChart1 As Steema.TeeChart.TChart
    Friend WithEvents btnPrintout As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents PDocSpectrum As System.Drawing.Printing.PrintDocument
    Friend WithEvents PDialogSpectrum As System.Windows.Forms.PrintDialog
    Friend WithEvents btnImageSave As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Histogram1 As Steema.TeeChart.Styles.Histogram

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnReset = New System.Windows.Forms.Button
        Me.btnPrintout = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.TChart1 = New Steema.TeeChart.TChart
        Me.Histogram1 = New Steema.TeeChart.Styles.Histogram
        Me.PDocSpectrum = New System.Drawing.Printing.PrintDocument
        Me.PDialogSpectrum = New System.Windows.Forms.PrintDialog
        Me.btnImageSave = New System.Windows.Forms.Button
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        Me.ErrorProvider1.DataMember = ""
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.BackColor = System.Drawing.SystemColors.Control
        Me.btnReset.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnReset.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReset.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnReset.Location = New System.Drawing.Point(532, 467)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnReset.Size = New System.Drawing.Size(74, 21)
        Me.btnReset.TabIndex = 18
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = False
        '
        'btnPrintout
        '
        Me.btnPrintout.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrintout.BackColor = System.Drawing.SystemColors.Control
        Me.btnPrintout.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnPrintout.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrintout.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnPrintout.Location = New System.Drawing.Point(612, 467)
        Me.btnPrintout.Name = "btnPrintout"
        Me.btnPrintout.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnPrintout.Size = New System.Drawing.Size(69, 21)
        Me.btnPrintout.TabIndex = 21
        Me.btnPrintout.Text = "Printout"
        Me.btnPrintout.UseVisualStyleBackColor = False
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.BackColor = System.Drawing.SystemColors.Control
        Me.btnClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnClose.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnClose.Location = New System.Drawing.Point(686, 466)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnClose.Size = New System.Drawing.Size(69, 21)
        Me.btnClose.TabIndex = 22
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'TChart1
        '
        Me.TChart1.Aspect.ElevationFloat = 345
        Me.TChart1.Aspect.RotationFloat = 345
        Me.TChart1.Aspect.View3D = False
        Me.TChart1.Axes.Bottom.Automatic = True
        Me.TChart1.Axes.Bottom.Grid.Color = System.Drawing.Color.Gray
        Me.TChart1.Axes.Bottom.Grid.Style = System.Drawing.Drawing2D.DashStyle.Dash
        Me.TChart1.Axes.Bottom.Grid.ZPosition = 0
        Me.TChart1.Axes.Bottom.Labels.Font.Shadow.Visible = False
        Me.TChart1.Axes.Bottom.Labels.Shadow.Visible = False
        Me.TChart1.Axes.Bottom.Ticks.Length = 2
        Me.TChart1.Axes.Bottom.Title.Font.Shadow.Visible = False
        Me.TChart1.Axes.Bottom.Title.Shadow.Visible = False
        Me.TChart1.Axes.Depth.Automatic = True
        Me.TChart1.Axes.Depth.Grid.Color = System.Drawing.Color.Gray
        Me.TChart1.Axes.Depth.Grid.Style = System.Drawing.Drawing2D.DashStyle.Dash
        Me.TChart1.Axes.Depth.Grid.ZPosition = 0
        Me.TChart1.Axes.Depth.Labels.Font.Shadow.Visible = False
        Me.TChart1.Axes.Depth.Labels.Shadow.Visible = False
        Me.TChart1.Axes.Depth.Ticks.Length = 2
        Me.TChart1.Axes.Depth.Title.Font.Shadow.Visible = False
        Me.TChart1.Axes.Depth.Title.Shadow.Visible = False
        Me.TChart1.Axes.DepthTop.Automatic = True
        Me.TChart1.Axes.DepthTop.Grid.Color = System.Drawing.Color.Gray
        Me.TChart1.Axes.DepthTop.Grid.Style = System.Drawing.Drawing2D.DashStyle.Dash
        Me.TChart1.Axes.DepthTop.Grid.ZPosition = 0
        Me.TChart1.Axes.DepthTop.Labels.Font.Shadow.Visible = False
        Me.TChart1.Axes.DepthTop.Labels.Shadow.Visible = False
        Me.TChart1.Axes.DepthTop.Ticks.Length = 2
        Me.TChart1.Axes.DepthTop.Title.Font.Shadow.Visible = False
        Me.TChart1.Axes.DepthTop.Title.Shadow.Visible = False
        Me.TChart1.Axes.Left.Automatic = True
        Me.TChart1.Axes.Left.Grid.Color = System.Drawing.Color.Gray
        Me.TChart1.Axes.Left.Grid.Style = System.Drawing.Drawing2D.DashStyle.Dash
        Me.TChart1.Axes.Left.Grid.ZPosition = 0
        Me.TChart1.Axes.Left.Labels.Font.Shadow.Visible = False
        Me.TChart1.Axes.Left.Labels.Separation = 20
        Me.TChart1.Axes.Left.Labels.Shadow.Visible = False
        Me.TChart1.Axes.Left.Ticks.Length = 2
        Me.TChart1.Axes.Left.Title.Font.Shadow.Visible = False
        Me.TChart1.Axes.Left.Title.Shadow.Visible = False
        Me.TChart1.Axes.Right.Automatic = True
        Me.TChart1.Axes.Right.Grid.Color = System.Drawing.Color.Gray
        Me.TChart1.Axes.Right.Grid.Style = System.Drawing.Drawing2D.DashStyle.Dash
        Me.TChart1.Axes.Right.Grid.ZPosition = 0
        Me.TChart1.Axes.Right.Labels.Font.Shadow.Visible = False
        Me.TChart1.Axes.Right.Labels.Shadow.Visible = False
        Me.TChart1.Axes.Right.Ticks.Length = 2
        Me.TChart1.Axes.Right.Title.Font.Shadow.Visible = False
        Me.TChart1.Axes.Right.Title.Shadow.Visible = False
        Me.TChart1.Axes.Top.Automatic = True
        Me.TChart1.Axes.Top.Grid.Color = System.Drawing.Color.Gray
        Me.TChart1.Axes.Top.Grid.Style = System.Drawing.Drawing2D.DashStyle.Dash
        Me.TChart1.Axes.Top.Grid.ZPosition = 0
        Me.TChart1.Axes.Top.Labels.Font.Shadow.Visible = False
        Me.TChart1.Axes.Top.Labels.Shadow.Visible = False
        Me.TChart1.Axes.Top.Ticks.Length = 2
        Me.TChart1.Axes.Top.Title.Font.Shadow.Visible = False
        Me.TChart1.Axes.Top.Title.Shadow.Visible = False
        Me.TChart1.BackColor = System.Drawing.Color.White
        Me.TChart1.Cursor = System.Windows.Forms.Cursors.Default
        Me.TChart1.Footer.Font.Shadow.Visible = False
        Me.TChart1.Footer.Shadow.Visible = False
        Me.TChart1.Header.Font.Shadow.Visible = False
        Me.TChart1.Header.Lines = New String() {"Spectrum"}
        Me.TChart1.Header.Shadow.Visible = False
        Me.TChart1.Legend.Gradient.EndColor = System.Drawing.Color.Yellow
        Me.TChart1.Legend.Gradient.MiddleColor = System.Drawing.Color.Empty
        Me.TChart1.Legend.Gradient.StartColor = System.Drawing.Color.White
        Me.TChart1.Legend.Font.Shadow.Visible = False
        Me.TChart1.Legend.Shadow.Brush.Color = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TChart1.Legend.Title.Font.Bold = True
        Me.TChart1.Legend.Title.Font.Shadow.Visible = False
        Me.TChart1.Legend.Title.Pen.Visible = False
        Me.TChart1.Legend.Title.Shadow.Visible = False
        Me.TChart1.Legend.Visible = False
        Me.TChart1.Location = New System.Drawing.Point(12, 12)
        Me.TChart1.Name = "TChart1"
        Me.TChart1.Panel.Bevel.ColorOne = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TChart1.Panel.Bevel.ColorTwo = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TChart1.Panel.Brush.Color = System.Drawing.Color.White
        Me.TChart1.Panel.Gradient.EndColor = System.Drawing.Color.Yellow
        Me.TChart1.Panel.Gradient.MiddleColor = System.Drawing.Color.Empty
        Me.TChart1.Panel.Gradient.Sigma = True
        Me.TChart1.Panel.Gradient.StartColor = System.Drawing.Color.White
        Me.TChart1.Panel.ImageBevel.Width = 1
        Me.TChart1.Panel.Pen.Color = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.TChart1.Panel.Pen.Width = 7
        Me.TChart1.Panel.Shadow.Brush.Color = System.Drawing.Color.Black
        Me.TChart1.Panel.Shadow.Height = 0
        Me.TChart1.Panel.Shadow.Visible = False
        Me.TChart1.Panel.Shadow.Width = 0
        Me.TChart1.Printer.Landscape = True
        Me.TChart1.Series.Add(Me.Histogram1)
        Me.TChart1.Size = New System.Drawing.Size(743, 448)
        Me.TChart1.SubFooter.Font.Shadow.Visible = False
        Me.TChart1.SubFooter.Shadow.Visible = False
        Me.TChart1.SubHeader.Font.Shadow.Visible = False
        Me.TChart1.SubHeader.Shadow.Visible = False
        Me.TChart1.TabIndex = 0
        Me.TChart1.Walls.Back.AutoHide = False
        Me.TChart1.Walls.Back.Gradient.EndColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(223, Byte), Integer))
        Me.TChart1.Walls.Back.Gradient.MiddleColor = System.Drawing.Color.Empty
        Me.TChart1.Walls.Back.Gradient.StartColor = System.Drawing.Color.White
        Me.TChart1.Walls.Back.Shadow.Visible = False
        Me.TChart1.Walls.Bottom.AutoHide = False
        Me.TChart1.Walls.Bottom.Gradient.EndColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(254, Byte), Integer), CType(CType(252, Byte), Integer))
        Me.TChart1.Walls.Bottom.Gradient.StartColor = System.Drawing.Color.FromArgb(CType(CType(253, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(47, Byte), Integer))
        Me.TChart1.Walls.Bottom.Shadow.Visible = False
        Me.TChart1.Walls.Left.AutoHide = False
        Me.TChart1.Walls.Left.Gradient.EndColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.TChart1.Walls.Left.Gradient.StartColor = System.Drawing.Color.FromArgb(CType(CType(124, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(13, Byte), Integer))
        Me.TChart1.Walls.Left.Shadow.Visible = False
        Me.TChart1.Walls.Right.AutoHide = False
        Me.TChart1.Walls.Right.Brush.Color = System.Drawing.Color.Silver
        Me.TChart1.Walls.Right.Shadow.Visible = False
        '
        'Histogram1
        '
        Me.Histogram1.Brush.Color = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Histogram1.LinePen.Color = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Histogram1.LinesPen.Color = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Histogram1.Marks.Callout.ArrowHead = Steema.TeeChart.Styles.ArrowHeadStyles.None
        Me.Histogram1.Marks.Callout.ArrowHeadSize = 8
        Me.Histogram1.Marks.Callout.Brush.Color = System.Drawing.Color.Black
        Me.Histogram1.Marks.Callout.Distance = 0
        Me.Histogram1.Marks.Callout.Draw3D = False
        Me.Histogram1.Marks.Callout.Length = 10
        Me.Histogram1.Marks.Callout.Style = Steema.TeeChart.Styles.PointerStyles.Rectangle
        Me.Histogram1.Marks.Font.Shadow.Visible = False
        Me.Histogram1.Title = "histogram1"
        Me.Histogram1.XValues.DataMember = "X"
        Me.Histogram1.XValues.Order = Steema.TeeChart.Styles.ValueListOrder.Ascending
        Me.Histogram1.YValues.DataMember = "Y"
        '
        'PDialogSpectrum
        '
        Me.PDialogSpectrum.UseEXDialog = True
        '
        'btnImageSave
        '
        Me.btnImageSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnImageSave.BackColor = System.Drawing.SystemColors.Control
        Me.btnImageSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnImageSave.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnImageSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnImageSave.Location = New System.Drawing.Point(428, 467)
        Me.btnImageSave.Name = "btnImageSave"
        Me.btnImageSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnImageSave.Size = New System.Drawing.Size(98, 21)
        Me.btnImageSave.TabIndex = 23
        Me.btnImageSave.Text = "Save as Image"
        Me.btnImageSave.UseVisualStyleBackColor = False
        '
        'frmSpectrumGraph
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ClientSize = New System.Drawing.Size(767, 493)
        Me.Controls.Add(Me.btnImageSave)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnPrintout)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.TChart1)
        Me.Location = New System.Drawing.Point(49, 117)
        Me.Name = "frmSpectrumGraph"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Graphic"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
