''' <summary>
''' Shows one scan window's ID, population, rate, significance and compactness in labels on a layout
''' panel. Population, significance and compactness getters parse the label text back, so they
''' return the displayed rounded value, or -1 when the text is not numeric. Only rate is kept in a
''' field. If a legend control is assigned, rate is formatted through it, so assign the legend
''' before setting rate.
''' </summary>
Public Class ctlScanWinInfo

  Private pRate As Double = -1
  Private pLegCtl As LegendControl.ctlLegCtl

  Property ID As String
    Set(value As String)
      Me.lblID.Text = value
    End Set
    Get
      Return Me.lblID.Text
    End Get
  End Property

  Property pop As Integer
    Set(value As Integer)
      Me.lblPopulation.Text = value.ToString("N0")
    End Set
    Get
      If IsNumeric(Me.lblPopulation.Text) Then
        Return Int(Me.lblPopulation.Text)
      Else
        Return -1
      End If
    End Get
  End Property

  Property rate As Double
    Set(value As Double)
      ' The raw value is kept because the label may hold legend-formatted text; assigning a legend
      ' later does not refresh this label.
      pRate = value
      If pLegCtl Is Nothing Then
        Me.lblRate.Text = pRate.ToString
      Else
        Me.lblRate.Text = pLegCtl.rateString(pRate)
      End If
    End Set
    Get
      Return pRate
    End Get
  End Property

  Property legendControl As LegendControl.ctlLegCtl
    Set(value As LegendControl.ctlLegCtl)
      pLegCtl = value
    End Set
    Get
      Return pLegCtl
    End Get
  End Property

  Property pValue(Optional numDigits As Integer = 3) As Double
    Set(value As Double)
      ' Digits are clamped to 1..25, so 0 gives "F1"; with the default 3, 0.04567 shows as 0.046
      ' and the getter then returns 0.046.
      If numDigits < 1 Then numDigits = 1
      If numDigits > 25 Then numDigits = 25
      Dim formatString As String = "F" + numDigits.ToString
      Me.lblSignificance.Text = value.ToString(formatString)
    End Set
    Get
      If IsNumeric(Me.lblSignificance.Text) Then
        Return CDbl(Me.lblSignificance.Text)
      Else
        Return -1
      End If
    End Get
  End Property

  Property compactness(Optional numDigits As Integer = 3) As Double
    Set(value As Double)
      If numDigits < 1 Then numDigits = 1
      If numDigits > 25 Then numDigits = 25
      Dim formatString As String = "F" + numDigits.ToString
      Me.lblCompactness.Text = value.ToString(formatString)
    End Set
    Get
      If IsNumeric(Me.lblCompactness.Text) Then
        Return CDbl(Me.lblCompactness.Text)
      Else
        Return -1
      End If
    End Get
  End Property

  WriteOnly Property transparent As Boolean
    Set(value As Boolean)
      SetStyle(ControlStyles.SupportsTransparentBackColor, value)
    End Set
  End Property

  Property fontSize As Single
    Set(value As Single)
      Dim fnt As Font = Me.lblRate.Font
      ' Every label takes lblRate's font family and the new size but keeps its own style; the
      ' control height then follows the layout panel.
      For Each ctl In Me.layoutScanInfo.Controls
        If TypeOf ctl Is Label Then
          Dim l As Label = ctl
          l.Font = New Font(fnt.FontFamily, value, l.Font.Style)
        End If
      Next
      Me.Height = Me.layoutScanInfo.Height
    End Set
    Get
      Return Me.lblRate.Font.Size
    End Get
  End Property

End Class
