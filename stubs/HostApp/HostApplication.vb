' A plain stand-in for the host program's application object (the host program is not rebuilt). It opens a case
' file and hands out what the case holds: the application's name, unit set and language, its scalars, arrays and
' lists, the exchanger (read with Exchanger.LoadXML) and the older flat structure of the exchanger. Its calculation
' is not rebuilt either: CheckData and the engine's ForceCopyToCommonBlock do nothing; Run raises RunStarted.

Public Class HostApplication
    Implements IATVApp

    Public Event RunStarted() Implements IATVApp.RunStarted

    Private ReadOnly mService As HostService
    Private ReadOnly mObjects As New AppObjects()
    Private ReadOnly mScalars As New Dictionary(Of String, IATVScalar)
    Private ReadOnly mResultScalars As New Dictionary(Of String, IATVScalar)
    Private ReadOnly mArrays As New Dictionary(Of String, IATVArray)
    Private ReadOnly mResultArrays As New Dictionary(Of String, IATVArray)

    Public Sub New(caseFile As String)
        Dim doc As New XmlDocument()
        doc.Load(caseFile)
        Dim root As XmlElement = doc.DocumentElement
        Name = root.GetAttribute("Application")
        Language = root.GetAttribute("Language")
        UomSet = CInt(root.GetAttribute("UomSet"))
        EnableExcel = CBool(root.GetAttribute("EnableExcel"))
        ObjectName = root.GetAttribute("ObjectName")
        mService = New HostService(root)

        For Each element As XmlElement In root.SelectNodes("Scalar|ResultScalar")
            Dim scalars As Dictionary(Of String, IATVScalar) = If(element.Name = "Scalar", mScalars, mResultScalars)
            scalars(element.GetAttribute("Name")) = New HostScalar(Me, element)
        Next
        For Each element As XmlElement In root.SelectNodes("Array|ResultArray")
            Dim arrays As Dictionary(Of String, IATVArray) = If(element.Name = "Array", mArrays, mResultArrays)
            arrays(element.GetAttribute("Name")) = New HostArray(element)
        Next

        Dim exchanger As New Exchanger()
        exchanger.LoadXML(root("Exchanger"))
        mObjects.Add(ObjectName, "DBS2Exchanger", exchanger)
        mObjects.Add("BEXStructure", "Exchanger", Fill(New BexExchanger(), root("BEXStructure")))
    End Sub

    ''' <summary>The name under which Objects holds the case's exchanger.</summary>
    Public ReadOnly Property ObjectName As String
    Public ReadOnly Property Name As String Implements IATVApp.Name
    Public ReadOnly Property Language As String Implements IATVApp.Language
    ''' <summary>The unit set the user works in, 1-based: the host changes it, then calls the control's SetUnit.</summary>
    Public Property UomSet As Integer Implements IATVApp.UomSet
    Public ReadOnly Property EnableExcel As Boolean Implements IATVApp.EnableExcel
    Public ReadOnly Property Engine As Object = New HostEngine() Implements IATVApp.Engine

    Public ReadOnly Property ATVService As IATVService Implements IATVApp.ATVService
        Get
            Return mService
        End Get
    End Property

    Public ReadOnly Property Objects As Object Implements IATVApp.Objects
        Get
            Return mObjects
        End Get
    End Property

    Public ReadOnly Property Scalars(name As String) As IATVScalar Implements IATVApp.Scalars
        Get
            Return Find(mScalars, name)
        End Get
    End Property

    Public ReadOnly Property ResultScalars(name As String) As IATVScalar Implements IATVApp.ResultScalars
        Get
            Return Find(mResultScalars, name)
        End Get
    End Property

    Public ReadOnly Property Arrays(name As String) As IATVArray Implements IATVApp.Arrays
        Get
            Return Find(mArrays, name)
        End Get
    End Property

    Public ReadOnly Property ResultArrays(name As String) As IATVArray Implements IATVApp.ResultArrays
        Get
            Return Find(mResultArrays, name)
        End Get
    End Property

    Public Function GetScalar(name As String) As IATVScalar Implements IATVApp.GetScalar
        Return Scalars(name)
    End Function

    ''' <summary>Does nothing: the host's checks of the input are not rebuilt.</summary>
    Public Sub CheckData() Implements IATVApp.CheckData
    End Sub

    ''' <summary>Starts a run, as the host does before it calculates.</summary>
    Public Sub Run()
        RaiseEvent RunStarted()
    End Sub

    Friend Shared Function Find(Of T)(items As Dictionary(Of String, T), name As String) As T
        Dim found As T = Nothing
        items.TryGetValue(name, found)
        Return found
    End Function

    ''' <summary>Fills an object's public fields from an element: a value from the attribute of its name, an object from
    ''' the child element of its name, an array from all such children.</summary>
    Private Shared Function Fill(target As Object, element As XmlElement) As Object
        If element Is Nothing Then Return target
        For Each field As Reflection.FieldInfo In target.GetType().GetFields()
            If field.FieldType.IsArray Then
                Dim children As XmlNodeList = element.SelectNodes(field.Name)
                Dim items As Array = Array.CreateInstance(field.FieldType.GetElementType(), children.Count)
                For i As Integer = 0 To children.Count - 1
                    items.SetValue(Fill(Activator.CreateInstance(field.FieldType.GetElementType()), children(i)), i)
                Next
                field.SetValue(target, items)
            ElseIf field.FieldType.IsClass AndAlso field.FieldType IsNot GetType(String) Then
                Fill(field.GetValue(target), element(field.Name))
            ElseIf element.HasAttribute(field.Name) Then
                field.SetValue(target, Convert.ChangeType(element.GetAttribute(field.Name), field.FieldType, CultureInfo.InvariantCulture))
            End If
        Next
        Return target
    End Function
