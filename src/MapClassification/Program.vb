Module Program

  ''' <summary>
  ''' MapClassification &lt;cartogram.shp&gt; &lt;population field&gt; &lt;rate field&gt;: the welcome
  ''' dialog, then the main window with the cartogram.
  ''' </summary>
  Sub Main(args As String())
    Application.EnableVisualStyles()
    Using splash As New SplashScreen()
      splash.ShowDialog()
    End Using
    Application.Run(New frmMain(args))
  End Sub

End Module
