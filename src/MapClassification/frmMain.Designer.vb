<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ctlLegCtl1 = New LegendControl.ctlLegCtl()
        Me.Map1 = New DotSpatial.Controls.Map()
        Me.pnlSide = New System.Windows.Forms.FlowLayoutPanel()
        Me.ctlRateLegend1 = New LegendControl.ctlRateLegend()
        Me.ctlColorScheme1 = New LegendControl.ctlColorScheme()
        Me.ctlScanWinInfo1 = New MapClassification.ctlScanWinInfo()
        Me.lstRegions = New System.Windows.Forms.ListBox()
        Me.pnlSide.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctlLegCtl1
        '
        Me.ctlLegCtl1.ColorSchemeController = Me.ctlColorScheme1
        Me.ctlLegCtl1.Dock = System.Windows.Forms.DockStyle.Left
        Me.ctlLegCtl1.Legend = Me.ctlRateLegend1
        Me.ctlLegCtl1.Map = Me.Map1
        Me.ctlLegCtl1.Name = "ctlLegCtl1"
        Me.ctlLegCtl1.Size = New System.Drawing.Size(113, 720)
        Me.ctlLegCtl1.TabIndex = 0
        '
        'Map1
        '
        Me.Map1.BackColor = System.Drawing.Color.White
        Me.Map1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Map1.Name = "Map1"
        Me.Map1.TabIndex = 1
        '
        'pnlSide
        '
        Me.pnlSide.AutoSize = True
        Me.pnlSide.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.pnlSide.Controls.Add(Me.ctlRateLegend1)
        Me.pnlSide.Controls.Add(Me.ctlColorScheme1)
        Me.pnlSide.Controls.Add(Me.ctlScanWinInfo1)
        Me.pnlSide.Controls.Add(Me.lstRegions)
        Me.pnlSide.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlSide.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.pnlSide.Name = "pnlSide"
        Me.pnlSide.TabIndex = 2
        '
        'ctlRateLegend1
        '
        Me.ctlRateLegend1.Name = "ctlRateLegend1"
        Me.ctlRateLegend1.TabIndex = 0
        '
        'ctlColorScheme1
        '
        Me.ctlColorScheme1.Name = "ctlColorScheme1"
        Me.ctlColorScheme1.TabIndex = 1
        '
        'ctlScanWinInfo1
        '
        Me.ctlScanWinInfo1.legendControl = Me.ctlLegCtl1
        Me.ctlScanWinInfo1.Name = "ctlScanWinInfo1"
        Me.ctlScanWinInfo1.TabIndex = 2
        '
        'lstRegions
        '
        Me.lstRegions.Name = "lstRegions"
        Me.lstRegions.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstRegions.Size = New System.Drawing.Size(200, 200)
        Me.lstRegions.TabIndex = 3
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 720)
        Me.Controls.Add(Me.Map1)
        Me.Controls.Add(Me.pnlSide)
        Me.Controls.Add(Me.ctlLegCtl1)
        Me.Name = "frmMain"
        Me.Text = "Map Classification"
        Me.pnlSide.ResumeLayout(False)
        Me.pnlSide.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ctlLegCtl1 As LegendControl.ctlLegCtl
    Friend WithEvents Map1 As DotSpatial.Controls.Map
    Friend WithEvents pnlSide As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ctlRateLegend1 As LegendControl.ctlRateLegend
    Friend WithEvents ctlColorScheme1 As LegendControl.ctlColorScheme
    Friend WithEvents ctlScanWinInfo1 As MapClassification.ctlScanWinInfo
    Friend WithEvents lstRegions As System.Windows.Forms.ListBox
End Class
