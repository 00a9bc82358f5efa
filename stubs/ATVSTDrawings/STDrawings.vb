' A plain stand-in for the drawing control that renders the tube layout: the renderer is not rebuilt here. It draws
' a plain picture, a line of text a row: the titles and general data, the geometry table, and a line for each part of
' the exchanger, which a click highlights. It lays out no tubes, so TubeCount is 0; PrintToDeviceContext, which is
' handed a Win32 printer handle that WPF cannot draw into, does nothing.

Public Class STDrawings
    Inherits UserControl
    Implements IShellZoomable

    ''' <summary>The categories of parts, numbered as the control's category list.</summary>
    Public Enum TubeLayoutCategory
        Baffles
        TubeLines
        TieRods
        SealingStrips
        PPLaneSStrips
        PluggedTubes
        VibrationTubes
        BundleLimits
        PassLayout
        Nozzle
        ImpingementPlate
        ImpingementRodLine
        LongitudinalBaffle
        BundleRunners
        Shroud
    End Enum

    Public Enum eSPDisplayType
        Normal
        Custom = 3
    End Enum

    Public Enum eDrawingType
        PNG
        BMP
        JPEG
        GIF
        TIFF
        HDPhoto
        DXF
    End Enum

    Public Event ShellZoomChanged(sender As Object, e As ShellZoomChangedEventArgs)
    Public Event Change(sender As Object, e As EventArgs)
    Public Event ExcelEnabled(sender As Object, e As ExcelEnabledEventArgs)
    Public Event TubeLayoutComponentHighLighted(sender As Object, e As TubeLayoutComponentHighLightedEventArgs)

    Private ReadOnly mFrame As New Border With {.BorderBrush = Brushes.Black, .Background = Brushes.White}
    Private ReadOnly mScale As New ScaleTransform()
    Private mExcelEnabled As Boolean
    Private mTubeLayoutDataChanged As Boolean

    Public Sub New()
        Diagram.LayoutTransform = mScale
        mFrame.Child = New ScrollViewer With {.Content = Diagram, .HorizontalScrollBarVisibility = ScrollBarVisibility.Auto}
        Content = mFrame
    End Sub

    Public Property DrawTubesAsCircles As Boolean = True
    Public Property DrawTubesAsCrosses As Boolean
    Public Property DrawTubesAsCirclesAndCrosses As Boolean
    Public Property DrawBorder As Boolean = True
    Public Property DrawDimensions As Boolean = True
    Public Property DisplayTubeLayoutTitles As Boolean = True
    Public Property DisplayTubeDetails As Boolean = True
    Public Property DrawExchangerOnly As Boolean
    Public Property DrawEndViewsOnly As Boolean
    Public Property DisplayGeometryTable As Boolean = True
    Public Property DisplayDesignSpecBlock As Boolean = True
    Public Property DataSource As New SPDataset()
    Public Property DBSys2Exchanger As Exchanger
    Public Property DisplayType As eSPDisplayType
    Public ReadOnly Property Diagram As New DiagramSurface()

    ''' <summary>Set True by the control when the exchanger changed under the drawing: raises Change, as AddPart and DeletePart do.</summary>
    Public Property TubeLayoutDataChanged As Boolean
        Get
            Return mTubeLayoutDataChanged
        End Get
        Set(value As Boolean)
            mTubeLayoutDataChanged = value
            If value Then RaiseEvent Change(Me, EventArgs.Empty)
        End Set
    End Property

    Public ReadOnly Property TubeCount As Short
        Get
            Return 0
        End Get
    End Property

    ''' <summary>Non-zero once a picture is drawn: the number of its lines.</summary>
    Public ReadOnly Property hMf As Integer
        Get
            Return Diagram.Children.Count
        End Get
    End Property

    ''' <summary>The picture's height / width.</summary>
    Public ReadOnly Property PreferredAspectRatio As Double
        Get
            Dim picture As Size = PictureSize()
            Return If(picture.Width > 0 AndAlso picture.Height > 0, picture.Height / picture.Width, 1)
        End Get
    End Property

    ''' <summary>Forgets the highlights.</summary>
    Public Sub Initialize()
        DataSource.ClearHighlights()
    End Sub

    Public Sub DeselectAllHighlightedComponents(category As TubeLayoutCategory)
        DataSource.ClearHighlights(category)
        Display()
    End Sub

    Public Function Display() As Integer
        Dim excel As New ExcelEnabledEventArgs()
        RaiseEvent ExcelEnabled(Me, excel)
        mExcelEnabled = excel.Enabled

        Diagram.Cls()
        mFrame.BorderThickness = New Thickness(If(DrawBorder, 1, 0))
        If DisplayTubeLayoutTitles Then
            AddLine("Tube Layout").FontWeight = FontWeights.Bold
            With DataSource.Component("General Data").GeneralDataProperties
                For Each text As String In {.ClientProgram, .Customer, .PONumber, .ProjectReference, .ProjectLocation, .ItemNumber,
                                            .Specifications1, .Specifications2, .Specifications3}.Concat(If(.Notes, {}))
                    If Not String.IsNullOrEmpty(text) Then AddLine(text)
                Next
            End With
        End If
        If DisplayGeometryTable Then
            For Each datum As TLGeoTableDatum In DataSource.TLGeometryData
                AddLine(datum.Description & ": " & ShownValue(datum))
            Next
        End If
        If DBSys2Exchanger IsNot Nothing Then
            For Each category As TubeLayoutCategory In [Enum].GetValues(GetType(TubeLayoutCategory))
                Dim parts As IPartList = DBSys2Exchanger.Parts(category.ToString())
                For index As Integer = 1 To If(parts Is Nothing, 0, parts.Count)
                    AddPartLine(category, index)
                Next
            Next
        End If
        Return 0
    End Function

    ''' <summary>A datum's value as drawn: one the control marks IsUnitConversionNeeded is a length in metres, drawn in the
    ''' drawing's unit (ExchangerUnits "2": mm, else inches).</summary>
    Private Function ShownValue(datum As TLGeoTableDatum) As String
        Dim metres As Double
        If Not datum.IsUnitConversionNeeded OrElse Not Double.TryParse(datum.DatumValue, metres) Then Return datum.DatumValue
        Return (metres / If(DataSource.ExchangerUnits = "2", 0.001, 0.0254)).ToString("G10")
    End Function

    Private Function AddLine(text As String) As TextBlock
        Dim line As New TextBlock With {.Text = text}
        Diagram.Children.Add(line)
        Return line
    End Function

    ''' <summary>A part's line: marked when highlighted; a click toggles the highlight.</summary>
    Private Sub AddPartLine(category As TubeLayoutCategory, index As Integer)
        Dim part As SPComponentType = DataSource.ComponentType(category, index)
        Dim line As TextBlock = AddLine(If(part.Highlight, "* ", "") & category.ToString() & " " & index)
        If part.Highlight Then line.Background = SystemColors.HighlightBrush
        AddHandler line.MouseLeftButtonUp,
            Sub()
                part.Highlight = Not part.Highlight
                RaiseEvent TubeLayoutComponentHighLighted(Me, New TubeLayoutComponentHighLightedEventArgs(index, category, part.Highlight))
                Display()
            End Sub
    End Sub

    Public Sub AddPart(category As TubeLayoutCategory)
        Dim parts As IPartList = DBSys2Exchanger.Parts(category.ToString())
        If parts Is Nothing Then Return
        parts.Add()
        RaiseEvent Change(Me, EventArgs.Empty)
    End Sub

    Public Sub DeletePart(category As TubeLayoutCategory, index As Integer)
        DBSys2Exchanger.Parts(category.ToString()).Remove(index)
        RaiseEvent Change(Me, EventArgs.Empty)
    End Sub

