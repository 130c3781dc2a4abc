''' <summary>
''' Asks which sample a base map gets in the legend; OK sets Module1's baseType.
''' </summary>
Public Class frmBaseType

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If optLine.Checked Then baseType = 1
        If optRectangle.Checked Then baseType = 2
        If optSymbol.Checked Then baseType = 3
        If optImage.Checked Then baseType = 4
    End Sub

End Class
