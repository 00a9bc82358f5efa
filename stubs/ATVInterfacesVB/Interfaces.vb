' Stand-in for the host program's interface assembly: the types through which the host hands its
' application, units, data and zoom to a drawing control. Written from the control's calls.

''' <summary>The host application, as the control sees it.</summary>
Public Interface IATVApp
    Event RunStarted()
    ReadOnly Property ATVService As IATVService
    ''' <summary>The unit set the user works in, 1-based.</summary>
    ReadOnly Property UomSet As Integer
    ReadOnly Property Name As String
    ReadOnly Property Language As String
    ''' <summary>The host's objects: Count, and Item(name) (Nothing for an unknown name), whose Value has GetProperty(name).</summary>
    ReadOnly Property Objects As Object
    ReadOnly Property Scalars(name As String) As IATVScalar
    ReadOnly Property ResultScalars(name As String) As IATVScalar
    ReadOnly Property Arrays(name As String) As IATVArray
    ReadOnly Property ResultArrays(name As String) As IATVArray
    Function GetScalar(name As String) As IATVScalar
    ''' <summary>The calculation engine, with TubeLayout.RootGroup and TubeLayout.ForceCopyToCommonBlock(); may be Nothing.</summary>
    ReadOnly Property Engine As Object
    ReadOnly Property EnableExcel As Boolean
    Sub CheckData()
End Interface

Public Interface IATVService
    ''' <summary>The units of a kind of quantity ("Length", "LengthShort"); Nothing for an unknown kind.</summary>
    Function GetUom(kind As String) As IATVUOMCls
    ReadOnly Property StartUpMode As Integer
    Function GetCaption(application As String, name As String, language As String, Optional fullCaption As Boolean = False) As String
    ReadOnly Property Language As String
    ''' <summary>The list of choices of a value type; Nothing when there is none.</summary>
    Function GetList(valueType As String, language As String) As IATVList
    ''' <summary>The install folder, ending in a separator.</summary>
    Function GetPath() As String
    Property ActiveControl As Object
    Sub DisplayHtmlHelpLink(contextId As String)
End Interface

Public Interface IATVUOMCls
    ''' <summary>The unit index of a unit set (0-based).</summary>
    Function DefaultUOM(setIndex As Integer) As Integer
    Function ConvertUnit(x As Double, fromIndex As Integer, toIndex As Integer) As Double
    Function GetUOMIndex(unitText As String) As Integer
    Function GetUomString(index As Integer) As String
End Interface

Public Interface IATVScalar
    ReadOnly Property Name As String
    ReadOnly Property szValue As String
    ReadOnly Property szValuePureSI As String
    ReadOnly Property Uom As IATVUOMCls
    ReadOnly Property VType As String
    ReadOnly Property Text As String
    ''' <summary>The value, in the given unit; "" for the value as it is kept.</summary>
    Property Value(Optional unit As String = "") As Object
End Interface

Public Interface IATVArray
    ReadOnly Property Name As String
    ''' <summary>The values, 1-based.</summary>
    ReadOnly Property szValues(index As Integer) As String
    Function GetSize() As Integer
    Function GetNonEmptySize() As Integer
End Interface

Public Interface IATVList
    ''' <summary>The index of a value in the list; -30000 when it is not there.</summary>
    Function GetListIndex(text As String) As Integer
    ''' <summary>The entry at an index, with its text as Item.</summary>
    ReadOnly Property Items(index As Integer) As Object
End Interface

Public Class CIntlSafeConversion
    ''' <summary>Reads a number the same way whatever the culture.</summary>
    Public Shared Function CIntlSafeDbl(text As String) As Double
        Return Double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function
End Class

Public Interface IShellZoomable
    ReadOnly Property SupportsZoom As Boolean
    Sub Zoom(oldValue As Double, newValue As Double)
    Sub ZoomToFit()
    ReadOnly Property CurrentZoomFactor As Double
End Interface

Public Class ShellZoomChangedEventArgs
    Inherits EventArgs

    Public Sub New(zoomToSet As Double)
        Me.ZoomToSet = zoomToSet
    End Sub

    Public ReadOnly Property ZoomToSet As Double
End Class
