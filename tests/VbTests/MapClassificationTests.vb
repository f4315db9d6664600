Imports DotSpatial.Data
Imports LegendControl
Imports MapClassification
Imports uncertainty

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test builds a control or form directly and checks both its label text and the values read
''' back from its properties, which come back rounded to the digits shown.
''' </summary>
Public Class MapClassificationTests

  <Fact>
  Public Sub scanWinInfo_rateShowsThroughTheLegendController()
    Dim info As New ctlScanWinInfo()
    info.rate = 0.0019
    Assert.Equal("0.0019", info.lblRate.Text)
    ' With a legend controller attached, the rate label is formatted by that controller's
    ' rateString instead of plain digits, while the rate property still returns the value given.
    Dim legCtl As New ctlLegCtl()
    info.legendControl = legCtl
    info.rate = 0.0019
    Assert.Equal(legCtl.rateString(0.0019), info.lblRate.Text)
    Assert.Equal("190", info.lblRate.Text)
    Assert.Equal(0.0019, info.rate)
  End Sub

  <Fact>
  Public Sub scanWinInfo_digitsAreClampedAndValuesReadBackRounded()
    Dim info As New ctlScanWinInfo()
    ' Both values read -1 until they are set.
    Assert.Equal(-1, info.pop)
    Assert.Equal(-1, info.pValue)
    info.pop = 123456
    Assert.Equal(123456, info.pop)

    ' Three digits by default, so 0.04567 reads back as 0.046.
    info.pValue = 0.04567
    Assert.Equal(0.046, info.pValue)
    info.pValue(0) = 0.04567
    Assert.Equal("0.0", info.lblSignificance.Text)
    info.pValue(30) = 0.5
    ' Thirty digits are clamped to 25 decimals.
    Assert.Equal(25, info.lblSignificance.Text.Split("."c)(1).Length)
    ' A negative digit count is raised to one, so 0.75 shows and reads back as 0.8.
    info.compactness(-4) = 0.75
    Assert.Equal("0.8", info.lblCompactness.Text)
    Assert.Equal(0.8, info.compactness)
  End Sub

  <Fact>
  Public Sub scanWinInfo_fontSizeRescalesTheLabels()
    Dim info As New ctlScanWinInfo()
    info.fontSize = 14
    Assert.Equal(14, info.fontSize)
    Assert.Equal(14, info.lblID.Font.Size)
    Assert.Equal(14, info.Label2.Font.Size)
    Assert.True(info.lblID.Font.Bold AndAlso info.lblID.Font.Underline)
    Assert.False(info.lblRate.Font.Bold)
  End Sub

  <Fact>
  Public Sub splashScreen_showsTheArticleAndClosesOnOK()
    Using splash As New SplashScreen()
      Dim active As Control = Nothing
      AddHandler splash.Shown, Sub()
                                 active = splash.ActiveControl
                                 ' Clicking OK from the Shown handler closes the dialog, so
                                 ' ShowDialog returns OK.
                                 splash.btnOK.PerformClick()
                               End Sub
      Assert.Equal(DialogResult.OK, splash.ShowDialog())
      Assert.Same(splash.btnOK, active)
      Assert.Contains("https://ij-healthgeographics.biomedcentral.com/articles/10.1186/s12942-017-0093-9", splash.rtfMain.Text)
    End Using
  End Sub

  <Fact>
  Public Sub start_selectedRegionsFillTheScanWindow()
    ' Twelve 10 by 10 regions in a 4 by 3 grid, 100,000 people each.
    Dim rates() As Double = {0.001, 0.0011, 0.0012, 0.0013, 0.0014, 0.0015, 0.002, 0.0022, 0.0024, 0.0026, 0.0028, 0.0033}
    ' NAME comes first because frmMain lists the regions and builds the scan window's ID from
    ' column 0.
    Dim fs As New FeatureSet(FeatureType.Polygon)
    fs.DataTable.Columns.Add("NAME", GetType(String))
    fs.DataTable.Columns.Add("POP", GetType(Double))
    fs.DataTable.Columns.Add("RATE", GetType(Double))
    For i As Integer = 0 To 11
      ' Column i Mod 4 and row i \ 4 place R5 at (10,10)-(20,20) and R10 at (20,20)-(30,30).
      Dim x As Double = 10 * (i Mod 4), y As Double = 10 * (i \ 4)
      Dim f As Feature = fs.AddFeature(New Shape(New Extent(x, y, x + 10, y + 10)).ToGeometry())
      f.DataRow.ItemArray = New Object() {"R" & i, 100000.0, rates(i)}
    Next

    ' With Nothing, Load opens no shapefile, though Show still runs Load and sets the colour
    ' scheme.
    Using main As New frmMain(Nothing)
      main.Show()
      Assert.True(main.setCartogram(fs, "POP", "RATE"))
      Assert.Equal(12, main.lstRegions.Items.Count)
      ' R5 and R10 touch at a corner.
      main.lstRegions.SetSelected(5, True)
      main.lstRegions.SetSelected(10, True)
      Dim info As ctlScanWinInfo = main.ctlScanWinInfo1
      Assert.Equal("R5, R10", info.ID)
      Assert.Equal(200000, info.pop)
      ' (0.0015 + 0.0028) * 100000 events over 200000 people gives the pooled rate 0.00215.
      Assert.Equal(0.00215, info.rate, 12)
      Assert.Equal("2.15", info.lblRate.Text)
      ' z = 0.00025 / sqrt(0.0019 * 0.9981 * (1 / 200000 - 1 / 1200000)) = 2.81
      Assert.InRange(info.pValue, 0.001, 0.004)
      Assert.Equal(Math.Round(main.ctlLegCtl1.significance(200000, 0.00215), 3), info.pValue)
      ' 200 over the 20 by 20 box, which the cartogram fills.
      Assert.Equal(0.5, info.compactness)
      ' NAME exists, so this False comes from the legend controller rejecting a text column, while
      ' MISSING below fails frmMain's own column check.
      Assert.False(main.setCartogram(fs, "POP", "NAME"))
      Assert.False(main.setCartogram(fs, "POP", "MISSING"))
    End Using
  End Sub

End Class
