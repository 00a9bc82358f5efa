' A small working replacement for the exchanger data model: the parts of one shell-and-tube exchanger that the
' tube layout control, the drawing stand-in and the data editor read and edit, kept in memory and written to and
' read back from XML. Lengths are kept in metres, the host's base unit set; collections are 1-based.

Public Class clsGlobal
End Class

Public Class ExchangerPackage
    Public Enum Editable
        NonReadOnly
        [ReadOnly]
    End Enum

    Public Enum NozzleUseType
        Tube
        Shell
    End Enum

    Public Enum ShroudType
        [Single]
        Multiple
    End Enum
End Class

Public Class Exchanger
    Public ReadOnly Property TubeBundle As New TubeBundle
    Public ReadOnly Property HXShell As New HXShell

    ''' <summary>Sets every value back to its default; removeParts also removes every part.</summary>
    Public Sub Reset(removeParts As Boolean)
        PartValue.Reset(TubeBundle, removeParts)
        PartValue.Reset(HXShell, removeParts)
    End Sub

    ''' <summary>The tube bundle and the shell, with all their parts and values, as XML.</summary>
    Public Function MakeXMLContent(doc As XmlDocument) As XmlDocumentFragment
        Dim fragment As XmlDocumentFragment = doc.CreateDocumentFragment()
        fragment.AppendChild(PartValue.MakeElement(doc, "TubeBundle", TubeBundle))
        fragment.AppendChild(PartValue.MakeElement(doc, "HXShell", HXShell))
        Return fragment
    End Function

    ''' <summary>Reads an "Exchanger" element that holds what MakeXMLContent wrote, adding its parts.</summary>
    Public Sub LoadXML(element As XmlElement)
        PartValue.Load(TubeBundle, element("TubeBundle"))
        PartValue.Load(HXShell, element("HXShell"))
    End Sub

    ''' <summary>
    ''' The collection that holds the parts of a tube layout category, named as the drawing and the data editor name
    ''' their categories (impingement plates: those of the first tube-side nozzle); Nothing where the model keeps none.
    ''' </summary>
    Public Function Parts(category As String) As IPartList
        Select Case category
            Case "Baffles"
                Return TubeBundle.BaffleSupportPlate
            Case "TieRods"
                Return TubeBundle.TieRod
            Case "SealingStrips"
                Return TubeBundle.SStripPeripheral
            Case "PPLaneSStrips"
                Return TubeBundle.SStripCentral
            Case "BundleRunners"
                Return TubeBundle.BundleRunner
            Case "LongitudinalBaffle"
                Return TubeBundle.LongitudinalBaffle
            Case "Shroud"
                Return TubeBundle.Shroud
            Case "Nozzle"
                Return HXShell.Nozzle
            Case "ImpingementPlate"
                For i As Integer = 1 To HXShell.Nozzle.Count
                    If HXShell.Nozzle(i).NozzleUse.useTypeValue = ExchangerPackage.NozzleUseType.Tube Then
                        Return HXShell.Nozzle(i).ImpingementPlate
                    End If
                Next
        End Select
        Return Nothing
    End Function
End Class

Public Class TubeBundle
    Public ReadOnly Property userEditable As New Setting(Of ExchangerPackage.Editable)
    Public ReadOnly Property TieRod As New PartList(Of PositionedPart)
    Public ReadOnly Property SStripPeripheral As New PartList(Of PositionedPart)
    Public ReadOnly Property BundleRunner As New PartList(Of PositionedPart)
    Public ReadOnly Property LongitudinalBaffle As New PartList(Of LongitudinalBaffle)
    Public ReadOnly Property SStripCentral As New PartList(Of PositionedPart)
    Public ReadOnly Property Shroud As New PartList(Of Shroud)
    Public ReadOnly Property BaffleSupportPlate As New PartList(Of Baffle)

    ''' <summary>The model's schema for the bundle (a function, so that it is not taken for a value of the bundle).</summary>
    Public Function Template() As BundleTemplate
        Return BundleTemplate.Bundle
    End Function
End Class

Public Class HXShell
    Public ReadOnly Property Nozzle As New Nozzles
End Class

''' <summary>How many parts of a group a tube bundle may hold.</summary>
Public Class BundleTemplate
    Friend Shared ReadOnly Bundle As New BundleTemplate()

    Private ReadOnly mGroups As New Dictionary(Of String, GroupRef) From {
        {"TieRod", New GroupRef(0, 24)},
        {"SStripPeripheral", New GroupRef(0, 20)},
        {"BundleRunner", New GroupRef(0, 8)},
        {"LongitudinalBaffle", New GroupRef(0, 1)},
        {"SStripCentral", New GroupRef(0, 10)}}

    Public ReadOnly Property GroupRefs(name As String) As GroupRef
        Get
            Return mGroups(name)
        End Get
    End Property
End Class

Public Class GroupRef
    Public Sub New(lowCountLimit As Integer, highCountLimit As Integer)
        Me.LowCountLimit = lowCountLimit
        Me.HighCountLimit = highCountLimit
    End Sub

    Public ReadOnly Property LowCountLimit As Integer
    Public ReadOnly Property HighCountLimit As Integer
End Class

''' <summary>A part that the nudge arrows move: tie rod, sealing strip, bundle runner, impingement plate, shroud centre.</summary>
Public Class PositionedPart
    Public Property X As Double
    Public Property Y As Double
End Class

Public Class Baffle
    Public Property TopRHDistanceValue As Double
    Public Property BottomLHDistanceValue As Double
End Class

Public Class LongitudinalBaffle
End Class

