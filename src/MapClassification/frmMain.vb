Imports DotSpatial.Data
Imports LegendControl
Imports uncertainty

Public Class frmMain

  Private pArgs As String()
  Private pDomain As Feature

  ''' <summary>
  ''' args: the cartogram's shapefile, its population field and its rate field; Nothing opens no
  ''' cartogram.
  ''' </summary>
  Public Sub New(args As String())
    InitializeComponent()
    pArgs = args
  End Sub

  Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
    Dim scheme As New cColorGradient()
    scheme.setDiverging(0, 50, 100, Color.Blue, Color.White, Color.Red)
    ctlColorScheme1.colorScheme = scheme
    ctlColorScheme1.handleSchemeChange()

    If pArgs Is Nothing Then Return
    If pArgs.Length < 3 Then
      MessageBox.Show("Usage: MapClassification <cartogram.shp> <population field> <rate field>")
      Return
    End If
    Dim fs As FeatureSet
    Try
      fs = FeatureSet.Open(pArgs(0))
    Catch ex As Exception
      MessageBox.Show("The cartogram " & pArgs(0) & " does not open: " & ex.Message)
      Return
    End Try
    If Not setCartogram(fs, pArgs(1), pArgs(2)) Then
      MessageBox.Show("The cartogram has no numeric fields named " & pArgs(1) & " and " & pArgs(2) & ".")
    End If
  End Sub

  ''' <summary>
  ''' Hands the cartogram to the legend controller and lists its regions by their first attribute.
  ''' </summary>
  Public Function setCartogram(fs As FeatureSet, popField As String, rateField As String) As Boolean
    If Not (fs.DataTable.Columns.Contains(popField) AndAlso fs.DataTable.Columns.Contains(rateField)) Then Return False
    If Not ctlLegCtl1.setCartogram(fs, popField, rateField) Then Return False
    pDomain = utils.mergePolys(fs.Features)
    lstRegions.Items.Clear()
    For Each row As DataRow In fs.DataTable.Rows
      lstRegions.Items.Add(row(0))
    Next
    Return True
  End Function

  ''' <summary>
  ''' The chosen regions form the scan window: their names, summed population, pooled rate, its
  ''' p-value and the compactness of their union against the whole cartogram.
  ''' </summary>
  Private Sub lstRegions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstRegions.SelectedIndexChanged
    If lstRegions.SelectedIndices.Count = 0 Then Return
    Dim names As New List(Of String)
    Dim polys As New List(Of IFeature)
    Dim pop As Double = 0
    Dim events As Double = 0
    Dim cartogram As FeatureSet = ctlLegCtl1.cartogramLayer.DataSet
    For Each i As Integer In lstRegions.SelectedIndices
      Dim row As DataRow = cartogram.DataTable.Rows(i)
      Dim regionPop As Double = row(ctlLegCtl1.popFieldID())
      names.Add(row(0).ToString)
      polys.Add(cartogram.GetFeature(i))
      pop += regionPop
      events += ctlLegCtl1.eventRate(i) * regionPop
    Next
    ctlScanWinInfo1.ID = String.Join(", ", names)
    ctlScanWinInfo1.pop = pop
    ctlScanWinInfo1.rate = events / pop
    ctlScanWinInfo1.pValue = ctlLegCtl1.significance(pop, events / pop)
    ctlScanWinInfo1.compactness = cCompactness.compactnessIndex(utils.mergePolys(polys), pDomain, cCompactness.eMetric.squareArea)
  End Sub

End Class
