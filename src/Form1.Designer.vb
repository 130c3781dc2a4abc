<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents flpMain As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True}
    Friend WithEvents cmdCreate As New Button With {.Text = "Create legend", .Width = 150}
    Friend WithEvents cmdSettings As New Button With {.Text = "Settings...", .Width = 150}
    Friend WithEvents cmdHelp As New Button With {.Text = "Help", .Width = 150}
    Friend WithEvents cmdExit As New Button With {.Text = "Exit", .Width = 150}
    Friend WithEvents lnkWebsite As New LinkLabel With {.Text = "LegendMaker on the web", .AutoSize = True}

    Private Sub InitializeComponent()
        flpMain.Controls.AddRange(New Control() {cmdCreate, cmdSettings, cmdHelp, cmdExit, lnkWebsite})
        Controls.Add(flpMain)
        Text = "LegendMaker"
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        CancelButton = cmdExit
    End Sub
End Class
