' Part of the host stand-in (see HostApplication.vb): the service, units, scalars, arrays and lists it hands out.
' A case has one language, and its captions are both the short and the full ones; help is not rebuilt.

Public Class HostService
    Implements IATVService

    Private ReadOnly mLength As New LengthUnits()
    Private ReadOnly mCaptions As New Dictionary(Of String, String)
    Private ReadOnly mLists As New Dictionary(Of String, IATVList)

    Friend Sub New(root As XmlElement)
        StartUpMode = CInt(root.GetAttribute("StartUpMode"))
        Language = root.GetAttribute("Language")
        ' Captions of the case's values, and of other applications' values (elements named Caption)
        For Each element As XmlElement In root.SelectNodes("*[@Caption]")
            Dim application As String = If(element.HasAttribute("Application"), element.GetAttribute("Application"), root.GetAttribute("Application"))
            mCaptions(application & "|" & element.GetAttribute("Name")) = element.GetAttribute("Caption")
        Next
        For Each element As XmlElement In root.SelectNodes("List")
            mLists(element.GetAttribute("Name")) = New HostList(element)
        Next
    End Sub

    Public ReadOnly Property StartUpMode As Integer Implements IATVService.StartUpMode
    Public ReadOnly Property Language As String Implements IATVService.Language
    Public Property ActiveControl As Object Implements IATVService.ActiveControl

    Public Function GetUom(kind As String) As IATVUOMCls Implements IATVService.GetUom
        Return If(kind = "Length" OrElse kind = "LengthShort", mLength, Nothing)
    End Function

    Public Function GetCaption(application As String, name As String, language As String, Optional fullCaption As Boolean = False) As String Implements IATVService.GetCaption
        Return If(HostApplication.Find(mCaptions, application & "|" & name), "")
    End Function

    Public Function GetList(valueType As String, language As String) As IATVList Implements IATVService.GetList
        Return HostApplication.Find(mLists, valueType)
    End Function

    ''' <summary>The folder of the running program.</summary>
    Public Function GetPath() As String Implements IATVService.GetPath
        Return AppDomain.CurrentDomain.BaseDirectory
    End Function

    ''' <summary>Does nothing: the host's help is not rebuilt.</summary>
    Public Sub DisplayHtmlHelpLink(contextId As String) Implements IATVService.DisplayHtmlHelpLink
    End Sub
End Class

''' <summary>Lengths: in, mm, ft, cm and m, by 1-based index.</summary>
Public Class LengthUnits
    Implements IATVUOMCls

    Private Shared ReadOnly Names As String() = {"", "in", "mm", "ft", "cm", "m"}
    Private Shared ReadOnly Metres As Double() = {0, 0.0254, 0.001, 0.3048, 0.01, 1}
    ' The unit of each unit set, by 0-based set: US sets in inches, the others in millimetres; set 9 is the
    ' base set, in metres, in which the exchanger's values are kept.
    Private Shared ReadOnly SetUnits As Integer() = {1, 2, 2, 1, 2, 2, 1, 2, 2, 5}

    Public Function DefaultUOM(setIndex As Integer) As Integer Implements IATVUOMCls.DefaultUOM
        Return SetUnits(setIndex)
    End Function

    Public Function ConvertUnit(x As Double, fromIndex As Integer, toIndex As Integer) As Double Implements IATVUOMCls.ConvertUnit
        Return x * Metres(fromIndex) / Metres(toIndex)
    End Function

    Public Function GetUOMIndex(unitText As String) As Integer Implements IATVUOMCls.GetUOMIndex
        Return Array.IndexOf(Names, unitText)
    End Function

    Public Function GetUomString(index As Integer) As String Implements IATVUOMCls.GetUomString
        Return Names(index)
    End Function
End Class

''' <summary>A scalar of the case: a length is kept in metres and shown in the unit set's unit; it may be empty.</summary>
Public Class HostScalar
    Implements IATVScalar

    Private ReadOnly mApp As IATVApp
    Private mValue As String

    Friend Sub New(app As IATVApp, element As XmlElement)
        mApp = app
        Name = element.GetAttribute("Name")
        mValue = element.GetAttribute("Value")
        VType = element.GetAttribute("List")
        Uom = app.ATVService.GetUom(element.GetAttribute("Uom"))
    End Sub

    Public ReadOnly Property Name As String Implements IATVScalar.Name
    Public ReadOnly Property VType As String Implements IATVScalar.VType
    Public ReadOnly Property Uom As IATVUOMCls Implements IATVScalar.Uom

    Public ReadOnly Property Text As String Implements IATVScalar.Text
        Get
            Return mValue
        End Get
    End Property

    Public ReadOnly Property szValuePureSI As String Implements IATVScalar.szValuePureSI
        Get
            Return mValue
        End Get
    End Property

    Public ReadOnly Property szValue As String Implements IATVScalar.szValue
        Get
            If Uom Is Nothing OrElse mValue = "" Then Return mValue
            Return Value(Uom.GetUomString(Uom.DefaultUOM(mApp.UomSet - 1))).ToString()
        End Get
    End Property

    Public Property Value(Optional unit As String = "") As Object Implements IATVScalar.Value
        Get
            If unit = "" Then Return mValue
            Return Uom.ConvertUnit(CIntlSafeConversion.CIntlSafeDbl(mValue), Uom.DefaultUOM(9), Uom.GetUOMIndex(unit))
        End Get
        Set(value As Object)
            If unit <> "" Then value = Uom.ConvertUnit(CDbl(value), Uom.GetUOMIndex(unit), Uom.DefaultUOM(9))
            mValue = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property
End Class

''' <summary>An array of the case, 1-based; empty past its last value.</summary>
Public Class HostArray
    Implements IATVArray

    Private ReadOnly mValues As New List(Of String) From {""}

    Friend Sub New(element As XmlElement)
        Name = element.GetAttribute("Name")
        For Each child As XmlElement In element.SelectNodes("Value")
            mValues.Add(child.InnerText)
        Next
    End Sub

    Public ReadOnly Property Name As String Implements IATVArray.Name

    Public ReadOnly Property szValues(index As Integer) As String Implements IATVArray.szValues
        Get
            Return If(index < mValues.Count, mValues(index), "")
        End Get
    End Property

    Public Function GetSize() As Integer Implements IATVArray.GetSize
        Return mValues.Count - 1
    End Function

    Public Function GetNonEmptySize() As Integer Implements IATVArray.GetNonEmptySize
        Return mValues.Where(Function(text) text <> "").Count()
    End Function
End Class

''' <summary>The choices of a value type: each a value and its text.</summary>
Public Class HostList
    Implements IATVList

    Private ReadOnly mEntries As New List(Of ListEntry)

    Friend Sub New(element As XmlElement)
        For Each child As XmlElement In element.SelectNodes("Entry")
            mEntries.Add(New ListEntry With {.Value = child.GetAttribute("Value"), .Item = child.InnerText})
        Next
    End Sub

    Public Function GetListIndex(text As String) As Integer Implements IATVList.GetListIndex
        Dim index As Integer = mEntries.FindIndex(Function(entry) entry.Value = text)
        Return If(index < 0, -30000, index)
    End Function

    Public ReadOnly Property Items(index As Integer) As Object Implements IATVList.Items
        Get
            Return mEntries(index)
        End Get
    End Property
End Class

Public Class ListEntry
    Public Property Value As String
    Public Property Item As String
End Class
