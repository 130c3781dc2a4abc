<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBaseType
    Inherits System.Windows.Forms.Form

    Friend WithEvents flpBaseType As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True}
    Friend WithEvents optLine As New RadioButton With {.Text = "Line", .Checked = True, .AutoSize = True}
    Friend WithEvents optRectangle As New RadioButton With {.Text = "Rectangle", .AutoSize = True}
    Friend WithEvents optSymbol As New RadioButton With {.Text = "Symbol", .AutoSize = True}
    Friend WithEvents optImage As New RadioButton With {.Text = "Image of a base map", .AutoSize = True}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}

    Private Sub InitializeComponent()
        flpBaseType.Controls.AddRange(New Control() {optLine, optRectangle, optSymbol, optImage, cmdOK})
        Controls.Add(flpBaseType)
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        AcceptButton = cmdOK
    End Sub
End Class
