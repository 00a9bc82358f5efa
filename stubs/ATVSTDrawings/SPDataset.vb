' Part of the drawing stand-in (see STDrawings.vb): the data the control hands the drawing besides the exchanger.

Public Class SPDataset
    Private ReadOnly mComponents As New Dictionary(Of String, SPComponent)
    Private ReadOnly mComponentTypes As New Dictionary(Of (STDrawings.TubeLayoutCategory, Integer), SPComponentType)

    Public Property ExchangerUnits As String
    Public ReadOnly Property TLGeometryData As New TLGeoTableData

    Public ReadOnly Property Component(name As String) As SPComponent
        Get
            If Not mComponents.ContainsKey(name) Then
                mComponents(name) = New SPComponent()
            End If
            Return mComponents(name)
        End Get
    End Property

    ''' <summary>A part of the drawing, by category and 1-based number in its collection.</summary>
    Public ReadOnly Property ComponentType(category As STDrawings.TubeLayoutCategory, index As Integer) As SPComponentType
        Get
            If Not mComponentTypes.ContainsKey((category, index)) Then
                mComponentTypes((category, index)) = New SPComponentType()
            End If
            Return mComponentTypes((category, index))
        End Get
    End Property

    ''' <summary>Takes the highlight off every part of a category, or off every part when none is given.</summary>
    Friend Sub ClearHighlights(Optional category As STDrawings.TubeLayoutCategory? = Nothing)
        For Each entry In mComponentTypes
            If Not category.HasValue OrElse entry.Key.Item1 = category.Value Then
                entry.Value.Highlight = False
            End If
        Next
    End Sub
End Class

Public Class SPComponent
    Public Property ComponentName As String
    Public ReadOnly Property GeneralDataProperties As New GeneralDataProperties
    Public ReadOnly Property TubeProperties As New TubeProperties
End Class

Public Class GeneralDataProperties
    Public Property ClientProgram As String
    Public Property Specifications1 As String
    Public Property Specifications2 As String
    Public Property Specifications3 As String
    Public Property Customer As String
    Public Property PONumber As String
    Public Property ProjectReference As String
    Public Property ProjectLocation As String
    Public Property ItemNumber As String
    Public Property Notes As String()
End Class

Public Class TubeProperties
    Public Property TubeLength As Double
End Class

Public Class SPComponentType
    Public Property Highlight As Boolean
End Class

Public Class TLGeoTableData
    Inherits List(Of TLGeoTableDatum)

    Public Sub AddDatum(datum As TLGeoTableDatum)
        Add(datum)
    End Sub
End Class

Public Class TLGeoTableDatum
    Public Property Description As String = ""
    Public Property DatumValue As String = ""
    Public Property IsUnitConversionNeeded As Boolean
End Class

Public Class ExcelEnabledEventArgs
    Inherits EventArgs

    Public Property Enabled As Boolean
End Class

Public Class TubeLayoutComponentHighLightedEventArgs
    Inherits EventArgs

    Public Sub New(index As Integer, category As STDrawings.TubeLayoutCategory, state As Boolean)
        iIndex = index
        sTubeLayoutCategory = category
        bState = state
    End Sub

    Public ReadOnly Property iIndex As Integer
    Public ReadOnly Property sTubeLayoutCategory As STDrawings.TubeLayoutCategory
    Public ReadOnly Property bState As Boolean
End Class
