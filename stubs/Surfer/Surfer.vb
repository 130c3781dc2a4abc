''' Stand-in for Surfer's automation library: Surfer can't be had here. It holds one plot page in
''' memory, read from the plot file that the environment setting SURFER_PLOT names, and Redraw
''' prints the page to standard output in the same form. Only the members LegendMaker calls are here.

Public Enum SrfShapeType
    srfShapeMapFrame
    srfShapeBaseMap
    srfShapePostmap
    srfShapeContourMap
    srfShapeImageMap
    srfShapeWireframe
    srfShapeSurface
    srfShapeReliefMap
    srfShapeVector
    srfShapeText
    srfShapePolyline
    srfShapeRectangle
    srfShapeSymbol
    srfShapeImage
End Enum

Public Enum SrfVTextAlign
    srfTAVCenter
End Enum

Public Enum SrfHTextAlign
    srfTALeft
End Enum

Public Interface IShape
    Property Type As SrfShapeType
    Property Name As String
    Property Left As Double
    Property Top As Double
    Property Width As Double
    Property Height As Double
    Property Selected As Boolean
End Interface

Public Interface IMapFrame : Inherits IShape
    ReadOnly Property Overlays As List(Of Shape)
End Interface

Public Interface IBaseMap : Inherits IShape
    Property Line As LineFormat
    Property Fill As FillFormat
    Property Symbol As MarkerFormat
End Interface

Public Interface IPostMap : Inherits IShape
    Property Symbol As MarkerFormat
End Interface

Public Interface IText : Inherits IShape
    Property Font As FontFormat
End Interface

Public Interface IPolyline : Inherits IShape
    Property Line As LineFormat
End Interface

Public Interface IRectangle : Inherits IShape
    Property Line As LineFormat
    Property Fill As FillFormat
End Interface

Public Interface ISymbol : Inherits IShape
    Property Marker As MarkerFormat
End Interface

Public Interface IContourMap : Inherits IShape : End Interface
Public Interface IImageMap : Inherits IShape : End Interface
Public Interface IWireframe : Inherits IShape : End Interface
Public Interface ISurface : Inherits IShape : End Interface
Public Interface IReliefMap : Inherits IShape : End Interface
Public Interface IVectorMap : Inherits IShape : End Interface
Public Interface IClassedPostMap : Inherits IShape : End Interface

Public Class LineFormat
    Public Property ForeColor As Integer
    Public Property Style As String = "Solid"
    Public Property Width As Double
End Class

Public Class FillFormat
    Public Property BackColor As Integer
    Public Property ForeColor As Integer
    Public Property Pattern As String = "Solid"
    Public Property Transparent As Boolean
End Class

Public Class MarkerFormat
    Public Property Color As Integer
    Public Property [Set] As String = "Default"
    Public Property Index As Integer
    Public Property Size As Double = 0.1
End Class

Public Class FontFormat
    Public Property Size As Double = 10
    Public Property Bold As Boolean
    Public Property VAlign As SrfVTextAlign
    Public Property HAlign As SrfHTextAlign
End Class

''' <summary>
''' Any shape on the page or in a map frame. It carries the formats that its type has.
''' </summary>
Public Class Shape
    Implements IMapFrame, IBaseMap, IPostMap, IText, IPolyline, IRectangle, ISymbol, IContourMap,
        IImageMap, IWireframe, ISurface, IReliefMap, IVectorMap, IClassedPostMap

    Private _height As Double

    Public Sub New(type As SrfShapeType, name As String)
        Me.Type = type
        Me.Name = name
        Select Case type
            Case SrfShapeType.srfShapeBaseMap
                Line = New LineFormat
                Fill = New FillFormat
                Symbol = New MarkerFormat
            Case SrfShapeType.srfShapeRectangle
                Line = New LineFormat
                Fill = New FillFormat
            Case SrfShapeType.srfShapePolyline
                Line = New LineFormat
            Case SrfShapeType.srfShapePostmap, SrfShapeType.srfShapeSymbol
                Symbol = New MarkerFormat
            Case SrfShapeType.srfShapeText
                Font = New FontFormat
        End Select
    End Sub

    Public Property Type As SrfShapeType Implements IShape.Type
    Public Property Name As String Implements IShape.Name
    Public Property Left As Double Implements IShape.Left
    Public Property Top As Double Implements IShape.Top
    Public Property Width As Double Implements IShape.Width
    Public Property Selected As Boolean Implements IShape.Selected
    Public ReadOnly Property Overlays As New List(Of Shape) Implements IMapFrame.Overlays
    Public Property Line As LineFormat Implements IBaseMap.Line, IPolyline.Line, IRectangle.Line
    Public Property Fill As FillFormat Implements IBaseMap.Fill, IRectangle.Fill
    Public Property Symbol As MarkerFormat Implements IBaseMap.Symbol, IPostMap.Symbol, ISymbol.Marker
    Public Property Font As FontFormat Implements IText.Font

    ''' <summary>
    ''' A text's height follows its font size, in points of 72 to the page inch.
    ''' </summary>
    Public Property Height As Double Implements IShape.Height
        Get
            If Font IsNot Nothing Then Return Font.Size / 72
            Return _height
        End Get
        Set(value As Double)
            _height = value
        End Set
    End Property

    ''' <summary>
    ''' Reads a line of the plot file: Type|Name|Property=Value|…, where a property of a format is
    ''' named with the format first, as in Line.Width=0.03.
    ''' </summary>
    Public Shared Function Parse(record As String) As Shape
        Dim parts() As String = record.Trim.Split("|"c)
        Dim s As New Shape([Enum].Parse(GetType(SrfShapeType), parts(0)), If(parts.Length > 1, parts(1), ""))
        For Each part In parts.Skip(2)
            Dim target As Object = s
            Dim names() As String = part.Split("="c)(0).Split("."c)
            For Each member In names.Take(names.Length - 1)
                target = CallByName(target, member, CallType.Get)
            Next
            CallByName(target, names.Last, CallType.Let, part.Substring(part.IndexOf("="c) + 1))
        Next
        Return s
    End Function

    ''' <summary>
    ''' The shape as a line of the plot file, with its place, its size and every format it carries.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim text As String = String.Format(Globalization.CultureInfo.InvariantCulture,
            "{0}|{1}|Left={2}|Top={3}|Width={4}|Height={5}|Selected={6}", Type, Name, Left, Top, Width, Height, Selected)
        For Each formatName In {"Line", "Fill", "Symbol", "Font"}
            Dim value As Object = CallByName(Me, formatName, CallType.Get)
            If value Is Nothing Then Continue For
            For Each p In value.GetType.GetProperties
                text &= "|" & formatName & "." & p.Name & "=" & Convert.ToString(p.GetValue(value), Globalization.CultureInfo.InvariantCulture)
            Next
        Next
        Return text
    End Function
End Class

''' <summary>
''' The shapes of a page. The Add… calls put a new shape on the page at the place given.
''' </summary>
Public Class Shapes
    Inherits List(Of Shape)

    Private Function Put(s As Shape, left As Double, top As Double) As Shape
        s.Left = left
        s.Top = top
        Add(s)
        Return s
    End Function

    Public Function AddText(x As Double, y As Double, text As String) As IText
        Return Put(New Shape(SrfShapeType.srfShapeText, text), x, y)
    End Function

    ''' <summary>
    ''' Takes x1, y1, x2, y2, …; the shape's box is the one around those points.
    ''' </summary>
    Public Function AddPolyLine(vertices() As Double) As IPolyline
        Dim xs = vertices.Where(Function(v, i) i Mod 2 = 0), ys = vertices.Where(Function(v, i) i Mod 2 = 1)
        Dim s = Put(New Shape(SrfShapeType.srfShapePolyline, ""), xs.Min, ys.Max)
        s.Width = xs.Max - xs.Min
        s.Height = ys.Max - ys.Min
        Return s
    End Function

    Public Function AddRectangle(left As Double, top As Double, right As Double, bottom As Double,
                                 xRadius As Double, yRadius As Double) As IRectangle
        Dim s = Put(New Shape(SrfShapeType.srfShapeRectangle, ""), left, top)
        s.Width = right - left
        s.Height = top - bottom
        Return s
    End Function

    Public Function AddSymbol(x As Double, y As Double) As ISymbol
        Return Put(New Shape(SrfShapeType.srfShapeSymbol, ""), x, y)
    End Function
End Class

Public Interface IPlotDocument
    ReadOnly Property Shapes As Shapes
    ReadOnly Property Selection As List(Of Shape)
    Function Import(fileName As String, options As String) As IShape
End Interface

Public Interface IPlotWindow
    Property AutoRedraw As Boolean
    Sub Redraw()
End Interface

Public Class PlotDocument
    Implements IPlotDocument

    Public ReadOnly Property Shapes As New Shapes Implements IPlotDocument.Shapes

    ''' <summary>
    ''' Reads a plot file, one shape a line; a line that starts with white space is an overlay of
    ''' the map frame above it.
    ''' </summary>
    Public Sub New(path As String)
        For Each line In IO.File.ReadAllLines(path).Where(Function(l) l.Trim <> "")
            If Char.IsWhiteSpace(line(0)) Then
                Shapes.Last.Overlays.Add(Shape.Parse(line))
            Else
                Shapes.Add(Shape.Parse(line))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The shapes selected at the moment of the call, as a copy.
    ''' </summary>
    Public ReadOnly Property Selection As List(Of Shape) Implements IPlotDocument.Selection
        Get
            Return Shapes.Where(Function(s) s.Selected).ToList
        End Get
    End Property

    ''' <summary>
    ''' Puts an image of the file on the page; throws when the file is not there.
    ''' </summary>
    Public Function Import(fileName As String, options As String) As IShape Implements IPlotDocument.Import
        If Not IO.File.Exists(fileName) Then Throw New IO.FileNotFoundException("Cannot import", fileName)
        Dim s As New Shape(SrfShapeType.srfShapeImage, IO.Path.GetFileName(fileName.Replace("\", "/"))) With {.Width = 1, .Height = 1}
        Shapes.Add(s)
        Return s
    End Function
End Class

Public Class PlotWindow
    Implements IPlotWindow

    Private ReadOnly _document As PlotDocument

    Public Sub New(document As PlotDocument)
        _document = document
    End Sub

    Public Property AutoRedraw As Boolean = True Implements IPlotWindow.AutoRedraw

    ''' <summary>
    ''' Prints every shape on the page to standard output in the plot file's form.
    ''' </summary>
    Public Sub Redraw() Implements IPlotWindow.Redraw
        For Each s In _document.Shapes
            Console.WriteLine(s)
            For Each overlay In s.Overlays
                Console.WriteLine("  " & overlay.ToString)
            Next
        Next
    End Sub
End Class

''' <summary>
''' Surfer itself. It opens the plot that SURFER_PLOT names; with no such setting no plot is open.
''' </summary>
<Runtime.InteropServices.ProgId("Surfer.Application")>
Public Class Application
    Public ReadOnly Property ActiveDocument As IPlotDocument
    Public ReadOnly Property ActiveWindow As IPlotWindow

    Public Sub New()
        Dim plot As String = Environment.GetEnvironmentVariable("SURFER_PLOT")
        If String.IsNullOrEmpty(plot) Then Return
        Dim document As New PlotDocument(plot)
        ActiveDocument = document
        ActiveWindow = New PlotWindow(document)
    End Sub
End Class