Public Class Shroud
    Public ReadOnly Property ShroudType As New Setting(Of ExchangerPackage.ShroudType)
    Public ReadOnly Property internalDiameter As New Setting(Of Double)
    Public ReadOnly Property CentrePosition As New PartList(Of PositionedPart)
End Class

Public Class Nozzle
    Public ReadOnly Property NozzleUse As New NozzleUse
    Public ReadOnly Property ImpingementPlate As New _ImpingementPlates
End Class

Public Class NozzleUse
    Public Property useTypeValue As ExchangerPackage.NozzleUseType
End Class

''' <summary>One value of a part, read as .Value.</summary>
Public Class Setting(Of T)
    Public Property Value As T
End Class

Public Class Nozzles
    Inherits PartList(Of Nozzle)
End Class

Public Class _ImpingementPlates
    Inherits PartList(Of PositionedPart)
End Class

''' <summary>A collection of parts as the drawing and the editor reach it: 1-based, and able to take and lose a part.</summary>
Public Interface IPartList
    ReadOnly Property Count As Integer
    Function Part(index As Integer) As Object
    Function Add() As Object
    Sub Remove(index As Integer)
    Sub Clear()
End Interface

Public Class PartList(Of T As New)
    Implements IPartList

    Private ReadOnly mParts As New List(Of T)

    Public ReadOnly Property Count As Integer Implements IPartList.Count
        Get
            Return mParts.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As T
        Get
            Return mParts(index - 1)
        End Get
    End Property

    Public Function Part(index As Integer) As Object Implements IPartList.Part
        Return Item(index)
    End Function

    Public Function Add() As Object Implements IPartList.Add
        Dim newPart As New T()
        mParts.Add(newPart)
        Return newPart
    End Function

    Public Sub Remove(index As Integer) Implements IPartList.Remove
        mParts.RemoveAt(index - 1)
    End Sub

    Public Sub Clear() Implements IPartList.Clear
        mParts.Clear()
    End Sub
End Class

''' <summary>
''' One value that a part keeps: a Double property (a length) or an enum property (a choice), of the part itself or
''' of an object it holds, named after that object (the shroud's Shroud.ShroudType.Value is its value "ShroudType").
''' The XML and the data editor both find a part's values here, and its collections of parts beside them.
''' </summary>
Public Class PartValue
    Private ReadOnly mOwner As Object
    Private ReadOnly mProperty As PropertyInfo

    Private Sub New(name As String, owner As Object, valueProperty As PropertyInfo)
        Me.Name = name
        mOwner = owner
        mProperty = valueProperty
    End Sub

    Public ReadOnly Property Name As String

    Public ReadOnly Property IsLength As Boolean
        Get
            Return mProperty.PropertyType Is GetType(Double)
        End Get
    End Property

    Public Property Value As Double
        Get
            Return Convert.ToDouble(mProperty.GetValue(mOwner))
        End Get
        Set(value As Double)
            mProperty.SetValue(mOwner, If(IsLength, value, [Enum].ToObject(mProperty.PropertyType, CInt(value))))
        End Set
    End Property

    Public Shared Function All(part As Object) As List(Of PartValue)
        Dim values As New List(Of PartValue)
        For Each partProperty As PropertyInfo In part.GetType().GetProperties()
            If IsValue(partProperty) Then
                values.Add(New PartValue(partProperty.Name, part, partProperty))
            ElseIf Not GetType(IPartList).IsAssignableFrom(partProperty.PropertyType) Then
                Dim holder As Object = partProperty.GetValue(part)
                For Each holderProperty As PropertyInfo In holder.GetType().GetProperties().Where(AddressOf IsValue)
                    values.Add(New PartValue(partProperty.Name, holder, holderProperty))
                Next
            End If
        Next
        Return values
    End Function

    Private Shared Function IsValue(candidate As PropertyInfo) As Boolean
        Return candidate.PropertyType Is GetType(Double) OrElse candidate.PropertyType.IsEnum
    End Function

    Private Shared Function Groups(part As Object) As IEnumerable(Of KeyValuePair(Of String, IPartList))
        Return From partProperty In part.GetType().GetProperties()
               Where GetType(IPartList).IsAssignableFrom(partProperty.PropertyType)
               Select New KeyValuePair(Of String, IPartList)(partProperty.Name, CType(partProperty.GetValue(part), IPartList))
    End Function

    Friend Shared Function MakeElement(doc As XmlDocument, name As String, part As Object) As XmlElement
        Dim element As XmlElement = doc.CreateElement(name)
        For Each partValue As PartValue In All(part)
            element.SetAttribute(partValue.Name, partValue.Value.ToString("R", CultureInfo.InvariantCulture))
        Next
        For Each group In Groups(part)
            For i As Integer = 1 To group.Value.Count
                element.AppendChild(MakeElement(doc, group.Key, group.Value.Part(i)))
            Next
        Next
        Return element
    End Function

    Friend Shared Sub Load(part As Object, element As XmlElement)
        For Each partValue As PartValue In All(part)
            If element.HasAttribute(partValue.Name) Then
                partValue.Value = Double.Parse(element.GetAttribute(partValue.Name), CultureInfo.InvariantCulture)
            End If
        Next
        For Each group In Groups(part)
            For Each child As XmlElement In element.SelectNodes(group.Key)
                Load(group.Value.Add(), child)
            Next
        Next
    End Sub

    Friend Shared Sub Reset(part As Object, removeParts As Boolean)
        For Each partValue As PartValue In All(part)
            partValue.Value = 0
        Next
        For Each group In Groups(part)
            If removeParts Then
                group.Value.Clear()
            Else
                For i As Integer = 1 To group.Value.Count
                    Reset(group.Value.Part(i), False)
                Next
            End If
        Next
    End Sub
End Class
