' Builds a legend inside a Surfer plot document from the map frames the user has selected. Main
' shows MainForm as a modal dialog. CreateLegend reads layout numbers from SettingsForm into the
' module fields, then walks doc.Selection. For each map frame it adds a bold name label, then a
' swatch and a text label for each overlay, moving currentTop down by one row after each item.
' CreateLegend reads srf and doc, which this module declares but never assigns, so they must hold
' the application and document before it is called.
Imports Surfer
Module Module1

    'Surfer objects
    Friend srf As Surfer.Application
    ''' <summary>
    ''' Shared working references: CreateLegend reassigns these for each shape or overlay it
    ''' handles, so they only hold the most recent object.
    ''' </summary>
    Friend doc As IPlotDocument
    Friend win As IPlotWindow
    Friend mapframe As IMapFrame
    Friend poly As IRectangle
    Friend line As IPolyline
    Friend symbol As ISymbol
    Friend text As IText
    Friend basemap As IBaseMap
    Friend postmap As IPostMap
    Friend vectormap As IVectorMap
    Friend imagemap As IImageMap
    Friend shadedmap As IReliefMap
    Friend wiremap As IWireframe
    Friend classedpost As IClassedPostMap
    Friend contourmap As IContourMap
    Friend surfacemap As ISurface
    Friend selectedShape As IShape
    Friend overlay As IShape
    ''' <summary>
    ''' Read by CreateLegend only after BaseTypeForm closes; the value 4, which imports an image, is
    ''' handled as well. It is module-level, so it keeps its last value from one base map to the
    ''' next.
    ''' </summary>
    Friend baseType As Int32 '1: Polyline, 2: rectangle, 3: symbol
    Friend img As IShape

    'Program objects
    Friend MainForm As New Form1
    Friend BaseTypeForm As New frmBaseType
    Friend SettingsForm As New frmSettings
    ''' <summary>
    ''' Holds one line segment as x1, y1, x2, y2 for AddPolyLine; it is overwritten for each
    ''' polyline swatch.
    ''' </summary>
    Friend endPoints(3) As Double
    ''' <summary>
    ''' CreateLegend never resets this, so it keeps adding up across calls for as long as the
    ''' program runs.
    ''' </summary>
    Friend failedItems As Int32 = 0
    ''' <summary>
    ''' Built from the folder holding the running executable, so the help folder must sit next to
    ''' it.
    ''' </summary>
    Friend HelpFile As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\legendmaker_help\LMaHelp1.1.htm"
    ''' <summary>
    ''' Base folder for the images subfolder whose gif files CreateLegend imports as swatches.
    ''' </summary>
    Friend LMPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    Friend Website As String = "http://www.example-vendor.example/legendmaker.htm"

    'Legend properties
    Friend legendLeft, legendTop, itemSpacing, itemHeight, textSize, textDistance, polyWidth, polyHeight, lineWidth, symbolsize As Double
    ''' <summary>
    ''' If neither symbol-size option is checked, CreateLegend leaves this at its previous value.
    ''' </summary>
    Friend isSymbolAuto As Boolean
    ''' <summary>
    ''' currentTop is the top edge of the next legend row and decreases as rows are added, so rows
    ''' stack downward. currentTextLeft puts every label textDistance to the right of the swatch
    ''' column.
    ''' </summary>
    Friend symbolLeft, currentTop, currentLeft, currentTextLeft As Double

    ''' <summary>
    ''' Windows Forms dialogs and COM automation need the main thread to run in a single-threaded
    ''' apartment.
    ''' </summary>
    <STAThread()> _
    Sub Main()
        ' ShowDialog raises an error on a form that is already visible, so the form is hidden
        ' first.
        MainForm.Visible = False
        MainForm.ShowDialog()
    End Sub

    Public Sub CreateLegend()
        Try
            win = srf.ActiveWindow
            ' Redraw is turned off while many shapes are added. It is turned back on at the end,
            ' or when a setting is not valid.
            ' If there is no active window, the error is ignored.
            win.AutoRedraw = False
        Catch
            
        End Try
        ' CDbl raises an error on empty or non-numeric text, so any bad entry sends control to the
        ' Catch below. The Catch restores redraw and leaves before any shape is added.
        Try
            With SettingsForm
                legendLeft = CDbl(.txtLegendLeft.Text)
                legendTop = CDbl(.txtLegendTop.Text)
                itemSpacing = CDbl(.txtItemSpacing.Text)
                itemHeight = CDbl(.txtItemHeight.Text)
                textSize = CDbl(.txtTextSize.Text)
                textDistance = CDbl(.txtTextDistance.Text)
                polyWidth = CDbl(.txtPolyWidth.Text)
                polyHeight = CDbl(.txtPolyHeight.Text)
                lineWidth = CDbl(.txtLineWidth.Text)
                ' In user mode the typed size is used for every symbol swatch. In auto mode
                ' symbolsize is replaced later by each layer's own symbol size.
                If (.optAuto.Checked = True) Then
                    isSymbolAuto = True
                ElseIf (.optUser.Checked = True) Then
                    isSymbolAuto = False
                    symbolsize = CDbl(.txtSymbolSize.Text)
                End If
            End With
            currentTop = legendTop
            currentLeft = legendLeft
            ' Example: legendLeft 1 and textDistance 0.6 put every label at x 1.6.
            currentTextLeft = legendLeft + textDistance
        Catch
            MsgBox("Error setting legend properties, please check that entries are valid")
            Try
                win.AutoRedraw = True
            Catch
            End Try
            Exit Sub
        End Try

        ' The module field selectedShape serves as the loop variable. Selected shapes that are not
        ' map frames are skipped.
        For Each selectedShape In doc.Selection
            If selectedShape.Type = SrfShapeType.srfShapeMapFrame Then
                mapframe = selectedShape
                'Create label for mapframe
                Try
                    ' The frame label moves currentTop down only by itemSpacing, not itemHeight.
                    ' If adding the label fails, currentTop stays put and the first overlay row
                    ' starts at the same height.
                    text = doc.Shapes.AddText(currentLeft, currentTop, mapframe.Name)
                    text.Font.Size = textSize
                    text.Font.Bold = True
                    text.Selected = True
                    currentTop = currentTop - itemSpacing
                Catch
                End Try
                'Iterate through overlays
                For Each overlay In mapframe.Overlays
                    Select Case overlay.Type
                        Case SrfShapeType.srfShapeBaseMap
                            'Do basemap dialog
                            Try
                                basemap = overlay
                                ' If showing the existing dialog raises an error, a new
                                ' frmBaseType is created and shown instead. A second error falls
                                ' to the outer Catch and counts as a failed item.
                                Try
                                    BaseTypeForm.Text = basemap.Name
                                    BaseTypeForm.ShowDialog()
                                Catch
                                    BaseTypeForm = New frmBaseType
                                    BaseTypeForm.Text = basemap.Name
                                    BaseTypeForm.ShowDialog()
                                End Try
                                'Create legend item for basemap
                                Select Case baseType
                                    Case 1
                                        endPoints(0) = currentLeft
                                        ' The line runs horizontally through the middle of the
                                        ' row, and lineWidth sets its length. Example: currentLeft
                                        ' 1, currentTop 9.1, itemHeight 0.5 and lineWidth 1 give a
                                        ' segment from (1, 8.85) to (2, 8.85).
                                        endPoints(1) = currentTop - itemHeight / 2
                                        endPoints(2) = lineWidth + currentLeft
                                        endPoints(3) = currentTop - itemHeight / 2
                                        line = doc.Shapes.AddPolyLine(endPoints)
                                        With line
                                            .Line.ForeColor = basemap.Line.ForeColor
                                            .Line.Style = basemap.Line.Style
                                            ' Colour, style and stroke width are copied from the
                                            ' base map's own line, so the swatch matches the
                                            ' layer.
                                            .Line.Width = basemap.Line.Width
                                        End With
                                    Case 2
                                        ' The rectangle hangs down from the current corner,
                                        ' polyWidth wide and polyHeight tall.
                                        poly = doc.Shapes.AddRectangle(currentLeft, currentTop, currentLeft + polyWidth, _
                                            currentTop - polyHeight, 0, 0)
                                        With poly
                                            .Line.ForeColor = basemap.Line.ForeColor
                                            .Line.Style = basemap.Line.Style
                                            .Line.Width = basemap.Line.Width
                                            .Fill.BackColor = basemap.Fill.BackColor
                                            .Fill.ForeColor = basemap.Fill.ForeColor
                                            .Fill.Pattern = basemap.Fill.Pattern
                                            .Fill.Transparent = basemap.Fill.Transparent
                                        End With
                                    Case 3
                                        symbol = doc.Shapes.AddSymbol(currentLeft, currentTop)
                                        With symbol
                                            .Marker.Color = basemap.Symbol.Color
                                            .Marker.Set = basemap.Symbol.Set
                                            .Marker.Index = basemap.Symbol.Index
                                            ' In auto mode this also overwrites the shared
                                            ' symbolsize, which later symbols in user mode do not
                                            ' reset.
                                            If isSymbolAuto = True Then symbolsize = basemap.Symbol.Size
                                            .Marker.Size = symbolsize
                                            ' Centres the symbol in the polyWidth swatch column
                                            ' and in the row height. Example: polyWidth 1,
                                            ' symbolsize 0.2 and itemHeight 0.5 give Left =
                                            ' currentLeft + 0.4 and Top = currentTop − 0.15.
                                            symbolLeft = (polyWidth - symbolsize) / 2 + currentLeft
                                            .Left = symbolLeft
                                            .Top = currentTop - (itemHeight - symbolsize) / 2
                                        End With
                                    Case 4 'Add image of basemap
                                        img = doc.Import(LMPath & "\images\srf_base.gif", "")
                                        With img
                                            .Left = currentLeft
                                            .Top = currentTop
                                            .Height = polyHeight
                                            ' Width is set equal to the height, so the image is a
                                            ' polyHeight square.
                                            .Width = .Height
                                        End With
                                End Select
                                'Add text legend label
                                text = doc.Shapes.AddText(currentTextLeft, _
                                    currentTop, basemap.Name)
                                With text
                                    .Font.Size = textSize
                                    .Font.VAlign = SrfVTextAlign.srfTAVCenter
                                    .Font.HAlign = SrfHTextAlign.srfTALeft
                                    ' Top is set after the font size so that .Height reflects the
                                    ' final text. This centres the label vertically in the row:
                                    ' with itemHeight 0.5 and a text height of 0.2, Top =
                                    ' currentTop − 0.15.
                                    .Top = currentTop - (itemHeight - .Height) / 2
                                End With
                                ' Each completed item moves down one row plus the gap. Example:
                                ' 9.8 − (0.5 + 0.2) = 9.1.
                                currentTop = currentTop - (itemHeight + itemSpacing)
                            Catch
                                ' failedItems counts basemap and post map layers whose legend item failed.
                                ' After a failure, currentTop does not move, so the next item
                                ' takes that space.
                                failedItems = failedItems + 1
                            End Try
                        Case SrfShapeType.srfShapePostmap
                            'Create symbol for postmap
                            Try
                                postmap = overlay
                                ' The post map swatch follows the same symbol rules as the base
                                ' map symbol case: its colour, set and index are copied from the
                                ' layer's symbol, and it is centred in the row.
                                symbol = doc.Shapes.AddSymbol(currentLeft, currentTop)
                                With symbol
                                    .Marker.Color = postmap.Symbol.Color
                                    .Marker.Set = postmap.Symbol.Set
                                    .Marker.Index = postmap.Symbol.Index
                                    If (isSymbolAuto = True) Then symbolsize = postmap.Symbol.Size
                                    .Marker.Size = symbolsize
                                    symbolLeft = (polyWidth - symbolsize) / 2 + currentLeft
                                    .Left = symbolLeft
                                    .Top = currentTop - (itemHeight - symbolsize) / 2
                                End With
                                'Create label for postmap
                                text = doc.Shapes.AddText(currentTextLeft, _
                                    currentTop, postmap.Name)
                                With text
                                    .Font.Size = textSize
                                    .Font.VAlign = SrfVTextAlign.srfTAVCenter
                                    .Font.HAlign = SrfHTextAlign.srfTALeft
                                    .Top = currentTop - (itemHeight - .Height) / 2
                                End With
                                currentTop = currentTop - (itemHeight + itemSpacing)
                            Catch
                                failedItems = failedItems + 1
                            End Try
                        ' This case and the image-based cases after it have no Try of their own.
                        ' An error here is not counted in failedItems and is not caught inside
                        ' CreateLegend.
                        Case SrfShapeType.srfShapeContourMap
                            'Add legend item for contour map
                            contourmap = overlay
                            ' Each of these layer types gets a fixed gif from the images folder as
                            ' its swatch instead of a copy of the layer's styling.
                            img = doc.Import(LMPath & "\images\srf_contour.gif", "")
                            With img
                                .Left = currentLeft
                                .Top = currentTop
                                .Height = polyHeight
                                .Width = .Height
                            End With
                            text = doc.Shapes.AddText(currentTextLeft, _
                                currentTop, contourmap.Name)
                            With text
                                .Font.Size = textSize
                                .Font.VAlign = SrfVTextAlign.srfTAVCenter
                                .Font.HAlign = SrfHTextAlign.srfTALeft
                                .Top = currentTop - (itemHeight - .Height) / 2
                            End With
                            currentTop = currentTop - (itemHeight + itemSpacing)
                        Case SrfShapeType.srfShapeImageMap
                            'Add legend item for image map
                            imagemap = overlay
                            img = doc.Import(LMPath & "\images\srf_image.gif", "")
                            With img
                                .Left = currentLeft
                                .Top = currentTop
                                .Height = polyHeight
                                .Width = .Height
                            End With
                            text = doc.Shapes.AddText(currentTextLeft, _
                                currentTop, imagemap.Name)
                            With text
                                .Font.Size = textSize
                                .Font.VAlign = SrfVTextAlign.srfTAVCenter
                                .Font.HAlign = SrfHTextAlign.srfTALeft
                                .Top = currentTop - (itemHeight - .Height) / 2
                            End With
                            currentTop = currentTop - (itemHeight + itemSpacing)
                        Case SrfShapeType.srfShapeWireframe
                            'Add legend item for wireframe
                            wiremap = overlay
                            img = doc.Import(LMPath & "\images\srf_wireframe.gif", "")
                            With img
                                .Left = currentLeft
                                .Top = currentTop
                                .Height = polyHeight
                                .Width = .Height
                            End With
                            text = doc.Shapes.AddText(currentTextLeft, _
                                currentTop, wiremap.Name)
                            With text
                                .Font.Size = textSize
                                .Font.VAlign = SrfVTextAlign.srfTAVCenter
                                .Font.HAlign = SrfHTextAlign.srfTALeft
                                .Top = currentTop - (itemHeight - .Height) / 2
                            End With
                            currentTop = currentTop - (itemHeight + itemSpacing)
                        Case SrfShapeType.srfShapeSurface
                            'Add legend item for surface
                            surfacemap = overlay
                            img = doc.Import(LMPath & "\images\srf_surface.gif", "")
                            With img
                                .Left = currentLeft
                                .Top = currentTop
                                .Height = polyHeight
                                .Width = .Height
                            End With
                            text = doc.Shapes.AddText(currentTextLeft, _
                                currentTop, surfacemap.Name)
                            With text
                                .Font.Size = textSize
                                .Font.VAlign = SrfVTextAlign.srfTAVCenter
                                .Font.HAlign = SrfHTextAlign.srfTALeft
                                .Top = currentTop - (itemHeight - .Height) / 2
                            End With
                            currentTop = currentTop - (itemHeight + itemSpacing)
                        Case SrfShapeType.srfShapeReliefMap
                            'Add legend item for shaded relief map
                            shadedmap = overlay
                            img = doc.Import(LMPath & "\images\srf_shaded.gif", "")
                            With img
                                .Left = currentLeft
                                .Top = currentTop
                                .Height = polyHeight
                                .Width = .Height
                            End With
                            text = doc.Shapes.AddText(currentTextLeft, _
                                currentTop, shadedmap.Name)
                            With text
                                .Font.Size = textSize
                                .Font.VAlign = SrfVTextAlign.srfTAVCenter
                                .Font.HAlign = SrfHTextAlign.srfTALeft
                                .Top = currentTop - (itemHeight - .Height) / 2
                            End With
                            currentTop = currentTop - (itemHeight + itemSpacing)
                        Case SrfShapeType.srfShapeVector
                            'Add legend item for vector map
                            vectormap = overlay
                            img = doc.Import(LMPath & "\images\srf_vector.gif", "")
                            With img
                                .Left = currentLeft
                                .Top = currentTop
                                .Height = polyHeight
                                .Width = .Height
                            End With
                            text = doc.Shapes.AddText(currentTextLeft, _
                                currentTop, vectormap.Name)
                            With text
                                .Font.Size = textSize
                                .Font.VAlign = SrfVTextAlign.srfTAVCenter
                                .Font.HAlign = SrfHTextAlign.srfTALeft
                                .Top = currentTop - (itemHeight - .Height) / 2
                            End With
                            currentTop = currentTop - (itemHeight + itemSpacing)
                    End Select
                Next overlay
            End If
        Next selectedShape

        ' Redraw is turned back on and run once, so all the added shapes appear together. Errors
        ' are ignored, for example when no active window was found at the start.
        Try
            win.AutoRedraw = True
            win.Redraw()
        Catch
        End Try

    End Sub

End Module
