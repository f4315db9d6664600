''' <summary>
''' Fills a rich text box with a welcome and license notice when the form loads, and opens any link
''' the user clicks in that box. The load handler joins the paragraphs into one string before
''' assigning it once, then moves focus to the OK button.
''' </summary>
Public Class SplashScreen
    Private Sub rtfMain_LinkClicked(sender As Object, e As LinkClickedEventArgs) Handles rtfMain.LinkClicked
        ' The link text is handed unchanged to Process.Start, so whatever the box recognised as a
        ' link is what gets launched.
        System.Diagnostics.Process.Start(e.LinkText)
    End Sub

    Private Sub SplashScreen_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim strWelcome As String = "This software provides a geovisual exploratory environment for searching for clusters of high rates on a cartogram. To use this software, you must have a cartogram of the sample population from which the observed rates have been determined. All visual analyses are dependent on the accuracy of the cartogram."
        ' Each paragraph is preceded by two vbCrLf pairs, which leaves one blank line between
        ' paragraphs.
        strWelcome += vbCrLf & vbCrLf & "The methods used in this software are described in the following article:"
        strWelcome += vbCrLf & vbCrLf & "Jordan P Ellery and Morgan T.H. Sample. 2017. Visualizing statistical significance of disease clusters using cartograms. International Journal of Health Geographics, 16:19, DOI: 10.1186/s12942-017-0093-9 " & vbCrLf & vbCrLf & "https://ij-healthgeographics.biomedcentral.com/articles/10.1186/s12942-017-0093-9"
        strWelcome += vbCrLf & vbCrLf & "Any clusters identified with this software should be treated only as hypotheses requiring further investigation. Due to the nature of geovisual exploratory analysis, statistical significance values should not be treated as confirmatory in nature."
        strWelcome += vbCrLf & vbCrLf & "This software is released under a Creative Commons 4.0 Attribution-NonCommercial-NoDerivatives 4.0 International License (CC BY-NC-ND 4.0)." & vbCrLf & vbCrLf & "copyright 2017, Jordan P Ellery" & vbCrLf

        Me.rtfMain.Text = strWelcome

        ' Focus starts on the OK button rather than in the text box.
        Me.ActiveControl = Me.btnOK
    End Sub
End Class
