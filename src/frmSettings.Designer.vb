<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    Friend WithEvents tblSettings As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True}
    Friend WithEvents txtLegendLeft As New TextBox With {.Text = "2"}
    Friend WithEvents txtLegendTop As New TextBox With {.Text = "10"}
    Friend WithEvents txtItemSpacing As New TextBox With {.Text = "0.2"}
    Friend WithEvents txtItemHeight As New TextBox With {.Text = "0.5"}
    Friend WithEvents txtTextSize As New TextBox With {.Text = "10"}
    Friend WithEvents txtTextDistance As New TextBox With {.Text = "1.2"}
    Friend WithEvents txtPolyWidth As New TextBox With {.Text = "1"}
    Friend WithEvents txtPolyHeight As New TextBox With {.Text = "0.4"}
    Friend WithEvents txtLineWidth As New TextBox With {.Text = "1"}
    Friend WithEvents optAuto As New RadioButton With {.Text = "Symbol size of each layer", .Checked = True, .AutoSize = True}
    Friend WithEvents optUser As New RadioButton With {.Text = "Symbol size (in)", .AutoSize = True}
    Friend WithEvents txtSymbolSize As New TextBox With {.Text = "0.2"}
    Friend WithEvents cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}

    Private Sub InitializeComponent()
        tblSettings.Controls.AddRange(New Control() {
            New Label With {.Text = "Legend left (in)", .AutoSize = True}, txtLegendLeft,
            New Label With {.Text = "Legend top (in)", .AutoSize = True}, txtLegendTop,
            New Label With {.Text = "Item spacing (in)", .AutoSize = True}, txtItemSpacing,
            New Label With {.Text = "Item height (in)", .AutoSize = True}, txtItemHeight,
            New Label With {.Text = "Text size (pt)", .AutoSize = True}, txtTextSize,
            New Label With {.Text = "Text distance (in)", .AutoSize = True}, txtTextDistance,
            New Label With {.Text = "Sample width (in)", .AutoSize = True}, txtPolyWidth,
            New Label With {.Text = "Sample height (in)", .AutoSize = True}, txtPolyHeight,
            New Label With {.Text = "Line length (in)", .AutoSize = True}, txtLineWidth,
            optAuto, New Label, optUser, txtSymbolSize, cmdOK})
        Controls.Add(tblSettings)
        Text = "Legend settings"
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        AcceptButton = cmdOK
    End Sub
End Class
