''' <summary>
''' Main window of the legend tool. Create reaches Surfer through COM automation, keeps it and its
''' active plot in the shared srf and doc, zeroes failedItems, runs CreateLegend and reports any
''' failures counted. The other buttons open the settings, the help file or the website, or close
''' the window.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Connects to Surfer and draws a legend for the map frames selected in its active plot.
    ''' </summary>
    Private Sub cmdCreate_Click(sender As Object, e As EventArgs) Handles cmdCreate.Click
        Try
            srf = CreateObject("Surfer.Application")
            doc = srf.ActiveDocument
        Catch
            ' A failed start and a failed document read both end here, so the one check below
            ' handles either.
            doc = Nothing
        End Try
        If doc Is Nothing Then
            MsgBox("Surfer could not be reached, or it has no plot open.")
            Exit Sub
        End If
        failedItems = 0
        CreateLegend()
        If failedItems > 0 Then MsgBox(failedItems & " legend item(s) could not be created.")
    End Sub

    Private Sub cmdSettings_Click(sender As Object, e As EventArgs) Handles cmdSettings.Click
        SettingsForm.ShowDialog()
    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        Process.Start(HelpFile)
    End Sub

    Private Sub lnkWebsite_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkWebsite.LinkClicked
        Process.Start(Website)
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Close()
    End Sub

End Class
