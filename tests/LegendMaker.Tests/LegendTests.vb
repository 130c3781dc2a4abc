''' <summary>
''' Runs Module1's legend jobs against the Surfer stand-in on plots that each test writes. All tests
''' stay in this one class, so that they run one after another on Module1's shared forms and values.
''' </summary>
Public Class LegendTests

    ''' <summary>
    ''' One selected frame holding a post map and a contour map, plus one unselected frame, so the
    ''' tests can check that only selected frames reach the legend.
    ''' </summary>
    Private Const PostAndContour As String =
        "srfShapeMapFrame|Map|Selected=True" & vbLf &
        "  srfShapePostmap|Wells|Symbol.Color=128|Symbol.Index=6|Symbol.Size=0.12" & vbLf &
        "  srfShapeContourMap|Elevation" & vbLf &
        "srfShapeMapFrame|Inset" & vbLf &
        "  srfShapeContourMap|Inset"
    ''' <summary>
    ''' A selected frame with one base map that sets every line, fill and symbol value, so each
    ''' sample type can be checked for the values it copies.
    ''' </summary>
    Private Const BaseMap As String =
        "srfShapeMapFrame|Map|Selected=True" & vbLf &
        "  srfShapeBaseMap|Roads|Line.ForeColor=255|Line.Style=Dash|Line.Width=0.03|Fill.ForeColor=65280" &
        "|Fill.Pattern=Cross|Fill.Transparent=True|Symbol.Color=128|Symbol.Set=Arrows|Symbol.Index=12|Symbol.Size=0.15"

    ''' <summary>The text of the last message box that Answer closed.</summary>
    Private message As String

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test starts with fresh shared forms, free
    ''' of text typed or forms disposed earlier.
    ''' </summary>
    Public Sub New()
        SettingsForm = New frmSettings
        BaseTypeForm = New frmBaseType
    End Sub

    ''' <summary>
    ''' Sets SURFER_PLOT to a new plot file with these lines, or to nothing when plot is Nothing.
    ''' </summary>
    Private Shared Sub WritePlot(plot As String)
        Dim path As String = Nothing
        If plot IsNot Nothing Then
            path = IO.Path.GetTempFileName
            IO.File.WriteAllText(path, plot)
        End If
        ' Nothing removes the variable, so the next Surfer.Application opens no plot and leaves
        ' ActiveDocument Nothing.
        Environment.SetEnvironmentVariable("SURFER_PLOT", path)
    End Sub

    ''' <summary>Opens the plot in a new stand-in, as Module1's srf and doc, and draws the legend.</summary>
    Private Shared Function Draw(plot As String) As Shapes
        WritePlot(plot)
        ' The plot file is read here, so WritePlot must come first.
        srf = New Surfer.Application
        doc = srf.ActiveDocument
        CreateLegend()
        Return doc.Shapes
    End Function

    ''' <summary>Left, Top, Width and Height, rounded past float noise.</summary>
    Private Shared Function Box(s As Shape) As Double()
        Return {s.Left, s.Top, s.Width, s.Height}.Select(Function(v) Math.Round(v, 6)).ToArray
    End Function

    ''' <summary>
    ''' Closes the next message box, keeping its text, and answers a base map dialog with OK.
    ''' </summary>
    Private Sub Answer()
        ' A Windows Forms timer ticks on this thread inside the modal box's message loop, so it
        ' must be started before the call that shows the box.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                ' The open forms are copied to a list first, because closing one changes the
                ' collection.
                For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList
                    If TypeOf f Is frmBaseType AndAlso f.Visible Then
                        timer.Dispose()
                        message = f.Text
                        CType(f, frmBaseType).cmdOK.PerformClick()
                    ElseIf f.GetType.Name = "MessageBoxForm" Then
                        timer.Dispose()
                        message = CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or
                            Reflection.BindingFlags.Instance)?.GetValue(f))
                        f.Close()
                    End If
                Next
            End Sub
        timer.Start()
    End Sub

    <Fact>
    Public Sub DrawsTitleSamplesAndLabelsForSelectedFramesOnly()
        Dim page = Draw(PostAndContour)
        Dim title = page(2), symbol = page(3), label = page(4), image = page(5)
        ' Two frames plus title, symbol, label, contour image and label make seven; the unselected
        ' Inset frame adds nothing.
        Assert.Equal(7, page.Count)
        Assert.Equal("Map", title.Name)
        Assert.True(title.Font.Bold)
        ' A text is its font size over 72 inches high, so the 10-point title is 10/72 high and 0
        ' wide.
        Assert.Equal({2.0, 10, 0, Math.Round(10 / 72, 6)}, Box(title))
        Assert.Equal({2.44, 9.61}, Box(symbol).Take(2))
        Assert.Equal({128, 6}, {symbol.Symbol.Color, symbol.Symbol.Index})
        Assert.Equal(0.12, symbol.Symbol.Size)
        Assert.Equal("Wells", label.Name)
        ' The label is centred in a 0.5 row whose top is 9.8: 9.8 - (0.5 - 0.139)/2 gives about
        ' 9.619.
        Assert.Equal({3.2, Math.Round(9.8 - (0.5 - 10 / 72) / 2, 6)}, Box(label).Take(2))
        Assert.Equal("srf_contour.gif", image.Name)
        Assert.Equal({2.0, 9.1, 0.4, 0.4}, Box(image))
        Assert.Equal("Elevation", page(6).Name)
    End Sub

    <Fact>
    Public Sub TypedSettingsMoveTheLegendAndSetTheSymbolSize()
        With SettingsForm
            .txtLegendTop.Text = "8"
            .txtItemSpacing.Text = "0.5"
            .optUser.Checked = True
            .txtSymbolSize.Text = "0.3"
        End With
        Dim page = Draw(PostAndContour)
        Assert.Equal(8.0, page(2).Top)
        ' These values fit a 0.3 symbol centred at 2.5, 7.25: left 2.5 - 0.15 = 2.35, top 7.25 +
        ' 0.15 = 7.4.
        Assert.Equal({2.35, 7.4}, Box(page(3)).Take(2))
        Assert.Equal(0.3, page(3).Symbol.Size)
    End Sub

    <Fact>
    Public Sub SettingThatIsNoNumberShowsAMessageAndDrawsNothing()
        SettingsForm.txtItemHeight.Text = ""
        ' Answer is armed before Draw, since the message box blocks until it is closed.
        Answer()
        Dim page = Draw(PostAndContour)
        Assert.StartsWith("Error setting legend properties", message)
        ' Only the two frames remain, so the failure left no legend shapes behind.
        Assert.Equal(2, page.Count)
        Assert.True(win.AutoRedraw)
    End Sub

    <Fact>
    Public Sub BaseMapGetsTheSampleChosenInTheDialog()
        For choice = 1 To 4
            ' A form raises Shown only the first time it is shown, so each choice gets a new one.
            Dim dialog As New frmBaseType
            Dim chosen = {dialog.optLine, dialog.optRectangle, dialog.optSymbol, dialog.optImage}(choice - 1)
            AddHandler dialog.Shown,
                Sub()
                    message = dialog.Text
                    chosen.Checked = True
                    dialog.cmdOK.PerformClick()
                End Sub
            ' CreateLegend shows whatever BaseTypeForm holds, so the prepared dialog goes there.
            BaseTypeForm = dialog
            Dim page = Draw(BaseMap)
            Dim sample = page(2)
            Assert.Equal("Roads", message)
            Assert.Equal("Roads", page(3).Name)
            Select Case choice
                Case 1
                    Assert.Equal(SrfShapeType.srfShapePolyline, sample.Type)
                    ' The line sample is 1 wide and flat, at 9.55, which is 9.8 less half of 0.5.
                    Assert.Equal({2.0, 9.55, 1, 0}, Box(sample))
                Case 2
                    Assert.Equal(SrfShapeType.srfShapeRectangle, sample.Type)
                    Assert.Equal({2.0, 9.8, 1, 0.4}, Box(sample))
                    Assert.Equal({65280, 0, "Cross", True}, {sample.Fill.ForeColor, sample.Fill.BackColor, sample.Fill.Pattern, sample.Fill.Transparent})
                Case 3
                    Assert.Equal({2.425, 9.625}, Box(sample).Take(2))
                    Assert.Equal({128, "Arrows", 12, 0.15}, {sample.Symbol.Color, sample.Symbol.Set, sample.Symbol.Index, sample.Symbol.Size})
                Case 4
                    Assert.Equal("srf_base.gif", sample.Name)
                    Assert.Equal({2.0, 9.8, 0.4, 0.4}, Box(sample))
            End Select
            ' Only the line and rectangle samples carry a line format.
            If choice <= 2 Then Assert.Equal({255, "Dash", 0.03}, {sample.Line.ForeColor, sample.Line.Style, sample.Line.Width})
        Next
    End Sub

    <Fact>
    Public Sub BaseMapDialogThatCannotBeShownIsReplacedWithItsTitle()
        ' A disposed dialog cannot be shown, so Answer catches a message box whose text is the
        ' base map's name.
        BaseTypeForm.Dispose()
        Answer()
        Dim page = Draw(BaseMap)
        Assert.Equal("Roads", message)
        Assert.Equal(SrfShapeType.srfShapePolyline, page(2).Type)
    End Sub

    <Fact>
    Public Sub CreateLegendButtonDrawsIntoSurfersPlotOrSaysThereIsNone()
        ' PerformClick does nothing on a button that cannot be selected, so the form is shown
        ' first.
        MainForm.Show()
        WritePlot(PostAndContour)
        MainForm.cmdCreate.PerformClick()
        Assert.Equal(7, doc.Shapes.Count)
        ' With the setting removed, the next click finds no document and stops at the message.
        WritePlot(Nothing)
        Answer()
        MainForm.cmdCreate.PerformClick()
        MainForm.Hide()
        Assert.Null(doc)
        Assert.StartsWith("Surfer could not be reached", message)
    End Sub

End Class