End Class

''' <summary>The host's objects: Item(name) gives Nothing for an unknown name.</summary>
Public Class AppObjects
    Private ReadOnly mItems As New Dictionary(Of String, AppObject)

    Public ReadOnly Property Count As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(name As String) As AppObject
        Get
            Return HostApplication.Find(mItems, name)
        End Get
    End Property

    Friend Sub Add(name As String, propertyName As String, value As Object)
        Dim entry As New AppObject()
        entry.Value.Add(propertyName, value)
        mItems.Add(name, entry)
    End Sub
End Class

Public Class AppObject
    Public ReadOnly Property Value As New AppObjectProperties()
End Class

Public Class AppObjectProperties
    Inherits Dictionary(Of String, Object)

    Public Function GetProperty(name As String) As Object
        Return HostApplication.Find(Me, name)
    End Function
End Class

''' <summary>The calculation engine: not rebuilt, it only takes the layout it is handed.</summary>
Public Class HostEngine
    Public ReadOnly Property TubeLayout As New EngineTubeLayout()
End Class

Public Class EngineTubeLayout
    Public Property RootGroup As Object

    ''' <summary>Does nothing: the engine's common block is not rebuilt.</summary>
    Public Sub ForceCopyToCommonBlock()
    End Sub
End Class

''' <summary>The host's older flat structure of the exchanger, which the control reads late-bound.</summary>
Public Class BexExchanger
    Public eng As New BexEngineering()
    Public Tube_Layout As New BexTubeLayout()
    Public units_measure As Short
    Public Nozzle As BexNozzle() = {}

    Public ReadOnly Property NumberOfNozzles As Integer
        Get
            Return Nozzle.Length
        End Get
    End Property
End Class

Public Class BexEngineering
    Public DesignData As New BexDesignData()
End Class

Public Class BexDesignData
    Public TEMA As String
End Class

Public Class BexTubeLayout
    Public mType As String
    Public num_tubes As Integer
    Public tube_length As Double
    Public tube_OD As Double
    Public tube_pitch As Double
    Public tube_pattern As String
    Public num_tube_passes As Integer
    Public TieRod As New BexTieRod()
End Class

Public Class BexTieRod
    Public NumberOfTierods As Integer
    Public TieRodDia As Double
End Class

Public Class BexNozzle
    Public zone As Integer
    Public flow_direction As Integer
    Public NozzleLabel As String
    Public ID As Double
End Class