#Region "Zoom"
    Public ReadOnly Property SupportsZoom As Boolean Implements IShellZoomable.SupportsZoom
        Get
            Return True
        End Get
    End Property

    Public Sub Zoom(oldValue As Double, newValue As Double) Implements IShellZoomable.Zoom
        mScale.ScaleX = newValue
        mScale.ScaleY = newValue
    End Sub

    Public Sub ZoomToFit() Implements IShellZoomable.ZoomToFit
        Dim picture As Size = PictureSize()
        Dim factor As Double = Math.Min(ActualWidth / picture.Width, ActualHeight / picture.Height)
        If Double.IsNaN(factor) OrElse Double.IsInfinity(factor) OrElse factor <= 0 Then factor = 1
        Zoom(GetCurrentZoomFactor(), factor)
        RaiseEvent ShellZoomChanged(Me, New ShellZoomChangedEventArgs(factor))
    End Sub

    Public ReadOnly Property CurrentZoomFactor As Double Implements IShellZoomable.CurrentZoomFactor
        Get
            Return GetCurrentZoomFactor()
        End Get
    End Property

    Public Function GetCurrentZoomFactor() As Double
        Return mScale.ScaleX
    End Function

    ''' <summary>The picture's size at zoom factor 1.</summary>
    Private Function PictureSize() As Size
        Diagram.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        Return New Size(Diagram.DesiredSize.Width / mScale.ScaleX, Diagram.DesiredSize.Height / mScale.ScaleY)
    End Function
#End Region

#Region "Output"
    ''' <summary>Writes the picture to a file: an image for the bitmap types, the lines as TEXT entities for DXF. 0 on success.</summary>
    Public Function SavePictureAs(drawingType As eDrawingType, fileName As String) As Integer
        If drawingType = eDrawingType.DXF Then
            Dim codes As New List(Of String) From {"0", "SECTION", "2", "ENTITIES"}
            Dim lines As List(Of String) = PictureLines()
            For i As Integer = 0 To lines.Count - 1
                codes.AddRange({"0", "TEXT", "8", "0", "10", "0", "20", (-4 * i).ToString(CultureInfo.InvariantCulture), "30", "0", "40", "2.5", "1", lines(i)})
            Next
            codes.AddRange({"0", "ENDSEC", "0", "EOF"})
            File.WriteAllLines(fileName, codes)
            Return 0
        End If

        Dim encoder As BitmapEncoder
        Select Case drawingType
            Case eDrawingType.BMP
                encoder = New BmpBitmapEncoder()
            Case eDrawingType.JPEG
                encoder = New JpegBitmapEncoder()
            Case eDrawingType.GIF
                encoder = New GifBitmapEncoder()
            Case eDrawingType.TIFF
                encoder = New TiffBitmapEncoder()
            Case eDrawingType.HDPhoto
                encoder = New WmpBitmapEncoder()
            Case Else
                encoder = New PngBitmapEncoder()
        End Select
        encoder.Frames.Add(BitmapFrame.Create(RenderPicture()))
        Using stream As FileStream = File.Create(fileName)
            encoder.Save(stream)
        End Using
        Return 0
    End Function

    ''' <summary>Puts the picture on the clipboard, and, where the host enables Excel, its lines as text.</summary>
    Public Sub Copy()
        Dim data As New DataObject()
        data.SetImage(RenderPicture())
        If mExcelEnabled Then data.SetText(String.Join(Environment.NewLine, PictureLines()))
        Clipboard.SetDataObject(data, True)
    End Sub

    Public Sub PrintPicture()
        Dim dialog As New PrintDialog()
        If dialog.ShowDialog() = True Then
            dialog.PrintVisual(Diagram, "Tube Layout")
        End If
    End Sub

    ''' <summary>Does nothing: see the note at the top of this file.</summary>
    Public Sub PrintToDeviceContext(hdc As Integer, left As Single, top As Single, width As Single, height As Single)
    End Sub

    Private Function PictureLines() As List(Of String)
        Return Diagram.Children.OfType(Of TextBlock)().Select(Function(line) line.Text).ToList()
    End Function

    ''' <summary>The picture as a bitmap on white, at zoom factor 1.</summary>
    Private Function RenderPicture() As BitmapSource
        Dim area As New Rect(New Point(), PictureSize())
        Dim visual As New DrawingVisual()
        Using context As DrawingContext = visual.RenderOpen()
            context.DrawRectangle(Brushes.White, Nothing, area)
            context.DrawRectangle(New VisualBrush(Diagram) With {.Stretch = Stretch.None, .AlignmentX = AlignmentX.Left, .AlignmentY = AlignmentY.Top}, Nothing, area)
        End Using
        Dim bitmap As New RenderTargetBitmap(Math.Max(1, CInt(Math.Ceiling(area.Width))), Math.Max(1, CInt(Math.Ceiling(area.Height))), 96, 96, PixelFormats.Pbgra32)
        bitmap.Render(visual)
        Return bitmap
    End Function
#End Region
End Class

''' <summary>The surface the picture is drawn on.</summary>
Public Class DiagramSurface
    Inherits StackPanel

    ''' <summary>Clears the picture.</summary>
    Public Sub Cls()
        Children.Clear()
    End Sub
End Class
