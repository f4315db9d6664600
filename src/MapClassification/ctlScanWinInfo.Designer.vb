<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlScanWinInfo
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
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
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.layoutScanInfo = New System.Windows.Forms.TableLayoutPanel()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.lblPopulation = New System.Windows.Forms.Label()
    Me.lblRate = New System.Windows.Forms.Label()
    Me.lblSignificance = New System.Windows.Forms.Label()
    Me.lblCompactness = New System.Windows.Forms.Label()
    Me.lblID = New System.Windows.Forms.Label()
    Me.layoutScanInfo.SuspendLayout
    Me.SuspendLayout
    '
    'layoutScanInfo
    '
    Me.layoutScanInfo.AutoSize = true
    Me.layoutScanInfo.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.layoutScanInfo.BackColor = System.Drawing.Color.White
    Me.layoutScanInfo.ColumnCount = 2
    Me.layoutScanInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.layoutScanInfo.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.layoutScanInfo.Controls.Add(Me.Label2, 0, 1)
    Me.layoutScanInfo.Controls.Add(Me.Label3, 0, 2)
    Me.layoutScanInfo.Controls.Add(Me.Label4, 0, 3)
    Me.layoutScanInfo.Controls.Add(Me.Label5, 0, 4)
    Me.layoutScanInfo.Controls.Add(Me.lblPopulation, 1, 1)
    Me.layoutScanInfo.Controls.Add(Me.lblRate, 1, 2)
    Me.layoutScanInfo.Controls.Add(Me.lblSignificance, 1, 3)
    Me.layoutScanInfo.Controls.Add(Me.lblCompactness, 1, 4)
    Me.layoutScanInfo.Controls.Add(Me.lblID, 0, 0)
    Me.layoutScanInfo.Location = New System.Drawing.Point(0, 0)
    Me.layoutScanInfo.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
    Me.layoutScanInfo.Name = "layoutScanInfo"
    Me.layoutScanInfo.RowCount = 5
    Me.layoutScanInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.layoutScanInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.layoutScanInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.layoutScanInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.layoutScanInfo.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.layoutScanInfo.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31!))
    Me.layoutScanInfo.Size = New System.Drawing.Size(191, 100)
    Me.layoutScanInfo.TabIndex = 0
    '
    'Label2
    '
    Me.Label2.AutoSize = true
    Me.Label2.Location = New System.Drawing.Point(2, 20)
    Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(102, 20)
    Me.Label2.TabIndex = 1
    Me.Label2.Text = "Sample Size:"
    '
    'Label3
    '
    Me.Label3.AutoSize = true
    Me.Label3.Location = New System.Drawing.Point(2, 40)
    Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(48, 20)
    Me.Label3.TabIndex = 2
    Me.Label3.Text = "Rate:"
    '
    'Label4
    '
    Me.Label4.AutoSize = true
    Me.Label4.Location = New System.Drawing.Point(2, 60)
    Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(164, 20)
    Me.Label4.TabIndex = 3
    Me.Label4.Text = "Significance (p-value):"
    '
    'Label5
    '
    Me.Label5.AutoSize = true
    Me.Label5.Location = New System.Drawing.Point(2, 80)
    Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(111, 20)
    Me.Label5.TabIndex = 4
    Me.Label5.Text = "Compactness:"
    '
    'lblPopulation
    '
    Me.lblPopulation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
    Me.lblPopulation.AutoSize = true
    Me.lblPopulation.Location = New System.Drawing.Point(170, 20)
    Me.lblPopulation.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
    Me.lblPopulation.Name = "lblPopulation"
    Me.lblPopulation.Size = New System.Drawing.Size(19, 20)
    Me.lblPopulation.TabIndex = 6
    Me.lblPopulation.Text = "--"
    '
    'lblRate
    '
    Me.lblRate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
    Me.lblRate.AutoSize = true
    Me.lblRate.Location = New System.Drawing.Point(170, 40)
    Me.lblRate.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
    Me.lblRate.Name = "lblRate"
    Me.lblRate.Size = New System.Drawing.Size(19, 20)
    Me.lblRate.TabIndex = 7
    Me.lblRate.Text = "--"
    '
    'lblSignificance
    '
    Me.lblSignificance.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
    Me.lblSignificance.AutoSize = true
    Me.lblSignificance.Location = New System.Drawing.Point(170, 60)
    Me.lblSignificance.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
    Me.lblSignificance.Name = "lblSignificance"
    Me.lblSignificance.Size = New System.Drawing.Size(19, 20)
    Me.lblSignificance.TabIndex = 8
    Me.lblSignificance.Text = "--"
    '
    'lblCompactness
    '
    Me.lblCompactness.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
    Me.lblCompactness.AutoSize = true
    Me.lblCompactness.Location = New System.Drawing.Point(170, 80)
    Me.lblCompactness.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
    Me.lblCompactness.Name = "lblCompactness"
    Me.lblCompactness.Size = New System.Drawing.Size(19, 20)
    Me.lblCompactness.TabIndex = 9
    Me.lblCompactness.Text = "--"
    '
    'lblID
    '
    Me.lblID.Anchor = System.Windows.Forms.AnchorStyles.Left
    Me.lblID.AutoSize = true
    Me.layoutScanInfo.SetColumnSpan(Me.lblID, 2)
    Me.lblID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline),System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0,Byte))
    Me.lblID.Location = New System.Drawing.Point(2, 0)
    Me.lblID.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
    Me.lblID.Name = "lblID"
    Me.lblID.Size = New System.Drawing.Size(73, 20)
    Me.lblID.TabIndex = 5
    Me.lblID.Text = "Region:"
    '
    'ctlScanWinInfo
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(9!, 20!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.AutoSize = true
    Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.BackColor = System.Drawing.Color.White
    Me.Controls.Add(Me.layoutScanInfo)
    Me.Margin = New System.Windows.Forms.Padding(2, 1, 2, 1)
    Me.Name = "ctlScanWinInfo"
    Me.Size = New System.Drawing.Size(193, 101)
    Me.layoutScanInfo.ResumeLayout(false)
    Me.layoutScanInfo.PerformLayout
    Me.ResumeLayout(false)
    Me.PerformLayout

End Sub

  Friend WithEvents layoutScanInfo As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents lblID As System.Windows.Forms.Label
  Friend WithEvents lblPopulation As System.Windows.Forms.Label
  Friend WithEvents lblRate As System.Windows.Forms.Label
  Friend WithEvents lblSignificance As System.Windows.Forms.Label
  Friend WithEvents lblCompactness As System.Windows.Forms.Label

End Class
