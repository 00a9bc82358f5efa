Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports ATVInterfacesVB
Imports System.Drawing.Printing
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports AspenTech.EDR.Drawing.DrawingUtils
Imports ATVDB2Exchanger
Imports ATVSTDrawings
Imports ATVTLEditor
Imports System.Windows.Interop
Imports System.Windows
Imports AspenTech.EDR.Infrastructure.Interfaces
Imports AspenTech.EDR.Infrastructure.Services
Imports AspenTech.EDR.Infrastructure.Model
Imports AspenTech.EDR.Infrastructure.Events
Imports AspenTech.EDR.Infrastructure.Commands

Public Class TubeLayout
    Implements IShellZoomable

    ''' <summary>
    ''' Initializes a new instance of TubeLayout
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent() 'Must be called
    End Sub

#Region "IShellZoomable"

    Public Event ShellZoomChanged(ByVal Sender As Object, ByVal e As ShellZoomChangedEventArgs)

    Private Sub ATVTubeLayoutDrawing_ShellZoomChanged(eventSender As System.Object, eventArgs As ShellZoomChangedEventArgs) Handles STDrawings1.ShellZoomChanged
        RaiseEvent ShellZoomChanged(eventSender, New ShellZoomChangedEventArgs(eventArgs.ZoomToSet))
    End Sub

    ''' <summary>
    ''' Returns true if ShellZoomCommand is supported.Otherwise false (which stands as default if STDrawing instance is nothing). 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportsZoom() As Boolean Implements IShellZoomable.SupportsZoom
        Get
            Dim zoomable As IShellZoomable = STDrawings1
            If (Not zoomable Is Nothing) Then
                Return zoomable.SupportsZoom
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Invokes registered observers.
    ''' </summary>
    ''' <param name="oldValue"></param>
    ''' <param name="newValue"></param>
    ''' <remarks></remarks>
    Public Sub Zoom(oldValue As Double, newValue As Double) Implements IShellZoomable.Zoom
        Dim zoomable As IShellZoomable = STDrawings1
        If (Not zoomable Is Nothing) Then
            zoomable.Zoom(oldValue, newValue)
        End If
    End Sub

    ''' <summary>
    ''' Invokes registered observers.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ZoomToFit() Implements IShellZoomable.ZoomToFit
        Dim zoomable As IShellZoomable = STDrawings1
        If (Not zoomable Is Nothing) Then
            zoomable.ZoomToFit()
        End If
    End Sub

    Public ReadOnly Property CurrentZoomFactor() As Double Implements IShellZoomable.CurrentZoomFactor
        Get
            Return STDrawings1.GetCurrentZoomFactor()
        End Get
    End Property

#End Region

    Private Function DrawTubesAsCircles(ByVal iChecked As Boolean) As Integer
        ' Toggles menu setting and redraws with new checked status
        STDrawings1.DrawTubesAsCircles = iChecked
        If iChecked Then
            STDrawings1.DrawTubesAsCrosses = False
            STDrawings1.DrawTubesAsCirclesAndCrosses = False
        End If
        STDrawings1.Display()
    End Function

    Private Function DrawTubesAsCrosses(ByVal iChecked As Boolean) As Integer
        ' Toggles menu setting and redraws with new checked status
        STDrawings1.DrawTubesAsCrosses = iChecked
        If iChecked Then
            STDrawings1.DrawTubesAsCircles = False
            STDrawings1.DrawTubesAsCirclesAndCrosses = False
        End If
        STDrawings1.Display()
    End Function

    Private Function DrawTubesAsCirclesAndCrosses(ByVal iChecked As Boolean) As Integer
        ' Toggles menu setting and redraws with new checked status
        STDrawings1.DrawTubesAsCirclesAndCrosses = iChecked
        If iChecked Then
            STDrawings1.DrawTubesAsCrosses = False
            STDrawings1.DrawTubesAsCircles = False
        End If
        STDrawings1.Display()
    End Function

    Private Function DrawBorder(ByVal iChecked As Short)
        ' Toggles menu setting and redraws with new checked status
        STDrawings1.DrawBorder = (iChecked <> 0)
        STDrawings1.Display()
    End Function

    Private Function DrawDimensions(ByVal iChecked As Short)
        ' Toggles menu setting and redraws with new checked status
        STDrawings1.DrawDimensions = (iChecked <> 0)
        STDrawings1.Display()
    End Function

    Private Function DisplayTubeLayoutTitles(ByVal iChecked As Short)
        ' Toggles menu setting and redraws with new checked status
        STDrawings1.DisplayTubeLayoutTitles = (iChecked <> 0)
        STDrawings1.Display()
    End Function

    Private Function DisplayTubeDetails(ByVal iChecked As Integer)
        ' Toggles menu setting and redraws with new checked status
        STDrawings1.DisplayTubeDetails = (iChecked <> 0)
        STDrawings1.Display()

    End Function

    Private Function ExchangerOnly(ByVal iChecked As Short)
        ' Toggles menu setting and redraws with new checked status
        STDrawings1.DrawExchangerOnly = (iChecked <> 0)
        If iChecked <> 0 Then
            STDrawings1.DrawEndViewsOnly = False
        End If
        STDrawings1.Display()
    End Function

    Public Sub Assign(ByRef vName As String, Optional ByVal element As Integer = 0)


    End Sub

#Region "properties"
    Public ReadOnly Property ControlParent() As Object
        Get
        End Get
    End Property

    Private m_DrawingName As String
    ''' <summary>
    ''' this is the name for XML to save
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DrawingName() As String
        Get
            DrawingName = m_DrawingName
        End Get
        Set(value As String)
            m_DrawingName = value
            RaiseEvent DrawingNameChange()
        End Set
    End Property

    Private Const m_def_DrawingName As String = ""

    Public Property Enabled_Renamed() As Boolean
        Get
            Return Me.IsEnabled
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Public WriteOnly Property Required() As Boolean
        Set(value As Boolean)
        End Set
    End Property

    Public ReadOnly Property Status() As Short
        Get
            Status = 1
        End Get
    End Property

    Public WriteOnly Property Unit() As String
        Set(value As String)
        End Set
    End Property

    Private m_ObjectName As String

    Public Property ObjectName() As String
        Get
            ObjectName = m_ObjectName
        End Get
        Set(ByVal New_ObjectName As String)
            m_ObjectName = New_ObjectName
        End Set
    End Property

    Public Sub LoadLanguage()
    End Sub

#Region "Zoom In/Out"

    Private mParentW As Integer
    Private mParentH As Integer
    Private mMouseArea As Integer

    Private mClientTop As Integer
    Private mClientLeft As Integer
    Private mClientWidth As Integer
    Private mClientHeight As Integer

#End Region 'Zoom In/Out

    Private objTLData As New ATVSTDrawings.SPDataset()
    Private hCursorV As System.Windows.Input.Cursor
    ' Property variables:
    Const m_def_ObjectName As String = ""
    Const m_def_Editable As Boolean = True
    Private Const GAP_BROWSER As Short = 100
    Private m_FirstTime As Boolean
    Private Const SM_CXVSCROLL As Short = 2
    Private Const CB_SETDROPPEDWIDTH As Integer = &H160
    Private Const ANSI_VAR_FONT As Short = 12
    Private Const API_NULL As Integer = 0
    Private Const GDI_ERROR As Integer = &HFFFF
    Private m_Loading As Boolean
    Private m_OldCategory As ATVSTDrawings.STDrawings.TubeLayoutCategory

    Private m_Editable As Boolean
    Private Const LOGPIXELSX As Short = 88
    Private Const LOGPIXELSY As Short = 90

    Private Structure Size_Renamed
        Dim Width As Integer
        Dim Height As Integer
    End Structure

    Private WithEvents mApp As ATVInterfacesVB.IATVApp


    'Defined for new tasc 11
    Private m_dLayoutScale As Double = 1

    Public Sub SetLayoutScaleValue(ByVal dValue As Double)
        m_dLayoutScale = dValue
    End Sub


    Private m_dActualHeight As Double = 0

    Public Sub SetActualHeight(ByVal dHeight As Double)
        m_dActualHeight = dHeight
    End Sub

    Public Sub SetNeedAdjustUIFlag(ByVal iNeedAdjust As Integer)
        If iNeedAdjust = 1 Then
            m_bNeedAdjustUI = True
        End If
    End Sub

    Private m_bNeedAdjustUI As Boolean = False
    Private Sub TubeLayout_Resize() Handles Me.SizeChanged
        If m_bNeedAdjustUI Then
            TubeLayoutDataEditor1.MaxWidth = Math.Truncate((UserControl.ActualWidth - 20) / 100) * 100

            If m_dActualHeight = 0 Then
                m_dActualHeight = Me.ActualHeight
            End If

            With STDrawings1
                ' Set a max size so that the diagram aspect ratio doesn't go crazy when it gets really wide
                .MaxHeight = 800
                .MaxWidth = .MaxHeight / .PreferredAspectRatio

                .MinHeight = 50
                .MinWidth = 50

                .Height = m_dActualHeight * m_dLayoutScale - tbar.ActualHeight - TubeLayoutDataEditor1.ActualHeight
                .Width = .Height / .PreferredAspectRatio
            End With
        Else
            With STDrawings1
                ' Set a max size so that the diagram aspect ratio doesn't go crazy when it gets really wide
                .MaxHeight = 800
                .MaxWidth = .MaxHeight / .PreferredAspectRatio

                .MinHeight = 50
                .MinWidth = 50

                .Height = Me.ActualHeight
                .Width = .Height / .PreferredAspectRatio
            End With
        End If
    End Sub


    Private Sub UserControl_WriteProperties(ByRef PropBag As Object)
        Call PropBag.WriteProperty("DrawingName", m_DrawingName, "")
        Call PropBag.WriteProperty("ObjectName", m_ObjectName, "")
        Call PropBag.WriteProperty("Editable", m_Editable, True)
    End Sub
#End Region

    Private Function DisplayTubeLayout() As Integer
        Dim lBack As Integer
        With STDrawings1

            .DataSource = objTLData

            Dim mDisplayUnitTypes As Object
            mDisplayUnitTypes = mApp.ATVService.GetUom("LengthShort").DefaultUOM(mApp.UomSet - 1)

            If mDisplayUnitTypes = 2 Then
                objTLData.ExchangerUnits = "2"
            Else
                objTLData.ExchangerUnits = "1"
            End If

            If (mApp.Name = "Tasc") Then
                objTLData.Component("General Data").GeneralDataProperties.ClientProgram = "Northwind Shell & Tube"
            ElseIf (mApp.Name = "Teams") Then
                objTLData.Component("General Data").GeneralDataProperties.ClientProgram = "Northwind Shell & Tube Mechanical"
            End If

            If m_Editable And mApp.Objects(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle.userEditable.Value <> ExchangerPackage.Editable.NonReadOnly Then
                .DisplayType = ATVSTDrawings.STDrawings.eSPDisplayType.Custom
                vibrationButton.Visibility = Visibility.Collapsed
            Else
                .DisplayType = ATVSTDrawings.STDrawings.eSPDisplayType.Normal
                vibrationButton.Visibility = Visibility.Visible
            End If

            DisplayTubeDetails(optTL(6).IsChecked)
            lBack = .Display()

        End With

        ' Need to update display button
        If Not mApp.Scalars("TubeNumInLayout") Is Nothing Then
            mApp.Scalars("TubeNumInLayout").Value("") = STDrawings1.TubeCount
        End If

        DisplayTubeLayout = lBack

    End Function

#Region "interface revise"

    Private shouldSaveOldExchanger As Boolean
    Private oldExchangerXMLElement As Xml.XmlElement
    Public Sub Refresh_Renamed()
        If IsNothing(mApp.ATVService) = True Then
            Exit Sub
        End If

        Dim key As String

        'When IDH running, disable saveAs function
        If mApp.ATVService.StartUpMode > 2 Then
            mnuSaveAs.IsEnabled = False
        End If
        'Disunit: nothing to draw

        If mApp.Name = "Tasc" And mApp.GetScalar("ShlType").Value = 9 Then
            Exit Sub
        End If

        key = m_DrawingName
        Select Case key
            Case "HETRAN_Tube Layout", "TEAMS_Tube Layout", "ENSEA_Tube Layout", "Tasc_TubesheetLayout", "Tasc_TubesheetLayout_SV"

                If Not mApp.Objects.Item(Me.m_ObjectName).Value Is Nothing Then
                    If m_DrawingName = "Tasc_TubesheetLayout_SV" Then
                        '' End plate, dishedEnd, junction
                        Me.TubeLayoutDataEditor1.Visibility = Visibility.Collapsed
                        Me.mainGrid.RowDefinitions(2).Height = GridLength.Auto
                        tbar.Visibility = Visibility.Collapsed
                        Me.STDrawings1.DrawExchangerOnly = True
                        Me.optTL(3).IsEnabled = False
                        Me.STDrawings1.DrawDimensions = False
                        Me.optTL(4).IsChecked = False
                        Me.optTL(4).IsEnabled = False
                        Me.STDrawings1.DisplayTubeLayoutTitles = False
                        Me.optTL(5).IsChecked = False
                        Me.optTL(5).IsEnabled = False
                    End If
                    Me.STDrawings1.DataSource = objTLData
                    Me.STDrawings1.Initialize()

                    SetTubesPerPassRegion()

                    SetTLGeometryData(objTLData)
                    Me.STDrawings1.DBSys2Exchanger = mApp.Objects(m_ObjectName).Value.GetProperty("DBS2Exchanger")
                    If shouldSaveOldExchanger Then
                        Dim XMLDoc As New Xml.XmlDocument()
                        Dim XMLExchanger As Xml.XmlElement = XMLDoc.CreateElement("Exchanger")
                        Dim fragment As Xml.XmlDocumentFragment
                        fragment = Me.STDrawings1.DBSys2Exchanger.MakeXMLContent(XMLDoc)
                        XMLExchanger.AppendChild(fragment)
                        oldExchangerXMLElement = XMLExchanger
                        shouldSaveOldExchanger = False
                    End If


                    DisplayTubeLayout()

                End If
        End Select
    End Sub

    Private Sub SetTubesPerPassRegion()

    End Sub

    Private Sub SetTLGeometryData(ByRef objTLData As ATVSTDrawings.SPDataset)
        Dim objTLDatum As ATVSTDrawings.TLGeoTableDatum
        Dim mExchanger
        Dim i As Short, iBhTotal As Integer


        mExchanger = mApp.Objects.Item("BEXStructure").Value.GetProperty("Exchanger")
        With objTLData
            With .Component("General Data").GeneralDataProperties
                If Not (mApp.Arrays("Remarks") Is Nothing) Then
                    .Specifications1 = mApp.Arrays("Remarks").szValues(1)
                    .Specifications2 = mApp.Arrays("Remarks").szValues(2)
                    .Specifications3 = mApp.Arrays("Remarks").szValues(3)
                End If

                If Not (mApp.Arrays("Heading") Is Nothing) Then
                    .Customer = mApp.Arrays("Heading").szValues(1)
                    .PONumber = mApp.Arrays("Heading").szValues(2)
                    .ProjectReference = mApp.Arrays("Heading").szValues(3)
                    .ProjectLocation = mApp.Arrays("Heading").szValues(4)
                    .ItemNumber = mApp.Arrays("Heading").szValues(5)
                End If

                Dim vNotesArray As ATVInterfacesVB.IATVArray = mApp.Arrays("Notes")

                If Not vNotesArray Is Nothing Then
                    Dim notes(7) As String
                    Dim notesLength As Integer = Math.Min(notes.Count(), vNotesArray.GetSize())
                    Dim i2 As Integer
                    For i2 = 1 To notesLength
                        notes(i2 - 1) = vNotesArray.szValues(i2)
                    Next
                    .Notes = notes
                End If

            End With

            .TLGeometryData.Clear()

            .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "Heading", 1))
            .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "Heading", 2))
            .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "Heading", 3))
            .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "Heading", 4))
            .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "Heading", 5))
            If mApp.Name = "Teams" Then
                .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "DesCode", , , , True))
            Else
                .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "CodeRequire", , , , True))
            End If

            .TLGeometryData.AddDatum(SetTLGeometryDatum(True, "", , "TEMA", mExchanger.eng.DesignData.TEMA))
            .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "TEMASize"))
            .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "TEMAClass", , , , True))
            .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "BafOrie"))

            ' Special attn for settings number of tubes, length, OD, and pitch
            objTLDatum = SetTLGeometryDatum(False, "TubePassLayout")
            If objTLDatum.DatumValue = "" Then
                objTLDatum = SetTLGeometryDatum(True, "", , "Tube Pass Layout", mExchanger.Tube_Layout.mType)
                objTLDatum.IsUnitConversionNeeded = False
            End If

            If objTLDatum.DatumValue <> "" Then
                .TLGeometryData.AddDatum(objTLDatum)
            End If


            If mApp.Name = "Teams" Then
                .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "PassLayoutPosi"))
            Else
                .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "TubePassOrie"))
            End If

            If mApp.Name = "Teams" Then
                .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "ShlCylID"))
            Else
                .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "ShlID"))

            End If


            .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "HdFrCylID"))

            If mApp.Name = "Teams" Then
                .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "TubeOTL"))
            Else
                .TLGeometryData.AddDatum(SetTLGeometryDatum(False, "OTLDia"))
            End If

            'New code changes as per end User
            objTLDatum = SetTLGeometryDatum(False, "TubeNum")
            If objTLDatum.Description = "" Then
                objTLDatum = SetTLGeometryDatum(True, "", , "Number of Tubes (calcs)", mExchanger.Tube_Layout.num_tubes)
            End If
            If objTLDatum.Description <> "" Then
                .TLGeometryData.AddDatum(objTLDatum)
            End If

            objTLDatum = SetTLGeometryDatum(False, "TubeNumInLayout")
            If objTLDatum.Description = "" Then
                .TLGeometryData.AddDatum(objTLDatum)
            End If

            If objTLDatum.Description <> "" Then
                .TLGeometryData.AddDatum(objTLDatum)
            End If

            ' Special attn for settings number of tubes, length, OD, and pitch
            If mApp.Name = "Teams" Then
                objTLDatum = SetTLGeometryDatum(False, "TubeLen")
            Else
                objTLDatum = SetTLGeometryDatum(False, "TubeLngSpec")
            End If

            If objTLDatum.DatumValue = "" Then
                objTLDatum = SetTLGeometryDatum(True, "", , "Tube Length", CF(CF(mExchanger.Tube_Layout.tube_length, mExchanger.units_measure, "Length"), mApp.UomSet, "Length", True))
            End If
            With objTLData.Component("Tube Bundle:Tubes")
                .ComponentName = "Tube Bundle:Tubes"
                With .TubeProperties
                    If Not String.IsNullOrEmpty(objTLDatum.DatumValue) Then
                        .TubeLength = CF(CDbl(objTLDatum.DatumValue), mApp.UomSet, "Length")
                    Else
                        .TubeLength = 0
                    End If
                End With
            End With


            If objTLDatum.DatumValue <> "" Then .TLGeometryData.AddDatum(objTLDatum)
            objTLDatum = SetTLGeometryDatum(False, "TubeOD")
            If objTLDatum.Description = "" Then
                objTLDatum = SetTLGeometryDatum(True, "", , "Tube Outside Diameter", CF(mExchanger.Tube_Layout.tube_OD, mExchanger.units_measure, "Length"))
                objTLDatum.IsUnitConversionNeeded = True
            End If

            If objTLDatum.Description <> "" Then .TLGeometryData.AddDatum(objTLDatum)


            objTLDatum = SetTLGeometryDatum(False, "TubePitch")
            If objTLDatum.Description = "" Then
                objTLDatum = SetTLGeometryDatum(True, "", , "Tube Pitch", CF(mExchanger.Tube_Layout.tube_pitch, mExchanger.units_measure, "Length"))
                objTLDatum.IsUnitConversionNeeded = True
            End If

            If objTLDatum.Description <> "" Then .TLGeometryData.AddDatum(objTLDatum)

            objTLDatum = SetTLGeometryDatum(False, "TubePattern")

            If objTLDatum.Description = "" Then
                objTLDatum = SetTLGeometryDatum(True, "", , "Tube Pattern", mExchanger.Tube_Layout.tube_pattern)
            End If

            If objTLDatum.Description <> "" Then .TLGeometryData.AddDatum(objTLDatum)
            ' Special attn for settings number of tubes, length, OD, and pitch
            objTLDatum = SetTLGeometryDatum(False, "TubePassNum")
            If objTLDatum.DatumValue = "" Then
                objTLDatum = SetTLGeometryDatum(True, "", , "Tube Passes", mExchanger.Tube_Layout.num_tube_passes)
            End If

            If objTLDatum.DatumValue <> "" Then .TLGeometryData.AddDatum(objTLDatum)
            'New code changes as per end User
            objTLDatum = SetTLGeometryDatum(False, "TieRodNum")
            If objTLDatum.DatumValue = "" Then
                objTLDatum = SetTLGeometryDatum(True, "", , "Number of Tie Rods", mExchanger.Tube_Layout.TieRod.NumberOfTierods)
            End If

            If objTLDatum.DatumValue <> "" Then .TLGeometryData.AddDatum(objTLDatum)


            objTLDatum = SetTLGeometryDatum(False, "TieRodDia")

            If objTLDatum.Description = "" Then
                objTLDatum = SetTLGeometryDatum(True, "", , "Tie Rod Diameter", CF(mExchanger.Tube_Layout.TieRod.TieRodDia, mExchanger.units_measure, "Length"))
                objTLDatum.IsUnitConversionNeeded = True
            End If

            If objTLDatum.Description <> "" Then .TLGeometryData.AddDatum(objTLDatum)

            If mApp.Name = "Tasc" Then
                objTLDatum = SetTLGeometryDatum(False, "SealStripNum")
            Else
                iBhTotal = mApp.Objects.Item(Me.m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle.SStripPeripheral.Count \ 2
                objTLDatum = SetTLGeometryDatum(True, "", , mApp.ATVService.GetCaption("Tasc", "SealStripNum", mApp.ATVService.Language, True), iBhTotal)
            End If

            If objTLDatum.Description <> "" Then .TLGeometryData.AddDatum(objTLDatum)

            objTLDatum = SetTLGeometryDatum(False, "BafType", , , , True)
            ' Save baffle type to find out where baffle cut distance from center goes
            Dim vBafType As ATVSTDrawings.TLGeoTableDatum
            vBafType = objTLDatum
            If objTLDatum.Description <> "" Then .TLGeometryData.AddDatum(objTLDatum)

            If mApp.Name = "Teams" Then
                Dim outerCutAreaDistFromCenter As String = GetOuterBaffleCut(mApp.Objects.Item(Me.m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle.BaffleSupportPlate, vBafType)
                Dim caption As String = mApp.ATVService.GetCaption("Tasc", "BafCutDistFromCenter", mApp.ATVService.Language, True)
                objTLDatum = SetTLGeometryDatum(True, "", , caption, outerCutAreaDistFromCenter)
                If objTLDatum.DatumValue <> "" Then .TLGeometryData.AddDatum(objTLDatum)
            Else
                '' this code will be run in Tasc case, use OLD baf cut area distance from center
                objTLDatum = SetTLGeometryDatum(False, "BafCutDistFromCenter")
                .TLGeometryData.AddDatum(objTLDatum)
            End If


            If mApp.Name = "Teams" Then
                Dim innerCutAreaDistFromCenter As String = GetInnerBaffleCut(mApp.Objects.Item(Me.m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle.BaffleSupportPlate, vBafType)
                Dim caption As String = mApp.ATVService.GetCaption("Tasc", "BafCutInnerDistFromCenter", mApp.ATVService.Language, True)
                objTLDatum = SetTLGeometryDatum(True, "", , caption, innerCutAreaDistFromCenter)

                If objTLDatum.DatumValue <> "" Then .TLGeometryData.AddDatum(objTLDatum)
            Else
                '' this code will be run in Tasc case, use OLD baf cut area distance from center
                objTLDatum = SetTLGeometryDatum(False, "BafCutInnerDistFromCenter")
                .TLGeometryData.AddDatum(objTLDatum)
            End If

            objTLDatum = SetTLGeometryDatum(False, "ImpProtType", , , , True)
            If objTLDatum.Description <> "" Then .TLGeometryData.AddDatum(objTLDatum)

            ' Note: For Vertical Teams, need to add rows manually for those nozzles that aren't located in the tubular area.

            For i = 0 To mExchanger.NumberOfNozzles - 1
                ' This following code are both done for idh, to make it the same value with Hetran
                Dim vZone As Integer
                Select Case mExchanger.Nozzle(i).zone
                    Case 1, 2
                        vZone = 1
                    Case 8, 9
                        vZone = 2
                    Case Else
                        vZone = 3
                End Select

                If mExchanger.Nozzle(i).flow_direction = 1 Then
                    If vZone = 3 Then
                        If mExchanger.Nozzle(i).NozzleLabel = "S1" Then
                            objTLDatum = SetTLGeometryDatum(True, "", , "Shell Side Inlet Nozzle Inside Diameter", CF(mExchanger.Nozzle(i).ID, mExchanger.units_measure, "Length"))
                            objTLDatum.IsUnitConversionNeeded = True
                            .TLGeometryData.AddDatum(objTLDatum)

                        End If
                    End If
                Else
                    If vZone = 3 Then
                        If mExchanger.Nozzle(i).NozzleLabel = "S2" Or mExchanger.Nozzle(i).NozzleLabel = "S3" Then
                            objTLDatum = SetTLGeometryDatum(True, "", , "Shell Side Outlet Nozzle Inside Diameter", CF(mExchanger.Nozzle(i).ID, mExchanger.units_measure, "Length"))
                            objTLDatum.IsUnitConversionNeeded = True
                            .TLGeometryData.AddDatum(objTLDatum)
                        End If
                    End If
                End If

            Next i

        End With


    End Sub

    Private Function GetInnerBaffleCut(ByVal baffles As Object, ByVal baffleTypeDatum As ATVSTDrawings.TLGeoTableDatum) As String
        Dim returnValue As String = String.Empty
        Dim innerCutArea As Double
        If baffles.Count > 0 Then
            If baffleTypeDatum.DatumValue = "Single segmental" OrElse baffleTypeDatum.DatumValue = "No tubes in window" Then
                innerCutArea = Math.Abs(baffles(1).TopRHDistanceValue)
            ElseIf baffleTypeDatum.DatumValue = "Double segmental" Then
                innerCutArea = Math.Abs(baffles(2).BottomLHDistanceValue)
            ElseIf baffleTypeDatum.DatumValue = "Triple segmental" Then
                innerCutArea = Math.Abs(baffles(1).BottomLHDistanceValue)
            End If

            If innerCutArea > 0 Then
                returnValue = CF(innerCutArea, mApp.UomSet, "Length", True)

            End If
        End If

        Return returnValue
    End Function


    Private Function GetOuterBaffleCut(ByVal baffles As Object, ByVal baffleTypeDatum As ATVSTDrawings.TLGeoTableDatum) As String
        Dim returnValue As String = String.Empty
        Dim outerCutArea As Double
        If baffles.Count = 0 Then Return returnValue

        If baffleTypeDatum.DatumValue = "Double segmental" Then

            outerCutArea = Math.Abs(baffles(1).BottomLHDistanceValue)
        ElseIf baffleTypeDatum.DatumValue = "Triple segmental" Then
            outerCutArea = Math.Abs(baffles(1).TopRHDistanceValue)
        End If

        If outerCutArea > 0 Then
            returnValue = CF(outerCutArea, mApp.UomSet, "Length", True)
        End If

        Return returnValue
    End Function


    ''' <summary>
    ''' Create a new instance of <see cref="TLGeoTableDatum"/>.
    ''' The helper method is to avoid same work, in minimum.
    ''' </summary>
    ''' <param name="useBEXStructure">true, if the BEX structur for legacy Tasc should be used.
    '''     Else a value from AtvInterfaces.AtvVisualBasic.Base should be used.</param>
    ''' <param name="vName">Is used as name for mApp.ResultScalars or mApp.Scalars.
    ''' if no entry is available in this two list is this name is used to get an array from 
    ''' mApp.ResultArrays or mApp.Arrays.</param>
    ''' <param name="arrIndex">Only used as Arrays index when vName is an array.</param>
    ''' <param name="description">Is used as datum description if set.</param>
    ''' <param name="value">Is used as datum value if set. Only taken over if useBEXStructure
    '''     is set to true. in this case, else description and value are ignored.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetTLGeometryDatum(ByRef useBEXStructure As Boolean, ByRef vName As String, Optional ByRef arrIndex As Short = 0, Optional ByRef description As String = "", Optional ByRef value As String = "",
                                        Optional ByRef list As Boolean = False, Optional ByRef listName As String = "") As ATVSTDrawings.TLGeoTableDatum
        Dim aStr As String
        Dim i As Short

        If (useBEXStructure) Then
            Dim datum As ATVSTDrawings.TLGeoTableDatum = New ATVSTDrawings.TLGeoTableDatum
            datum.Description = description
            datum.DatumValue = value
            Return datum
        End If

        Dim ScalarObj As ATVInterfacesVB.IATVScalar = mApp.ResultScalars(vName)
        If (ScalarObj Is Nothing) Then
            ScalarObj = mApp.Scalars(vName)
        End If
        Dim ArrayObj As ATVInterfacesVB.IATVArray = Nothing
        If (ScalarObj Is Nothing) Then
            ArrayObj = mApp.ResultArrays(vName)
            If (ArrayObj Is Nothing) Then
                ArrayObj = mApp.Arrays(vName)
            End If
        End If

        If (ScalarObj IsNot Nothing) Then      ' Scalar
            Dim datum As ATVSTDrawings.TLGeoTableDatum = New ATVSTDrawings.TLGeoTableDatum
            datum.Description = mApp.ATVService.GetCaption(mApp.Name, ScalarObj.Name, mApp.ATVService.Language, True)
            If (datum.Description = "") Then
                datum.Description = mApp.ATVService.GetCaption(mApp.Name, ScalarObj.Name, mApp.ATVService.Language)
            End If
            If (list = True) Then
                datum.DatumValue = GetStringFromList(ScalarObj)
            Else
                datum.DatumValue = ScalarObj.szValue
                If (Not ScalarObj.Uom Is Nothing) Then
                    If (ScalarObj.szValuePureSI <> "") Then
                        datum.DatumValue = CF(ATVInterfacesVB.CIntlSafeConversion.CIntlSafeDbl(ScalarObj.szValuePureSI), mApp.UomSet, "Length", True)
                    End If
                End If
            End If
            Return datum

        ElseIf (Not IsNothing(arrIndex) And ArrayObj IsNot Nothing) Then   ' Array
            Dim datum As ATVSTDrawings.TLGeoTableDatum = New ATVSTDrawings.TLGeoTableDatum
            datum.Description = mApp.ATVService.GetCaption(mApp.Name, ArrayObj.Name, mApp.ATVService.Language)
            datum.DatumValue = ArrayObj.szValues(arrIndex)
            Return datum

        ElseIf (IsNothing(arrIndex) And ArrayObj IsNot Nothing) Then   ' Array
            aStr = ""
            i = ArrayObj.GetNonEmptySize
            For j As Short = 0 To i
                If (aStr = "") Then
                    aStr = ArrayObj.szValues(j)
                Else
                    aStr = aStr & "," & ArrayObj.szValues(j)
                End If
            Next

        Else
            Return New ATVSTDrawings.TLGeoTableDatum()
        End If

        Return Nothing

    End Function

    Private Function GetStringFromList(ByRef mDat As ATVInterfacesVB.IATVScalar)
        Dim objList As ATVInterfacesVB.IATVList = mApp.ATVService.GetList(mDat.VType, mApp.Language)
        Dim listIndex As Short

        If (objList IsNot Nothing) Then
            listIndex = objList.GetListIndex(mDat.szValue)
            If (listIndex <> -30000) Then
                Return objList.Items(listIndex).Item
            Else
                Return mDat.Text
            End If
        Else
            Return Nothing
        End If

    End Function

#End Region 'interface revise


#Region "interface"
    Public Sub SetApp(ByVal pApp As ATVInterfacesVB.IATVApp)
        mApp = pApp
        TubeLayoutDataEditor1.SetApp(pApp)
        ' If the exchanger isn't editable, disable the properties button
        If m_Editable And mApp.Objects.Item(Me.m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle.userEditable.Value <> ExchangerPackage.Editable.NonReadOnly Then
            Me.optTL(6).IsChecked = True
            '' If is IDH, default value is false. PRB-11
            Me.DisplayTubeDetails(Me.optTL(6).IsChecked)

        Else
            Me.optTL(6).IsChecked = False
        End If

        SetData()

        ' Create cursor
        hCursorV = New System.Windows.Input.Cursor(mApp.ATVService.GetPath() & "DAT\GRAPHICS\splitv.cur")
        ' Add first page
        ' Specify MyCategory in call, and also use class level m_Editable variable
        TubeLayoutData(ATVSTDrawings.STDrawings.TubeLayoutCategory.Baffles, m_OldCategory)
        m_OldCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.Baffles

    End Sub

    Public Sub SetData()
        If mApp.Objects.Count = 0 Then
            Exit Sub
        End If
        If mApp.Objects.Item(m_ObjectName) Is Nothing Then
            Exit Sub
        End If

        Dim dbsys2Exchanger As ATVDB2Exchanger.Exchanger
        dbsys2Exchanger = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger")
        ' Update Category list select box
        With dbsys2Exchanger
            If .TubeBundle.Shroud.Count > 0 Then
                If .TubeBundle.Shroud(1).ShroudType.Value = ATVDB2Exchanger.ExchangerPackage.ShroudType.Single Then
                    If .TubeBundle.Shroud(1).internalDiameter.Value > 0.000001 Then '' PRB-3381, Internal diameter is very small, like 1e-16, bad for computation.
                        If GetLastComboBoxItemText() <> "Shroud" Then
                            cmbCategories.Items.Add("Shroud")
                        End If
                    Else
                        If GetLastComboBoxItemText() = "Shroud" Then
                            cmbCategories.Items.RemoveAt(cmbCategories.Items.Count - 1)
                        End If
                    End If

                ElseIf .TubeBundle.Shroud(1).CentrePosition.Count > 1 Then
                    If GetLastComboBoxItemText() <> "Shroud" Then
                        cmbCategories.Items.Add("Shroud")
                    End If
                Else
                    If GetLastComboBoxItemText() = "Shroud" Then
                        cmbCategories.Items.RemoveAt(cmbCategories.Items.Count - 1)
                    End If
                End If
            Else
                If GetLastComboBoxItemText() = "Shroud" Then
                    cmbCategories.Items.RemoveAt(cmbCategories.Items.Count - 1)
                End If
            End If
        End With

        Refresh_Renamed()

    End Sub

    Public Sub SetMonitor(ByRef Monitor As Object, ByRef ParentName As String)

    End Sub

    Public Sub SetUnit()

        Refresh_Renamed()

        ' Refresh data
        ' Send MyCategory and m_OldCategory
        TubeLayoutData(m_OldCategory)
    End Sub

    Public Sub UnloadControl()

        'Added to update DWG if any changes happened before switch to another language in preference
        If Me.STDrawings1 IsNot Nothing Then
            If (Me.STDrawings1.DisplayType = ATVSTDrawings.STDrawings.eSPDisplayType.Custom) Then
                Me.ForceUpdate()
            End If
        End If

        mApp.ATVService.ActiveControl = Nothing
        mApp = Nothing
    End Sub
#End Region

#Region "events"

    Private Sub cmbCategories_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbCategories.SelectionChanged
        If Not m_Loading Then
            If (mApp.GetScalar("ShlType").Value = 9) Then
                Exit Sub
            End If

            Dim TubeLayoutCategory As ATVSTDrawings.STDrawings.TubeLayoutCategory
            Select Case GetComboBoxItemText(cmbCategories.SelectedIndex)
                Case "Bundle Limits"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.BundleLimits
                Case "Pass Regions"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.PassLayout
                Case "Nozzles"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.Nozzle
                Case "Baffles"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.Baffles
                Case "Tierods"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.TieRods
                Case "Tube Lines"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.TubeLines
                Case "Impingement Rod Lines"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.ImpingementRodLine
                Case "Impingement Plate"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.ImpingementPlate
                Case "Sealing Strips"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.SealingStrips
                Case "Bundle Runners"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.BundleRunners
                Case "Longitudinal Baffle"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.LongitudinalBaffle
                Case "PP Lane S Strips"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.PPLaneSStrips
                Case "Shroud"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.Shroud
                Case "Plugged Tubes"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.PluggedTubes
                Case "Vibration Tubes"
                    TubeLayoutCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.VibrationTubes
                    optTL(6).IsChecked = True
                    DisplayTubeDetails(optTL(6).IsChecked)
            End Select
            ' Pass MyCategory and m_OldCategory
            ' Change old category component colors here instead of from inside STDrawings1
            TubeLayoutData(TubeLayoutCategory, m_OldCategory)
            m_OldCategory = TubeLayoutCategory
        End If
    End Sub

    Private Sub mApp_RunStarted() Handles mApp.RunStarted
        If (Me.STDrawings1.DisplayType = ATVSTDrawings.STDrawings.eSPDisplayType.Custom) Then
            Me.ForceUpdate()
        End If
    End Sub
    Private Sub STDrawings1_Change(eventSender As System.Object, eventArgs As System.EventArgs) Handles STDrawings1.Change
        If Not m_OldCategory = -1 Then
            TubeLayoutData(m_OldCategory)
        End If

        ' Need to update display button
        If Not mApp.Scalars("TubeNumInLayout") Is Nothing Then
            mApp.Scalars("TubeNumInLayout").Value("") = STDrawings1.TubeCount
        End If

        mApp.CheckData()
        SetData()

    End Sub
    Private Sub STDrawings1_ExcelEnabled(eventSender As System.Object, eventArgs As ExcelEnabledEventArgs) Handles STDrawings1.ExcelEnabled
        eventArgs.Enabled = mApp.EnableExcel
    End Sub
    Private Sub STDrawings1_MouseRightButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles STDrawings1.MouseRightButtonDown
        STDrawings1.ContextMenu = mnuPopup
        With STDrawings1.ContextMenu
            .StaysOpen = True
            .IsOpen = True
            .StaysOpen = False
        End With
    End Sub
    Private Sub STDrawings1_TubeLayoutComponentHighLighted(eventSender As System.Object, eventArgs As ATVSTDrawings.TubeLayoutComponentHighLightedEventArgs) Handles STDrawings1.TubeLayoutComponentHighLighted
        Dim iIndex As Integer = eventArgs.iIndex

        ' Routine is only called from STDrawings1 if category is correct
        ' Therefore, code now highlights rows directly
        If Me.cmbCategories.SelectedIndex = eventArgs.sTubeLayoutCategory Then
            TubeLayoutDataEditor1.SetColumnHighlight(iIndex, eventArgs.bState)
        End If
    End Sub
    Private Sub Nudge1_ButtonClick(eventSender As System.Object, eventArgs As ButtonClickEventArgs) Handles Nudge1.ButtonClick
        TubeLayoutDataEditor1.NudgeButtons_Updated(Nudge1.NudgeTextAsString, eventArgs)
    End Sub

#End Region

#Region "customize, extend and change "

#Region "menu"

#Region "access"


    Friend WithEvents mnuPopup As System.Windows.Controls.ContextMenu
    Friend WithEvents mnuHelp As System.Windows.Controls.MenuItem
    Friend WithEvents mnuOptions As System.Windows.Controls.MenuItem

    Friend WithEvents optTL_0 As System.Windows.Controls.MenuItem
    Friend WithEvents optTL_1 As System.Windows.Controls.MenuItem
    Friend WithEvents optTL_2 As System.Windows.Controls.MenuItem
    Friend WithEvents optTL_3 As System.Windows.Controls.MenuItem
    Friend WithEvents optTL_4 As System.Windows.Controls.MenuItem
    Friend WithEvents optTL_5 As System.Windows.Controls.MenuItem
    Friend WithEvents optTL_6 As System.Windows.Controls.MenuItem
    Friend WithEvents optTL_7 As System.Windows.Controls.MenuItem
    Friend WithEvents optTL_8 As System.Windows.Controls.MenuItem
    Friend WithEvents mnuSaveAs As System.Windows.Controls.MenuItem
    Friend WithEvents mnuPrint As System.Windows.Controls.MenuItem
    Friend WithEvents mnuCopy As System.Windows.Controls.MenuItem
#End Region

#Region "initialize"
    Protected Overrides Sub OnInitialized(e As EventArgs)
        MyBase.OnInitialized(e)
        UserControl_Initialize()
        UserControl_InitProperties()

        Me.mnuSaveAs = New System.Windows.Controls.MenuItem()
        Me.mnuPrint = New System.Windows.Controls.MenuItem()
        Me.mnuCopy = New System.Windows.Controls.MenuItem()
        Me.mnuOptions = New System.Windows.Controls.MenuItem()
        Me.optTL_0 = New System.Windows.Controls.MenuItem()
        Me.optTL_1 = New System.Windows.Controls.MenuItem()
        Me.optTL_2 = New System.Windows.Controls.MenuItem()
        Me.optTL_3 = New System.Windows.Controls.MenuItem()
        Me.optTL_4 = New System.Windows.Controls.MenuItem()
        Me.optTL_5 = New System.Windows.Controls.MenuItem()
        Me.optTL_6 = New System.Windows.Controls.MenuItem()
        Me.optTL_7 = New System.Windows.Controls.MenuItem()
        Me.optTL_8 = New System.Windows.Controls.MenuItem()
        Me.mnuHelp = New System.Windows.Controls.MenuItem()

        Me.mnuPopup = New System.Windows.Controls.ContextMenu()

        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Name = "mnuSaveAs"
        Me.mnuSaveAs.Header = "_Save As..."
        Me.mnuSaveAs.IsChecked = False
        Me.mnuSaveAs.IsEnabled = True
        Me.mnuSaveAs.Visibility = Windows.Visibility.Visible

        '
        'mnuPrint
        '
        Me.mnuPrint.Name = "mnuPrint"
        Me.mnuPrint.Header = "_Print"
        Me.mnuPrint.IsChecked = False
        Me.mnuPrint.IsEnabled = True
        Me.mnuPrint.Visibility = Windows.Visibility.Visible

        '
        'mnuCopy
        '
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.Header = "_Copy"
        Me.mnuCopy.IsChecked = False
        Me.mnuCopy.IsEnabled = True
        Me.mnuCopy.Visibility = Windows.Visibility.Visible


        '
        'options sub menu
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Header = "_Options"
        Me.mnuOptions.IsChecked = False
        Me.mnuOptions.IsEnabled = True
        Me.mnuOptions.Visibility = Windows.Visibility.Visible

        ' 
        ' optTL_0
        ' 
        Me.optTL_0.Name = "_optTL_0"
        Me.optTL_0.Header = "Draw Tubes as Circles"
        Me.optTL_0.IsChecked = True
        Me.optTL_0.IsEnabled = True
        Me.optTL_0.Visibility = Windows.Visibility.Visible

        ' 
        ' optTL_1
        ' 
        Me.optTL_1.Name = "_optTL_1"
        Me.optTL_1.Header = "Draw Tubes as Crosses"
        Me.optTL_1.IsChecked = False
        Me.optTL_1.IsEnabled = True
        Me.optTL_1.Visibility = Windows.Visibility.Visible

        '
        'optTL_2
        '
        Me.optTL_2.Name = "_optTL_2"
        Me.optTL_2.Header = "Draw End Tubes as Circles"
        Me.optTL_2.IsChecked = False
        Me.optTL_2.IsEnabled = True
        Me.optTL_2.Visibility = Windows.Visibility.Visible


        '
        'optTL_3
        '   
        Me.optTL_3.Name = "_optTL_3"
        Me.optTL_3.Header = "Draw Border"
        Me.optTL_3.IsChecked = True
        Me.optTL_3.IsEnabled = True
        Me.optTL_3.Visibility = Windows.Visibility.Visible

        '
        'optTL_4
        '
        Me.optTL_4.Name = "_optTL_4"
        Me.optTL_4.Header = "Draw Dimensions"
        Me.optTL_4.IsChecked = True
        Me.optTL_4.IsEnabled = True
        Me.optTL_4.Visibility = Windows.Visibility.Visible


        '
        'optTL_5
        '
        Me.optTL_5.Name = "_optTL_5"
        Me.optTL_5.Header = "Display Titles"
        Me.optTL_5.IsChecked = True
        Me.optTL_5.IsEnabled = True
        Me.optTL_5.Visibility = Windows.Visibility.Visible


        '
        'optTL_6
        '
        Me.optTL_6.Name = "_optTL_6"
        Me.optTL_6.Header = "Display Details"
        Me.optTL_6.IsChecked = True
        Me.optTL_6.IsEnabled = True
        Me.optTL_6.Visibility = Windows.Visibility.Visible


        '
        'optTL_7
        '   
        Me.optTL_7.Name = "_optTL_7"
        Me.optTL_7.Header = "Display Geometry Table"
        Me.optTL_7.IsChecked = True
        Me.optTL_7.IsEnabled = False
        Me.optTL_7.Visibility = Windows.Visibility.Collapsed

        '
        'optTL_8
        '
        Me.optTL_8.Name = "_optTL_8"
        Me.optTL_8.Header = "Display Design Spec Block"
        Me.optTL_8.IsChecked = True
        Me.optTL_8.IsEnabled = False
        Me.optTL_8.Visibility = Windows.Visibility.Collapsed


        '
        'mnuHelp
        '   
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Header = "_Help"
        Me.mnuHelp.IsChecked = False
        Me.mnuHelp.IsEnabled = True
        Me.mnuHelp.Visibility = Windows.Visibility.Visible

        'Move options to submenu
        Me.mnuOptions.Items.Add(Me.optTL_0)
        Me.mnuOptions.Items.Add(Me.optTL_1)
        Me.mnuOptions.Items.Add(Me.optTL_2)
        Me.mnuOptions.Items.Add(Me.optTL_3)
        Me.mnuOptions.Items.Add(Me.optTL_4)
        Me.mnuOptions.Items.Add(Me.optTL_5)
        Me.mnuOptions.Items.Add(Me.optTL_6)
        Me.mnuOptions.Items.Add(Me.optTL_7)
        Me.mnuOptions.Items.Add(Me.optTL_8)

        'Move save, print, copy, options and help to a context menu
        Me.mnuPopup.Items.Add(Me.mnuSaveAs)
        Me.mnuPopup.Items.Add(Me.mnuPrint)
        Me.mnuPopup.Items.Add(Me.mnuCopy)
        Me.mnuPopup.Items.Add(Me.mnuOptions)
        Me.mnuPopup.Items.Add(Me.mnuHelp)
    End Sub
#End Region

#Region "event"
    Private ReadOnly Property optTL(ByVal index As Integer) As System.Windows.Controls.MenuItem
        Get
            If index = 0 Then
                optTL = Me.optTL_0
            ElseIf index = 1 Then
                optTL = Me.optTL_1
            ElseIf index = 2 Then
                optTL = Me.optTL_2
            ElseIf index = 3 Then
                optTL = Me.optTL_3
            ElseIf index = 4 Then
                optTL = Me.optTL_4
            ElseIf index = 5 Then
                optTL = Me.optTL_5
            ElseIf index = 6 Then
                optTL = Me.optTL_6
            ElseIf index = 7 Then
                optTL = Me.optTL_7
            ElseIf index = 8 Then
                optTL = Me.optTL_8
            End If
        End Get
    End Property

    Public Sub optTL_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optTL_0.Click, optTL_1.Click, optTL_2.Click, optTL_3.Click, optTL_4.Click, optTL_5.Click, optTL_6.Click, optTL_7.Click, optTL_8.Click
        Dim menuItem As System.Windows.Controls.MenuItem = DirectCast(eventSender, System.Windows.Controls.MenuItem)
        '  Find index of the menu item clicked
        If menuItem Is Me.optTL_0 Then
            Me.optTL(0).IsChecked = Me.optTL(0).IsChecked = False
            If Me.optTL(0).IsChecked Then
                Me.optTL(1).IsChecked = False
                Me.optTL(2).IsChecked = False
            End If
            STDrawings1.Diagram.Cls()
            Me.DrawTubesAsCircles(Me.optTL(0).IsChecked)
        ElseIf menuItem Is Me.optTL_1 Then
            Me.optTL(1).IsChecked = Me.optTL(1).IsChecked = False
            If Me.optTL(1).IsChecked Then
                Me.optTL(0).IsChecked = False
                Me.optTL(2).IsChecked = False
            End If
            STDrawings1.Diagram.Cls()
            Me.DrawTubesAsCrosses(Me.optTL(1).IsChecked)
        ElseIf menuItem Is Me.optTL_2 Then
            Me.optTL(2).IsChecked = Me.optTL(2).IsChecked = False
            If Me.optTL(2).IsChecked Then
                Me.optTL(0).IsChecked = False
                Me.optTL(1).IsChecked = False
            End If
            STDrawings1.Diagram.Cls()
            Me.DrawTubesAsCirclesAndCrosses(Me.optTL(2).IsChecked)
        ElseIf menuItem Is Me.optTL_3 Then
            Me.optTL(3).IsChecked = Me.optTL(3).IsChecked = False
            STDrawings1.Diagram.Cls()
            Me.DrawBorder(Me.optTL(3).IsChecked)
        ElseIf menuItem Is Me.optTL_4 Then
            Me.optTL(4).IsChecked = Me.optTL(4).IsChecked = False
            STDrawings1.Diagram.Cls()
            Me.DrawDimensions(Me.optTL(4).IsChecked)
        ElseIf menuItem Is Me.optTL_5 Then
            Me.optTL(5).IsChecked = Me.optTL(5).IsChecked = False
            STDrawings1.Diagram.Cls()
            Me.DisplayTubeLayoutTitles(Me.optTL(5).IsChecked)
        ElseIf menuItem Is Me.optTL_6 Then
            Me.optTL(6).IsChecked = Me.optTL(6).IsChecked = False
            Me.DisplayTubeDetails(Me.optTL(6).IsChecked)
        ElseIf menuItem Is Me.optTL_7 Then
            Me.optTL(7).IsChecked = Me.optTL(7).IsChecked = False
            Me.STDrawings1.DisplayGeometryTable = Me.optTL(7).IsChecked
            STDrawings1.Diagram.Cls()
            Me.STDrawings1.Display()
        ElseIf menuItem Is Me.optTL_8 Then
            Me.optTL(8).IsChecked = Me.optTL(8).IsChecked = False
            Me.STDrawings1.DisplayDesignSpecBlock = Me.optTL(8).IsChecked
            STDrawings1.Diagram.Cls()
            Me.STDrawings1.Display()
        End If


    End Sub
#End Region

    Public Sub mnuHelp_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuHelp.Click
        Dim contextId As String = ""

        If IsNumeric(Me.Tag) Then
            contextId = Me.Tag
        End If

        mApp.ATVService.DisplayHtmlHelpLink(contextId)
    End Sub

    ''' <summary>
    ''' Action for print menu.
    ''' It happens when print a var tube layout in shell drawing.
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Public Sub mnuPrint_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuPrint.Click
        STDrawings1.PrintPicture()
    End Sub

    ''' <summary>
    ''' Action for copy menu.
    ''' It happens when copy a var tube layout in shell drawing.
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Public Sub mnuCopy_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuCopy.Click
        STDrawings1.Copy()
    End Sub
    Private Sub AddPart(eventSender As System.Object, eventArgs As TubeLayoutCategoryEventArgs) Handles TubeLayoutDataEditor1.AddPart
        STDrawings1.AddPart(eventArgs.TubeLayoutCategory)
    End Sub

    Private Sub DeletePart(eventSender As System.Object, eventArgs As TubeLayoutCategoryEventArgs) Handles TubeLayoutDataEditor1.DeletePart
        STDrawings1.DeletePart(eventArgs.TubeLayoutCategory, eventArgs.index)
    End Sub

    ''' <summary>
    ''' Action for saveAs menu.
    ''' It happens when save a var tube layout in shell drawing.
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Public Sub mnuSaveAs_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles mnuSaveAs.Click
        Dim iReturn As Integer
        Dim eExportType As ATVSTDrawings.STDrawings.eDrawingType

        Dim fileOpenSaveAsDialog As Microsoft.Win32.SaveFileDialog = New Microsoft.Win32.SaveFileDialog()
        fileOpenSaveAsDialog.DefaultExt = "png"
        fileOpenSaveAsDialog.Filter = "PNG Files (*.png)|*.png|Bitmap Files (*.bmp)|*.bmp|JPEG Files (*.jpg)|*.jpg|GIF Files (*.gif)|*.gif|TIFF Files (*.tif)|*.tif|Windows Media Photo Files (*.wdp)|*.wdp|DXF Files (*.dxf)|*.dxf"
        fileOpenSaveAsDialog.FileName = ""

        Dim result? As Boolean = fileOpenSaveAsDialog.ShowDialog()
        If result Then
            Select Case fileOpenSaveAsDialog.FilterIndex
                Case 1
                    eExportType = ATVSTDrawings.STDrawings.eDrawingType.PNG
                Case 2
                    eExportType = ATVSTDrawings.STDrawings.eDrawingType.BMP
                Case 3
                    eExportType = ATVSTDrawings.STDrawings.eDrawingType.JPEG
                Case 4
                    eExportType = ATVSTDrawings.STDrawings.eDrawingType.GIF
                Case 5
                    eExportType = ATVSTDrawings.STDrawings.eDrawingType.TIFF
                Case 6
                    eExportType = ATVSTDrawings.STDrawings.eDrawingType.HDPhoto
                Case 7
                    eExportType = ATVSTDrawings.STDrawings.eDrawingType.DXF
            End Select

            Try
                If System.IO.File.Exists(fileOpenSaveAsDialog.FileName) Then
                    System.IO.File.Delete(fileOpenSaveAsDialog.FileName)
                End If
                iReturn = STDrawings1.SavePictureAs(eExportType, fileOpenSaveAsDialog.FileName)
            Catch Ex As Exception
                MessageBox.Show(Ex.Message)
            End Try

        End If



    End Sub
#End Region

#Region "button"

    ''' <summary>
    ''' Action for Layout button.
    ''' It happens when layout for shell drawing.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub layoutButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles layoutButton.Click
        Me.STDrawings1.Initialize()

        Me.STDrawings1.DBSys2Exchanger.Reset(True)
        Me.STDrawings1.DBSys2Exchanger.LoadXML(oldExchangerXMLElement)
        Me.STDrawings1.DBSys2Exchanger = STDrawings1.DBSys2Exchanger
        Me.STDrawings1.TubeLayoutDataChanged = True

        mApp.CheckData()
        SetData()
        STDrawings1.ZoomToFit()

    End Sub

    ''' <summary>
    ''' Action for add button.
    ''' It happens when add part for shell drawing.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub addButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles addButton.Click
        TubeLayoutDataEditor1.Add()
        CheckCounts(m_OldCategory)
        mApp.CheckData()
        SetData()

    End Sub

    ''' <summary>
    ''' Action for delete button.
    ''' It happens when delete part for shell drawing.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub deleteButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles deleteButton.Click
        TubeLayoutDataEditor1.Delete()
        CheckCounts(m_OldCategory)
        mApp.CheckData()
        SetData()
    End Sub
#End Region

#Region "TubeLayoutDataEditor1_Change, TubeLayoutDataEditor1_ClickWithHighLight "

    ''' <summary>
    ''' Action for Change.
    ''' It happens when change for Data.
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub TubeLayoutDataEditor1_Change(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TubeLayoutDataEditor1.Change
        STDrawings1.Initialize()

        STDrawings1.DBSys2Exchanger = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger")

        mApp.CheckData()


        SetData()

        Dim vCategory As ATVSTDrawings.STDrawings.TubeLayoutCategory
        Dim vSelectRecordsList As List(Of Integer)

        vCategory = Me.ConvertTubeLayoutCategory(TubeLayoutDataEditor1.TubeLayoutCategory)
        vSelectRecordsList = Me.TubeLayoutDataEditor1.SelectedRecords
        For Each vSelectedIndex As Integer In vSelectRecordsList
            objTLData.ComponentType(vCategory, vSelectedIndex).Highlight = True
        Next


        DisplayTubeLayout()

    End Sub

    ''' <summary>
    ''' Action for ClickWithHighlight.
    ''' It happens when click with high light for tube layout data.
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub TubeLayoutDataEditor1_ClickWithHighLight(eventSender As System.Object, eventArgs As ATVTLEditor.ClickWithHighLightEventArgs) Handles TubeLayoutDataEditor1.ClickWithHighLight
        Dim iIndex As Short = eventArgs.Col
        Dim vCategory As ATVSTDrawings.STDrawings.TubeLayoutCategory

        Select Case eventArgs.TubeLayoutCategory
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.Baffles
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.Baffles
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.ImpingementPlate
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.ImpingementPlate
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.LongitudinalBaffle
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.LongitudinalBaffle
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.Nozzle
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.Nozzle
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.PassLayout
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.PassLayout
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.PluggedTubes
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.PluggedTubes
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.PPLaneSStrips
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.PPLaneSStrips
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.BundleRunners
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.BundleRunners
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.SealingStrips
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.SealingStrips
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.Shroud
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.Shroud
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.TieRods
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.TieRods
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.TubeLines
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.TubeLines
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.ImpingementRodLine
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.ImpingementRodLine
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.VibrationTubes
                vCategory = ATVSTDrawings.STDrawings.TubeLayoutCategory.VibrationTubes
        End Select

        With objTLData.ComponentType(vCategory, iIndex)
            .Highlight = eventArgs.Hightlight
        End With
        DisplayTubeLayout()

    End Sub

#End Region

#End Region

#Region "troubleshoot"

    Private Function ConvertTubeLayoutCategory(Category As ATVTLEditor.TubeLayoutDataEditor.eCategories) As ATVSTDrawings.STDrawings.TubeLayoutCategory
        Select Case Category
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.BundleLimits
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.BundleLimits
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.PassLayout
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.PassLayout
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.Nozzle
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.Nozzle
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.Baffles
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.Baffles
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.TieRods
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.TieRods
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.TubeLines
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.TubeLines
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.ImpingementRodLine
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.ImpingementRodLine
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.ImpingementPlate
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.ImpingementPlate
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.SealingStrips
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.SealingStrips
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.BundleRunners
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.BundleRunners
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.LongitudinalBaffle
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.LongitudinalBaffle
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.PPLaneSStrips
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.PPLaneSStrips
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.Shroud
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.Shroud
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.PluggedTubes
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.PluggedTubes
            Case ATVTLEditor.TubeLayoutDataEditor.eCategories.VibrationTubes
                Return ATVSTDrawings.STDrawings.TubeLayoutCategory.VibrationTubes
        End Select
    End Function

    Private Sub UserControl_Initialize()
        shouldSaveOldExchanger = True
        m_Loading = True
        mMouseArea = 0
        ' Zooming In/out initialization
        m_FirstTime = True

        mClientTop = 0
        cmbCategories.Items.Add("Baffles")
        cmbCategories.Items.Add("Tube Lines")
        cmbCategories.Items.Add("Tierods")
        cmbCategories.Items.Add("Sealing Strips")
        cmbCategories.Items.Add("PP Lane S Strips")
        cmbCategories.Items.Add("Plugged Tubes")
        cmbCategories.Items.Add("Vibration Tubes")
        cmbCategories.Items.Add("Bundle Limits")
        cmbCategories.Items.Add("Pass Regions")
        cmbCategories.Items.Add("Nozzles")
        cmbCategories.Items.Add("Impingement Plate")
        cmbCategories.Items.Add("Impingement Rod Lines")
        cmbCategories.Items.Add("Longitudinal Baffle")
        cmbCategories.Items.Add("Bundle Runners")
        cmbCategories.SelectedIndex = 0
        m_Loading = False
        ' initialize old category
        ' Need to do this here in order to enable setup code executed after this routine
        ' but before a real category is programmatically selected from cmbCategories
        m_OldCategory = -1
    End Sub

    Private Sub UserControl_InitProperties()
        m_DrawingName = ""
        m_ObjectName = ""
        m_Editable = True
    End Sub

    Private Sub UserControl_ReadProperties(ByRef PropBag As Object)
        m_DrawingName = PropBag.ReadProperty("DrawingName", "")
        m_ObjectName = PropBag.ReadProperty("ObjectName", "")
        m_Editable = PropBag.ReadProperty("Editable", True)
    End Sub

    Private Function TubeLayoutData(ByRef NewCategory As ATVSTDrawings.STDrawings.TubeLayoutCategory, Optional ByRef OldCategory As ATVSTDrawings.STDrawings.TubeLayoutCategory = -1) As Integer
        With TubeLayoutDataEditor1
            ' If OldCategory <> -1, deselect all highlighted components before changing categories.
            ' Need to make sure that we deselect all highlighted components before editting, because number of geometries might change
            ' therefore making it difficult to go back and forth between categories and remember which components are highlighted.
            If (OldCategory <> -1) Then
                STDrawings1.DeselectAllHighlightedComponents(OldCategory)
            End If

            .DataSource = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger")
            .TubeLayoutCategory = NewCategory
            .MaxVisibleCols = 6
            ' This will allow non-editable diagrams to not show the in-place editor
            .Editable = m_Editable
            .Display()
        End With

        'unit's convert
        ' Code Nudge to disable unconditionally
        Nudge1.Visibility = Visibility.Collapsed
        Dim uomCls As ATVInterfacesVB.IATVUOMCls = mApp.ATVService.GetUom("LengthShort")
        Dim DisplayUnitTypes As Short = uomCls.DefaultUOM(mApp.UomSet - 1)
        Nudge1.UnitsString = uomCls.GetUomString(DisplayUnitTypes)

        ' Disable Add and Delete buttons
        ' move check counts to here
        CheckCounts(NewCategory)

    End Function

    ''' <summary>
    ''' Action for PrintMe.
    ''' It happens when print diagram.
    ''' </summary>
    ''' <param name="hdcPrint, Left, Top, Width, Height"></param>
    ''' <returns>integer.</returns>
    ''' <remarks></remarks>
    Public Function PrintMe(ByRef hdcPrint As Integer, ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer

        ' Make call to STDrawings1.Draw routine
        If (STDrawings1.hMf <> 0) Then
            Dim fXConversion As Single
            Dim fYConversion As Single

            Dim printerSettings1 As System.Drawing.Printing.PrinterSettings = New System.Drawing.Printing.PrinterSettings()
            fXConversion = printerSettings1.DefaultPageSettings.PrinterResolution.X
            fYConversion = 1440 / fXConversion

            STDrawings1.PrintToDeviceContext(hdcPrint, nLeft / fYConversion, nTop / fYConversion, nWidth / fYConversion, nHeight / fYConversion)
            ' Finish off call
            Return nTop + nHeight
        Else
            Return nTop
        End If
    End Function

    ''' <summary>
    ''' Action for GetBottom.
    ''' It happens when get bottom for diagram.
    ''' </summary>
    ''' <param name="nTop"></param>
    ''' <returns>integer.</returns>
    ''' <remarks></remarks>
    Public Function GetBottom(ByRef nTop As Integer) As Integer
        Dim ratio As Integer
        If STDrawings1.hMf <> 0 Then
            ratio = CInt(STDrawings1.PreferredAspectRatio * 10757)

            ' Return vertical placement of bottom edge
            Return nTop + ratio
        Else
            Return -1
        End If

    End Function

    Public Function CopyDrawingToClipboard() As Integer
        STDrawings1.Copy()
    End Function

    Private Function CF(ByVal x As Double, ByRef units_measure As Short, Optional ByRef vType As String = "Length", Optional ByRef Inverse As Boolean = False) As Double
        Dim uomCls As ATVInterfacesVB.IATVUOMCls
        Dim uomString As String

        uomCls = mApp.ATVService.GetUom(vType)
        If uomCls Is Nothing Then
            Exit Function
        End If

        Select Case vType
            Case "Pressure"
                Select Case units_measure
                    Case 1
                        uomString = "psi"
                    Case 2
                        uomString = "bar"
                    Case 3
                        uomString = "kgf/cm2"
                End Select
            Case "Temperature"
                If units_measure = 1 Then
                    uomString = "F"
                Else
                    uomString = "C"
                End If
            Case "LengthShort"
                If units_measure = 1 Then
                    uomString = "in"
                ElseIf units_measure = 4 Then
                    uomString = "in"
                Else
                    uomString = "mm"
                End If
            Case "LengthLong"
                Select Case units_measure
                    Case 1, 7
                        uomString = "ft"
                    Case 2, 3, 6
                        uomString = "mm"
                    Case 4
                        uomString = "in"
                    Case 5
                        uomString = "cm"
                    Case 8, 9
                        uomString = "m"
                End Select
            Case Else
                Select Case units_measure
                    Case 1, 4, 7
                        uomString = "in"
                    Case 2, 3, 5, 6, 8, 9
                        uomString = "mm"
                End Select
        End Select

        With uomCls
            If Inverse Then
                CF = .ConvertUnit(x, .DefaultUOM(9), .GetUOMIndex(uomString))
            Else
                CF = .ConvertUnit(x, .GetUOMIndex(uomString), .DefaultUOM(9))
            End If
        End With
    End Function

    Public Function ForceUpdate() As Integer
        If Not mApp.Engine Is Nothing Then
            mApp.Engine.TubeLayout.RootGroup = mApp.Objects(m_ObjectName).Value.GetProperty("DBS2Exchanger")
            mApp.Engine.TubeLayout.ForceCopyToCommonBlock()
            mApp.CheckData()
        End If
    End Function

    Private Function CheckCounts(ByRef mCategory As ATVSTDrawings.STDrawings.TubeLayoutCategory)
        Dim lowCount, highCount, currentCount, nozzleCount As Short

        Dim objBundle As ATVDB2Exchanger.TubeBundle
        objBundle = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle

        ' Make sure that both Add and Delete buttons are disabled by default
        Me.addButton.IsEnabled = False
        Me.deleteButton.IsEnabled = False
        ' Check counts here so that add and delete buttons can be enabled or disabled
        Select Case mCategory
            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.BundleLimits
                ' No changes
            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.PassLayout
                If m_Editable Then
                    ' Only show nudge arrows for pass layout
                    Nudge1.Visibility = Visibility.Visible
                End If

            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.Nozzle

            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.Baffles

            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.TieRods
                currentCount = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle.TieRod.Count
                ' Enable tie rod add or delete even if tie rods were added or deleted in Define screen
                ' Do this by getting the count directly from TubeBundle
                objBundle = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle
                lowCount = objBundle.Template.GroupRefs("TieRod").LowCountLimit
                highCount = objBundle.Template.GroupRefs("TieRod").HighCountLimit

                ' Enable buttons
                If currentCount < highCount And m_Editable Then
                    Me.addButton.IsEnabled = True
                End If

                If currentCount <> lowCount And m_Editable Then
                    Me.deleteButton.IsEnabled = True
                End If

                If m_Editable Then
                    ' Only show nudge arrows for pass layout
                    Nudge1.Visibility = Visibility.Visible
                End If

            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.TubeLines

            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.ImpingementRodLine

            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.ImpingementPlate
                currentCount = 0
                Dim vNozzle As Nozzles = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").HXShell.Nozzle
                Dim nozzleNum As Short = vNozzle.Count
                For nozzleNum = 1 To vNozzle.Count

                    ' Check to make sure that impingement plate is on a tube use type
                    If vNozzle(nozzleNum).ImpingementPlate.Count > 0 And vNozzle(nozzleNum).NozzleUse.useTypeValue = ATVDB2Exchanger.ExchangerPackage.NozzleUseType.Tube Then
                        Dim _ImpingementPlates As ATVDB2Exchanger._ImpingementPlates
                        _ImpingementPlates = vNozzle(nozzleNum).ImpingementPlate

                        Dim impPlateNum As Short = 0
                        For impPlateNum = 1 To _ImpingementPlates.Count
                            currentCount = currentCount + 1
                        Next

                        _ImpingementPlates = Nothing
                    End If
                Next
                vNozzle = Nothing

                lowCount = 0
                highCount = 1

                ' Enable buttons
                If currentCount < highCount And m_Editable Then
                    Me.addButton.IsEnabled = True
                End If

                If currentCount <> lowCount And m_Editable Then
                    Me.deleteButton.IsEnabled = True
                End If

                If m_Editable Then
                    ' Only show nudge arrows for pass layout
                    Nudge1.Visibility = Visibility.Visible
                End If

            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.SealingStrips
                currentCount = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle.SStripPeripheral.Count
                objBundle = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle

                lowCount = objBundle.Template.GroupRefs("SStripPeripheral").LowCountLimit
                highCount = objBundle.Template.GroupRefs("SStripPeripheral").HighCountLimit

                ' Enable buttons
                If currentCount < highCount And m_Editable Then
                    Me.addButton.IsEnabled = True
                End If

                If currentCount <> lowCount And m_Editable Then
                    Me.deleteButton.IsEnabled = True
                End If

                If m_Editable Then
                    ' Only show nudge arrows for pass layout
                    Nudge1.Visibility = Visibility.Visible
                End If

            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.BundleRunners
                currentCount = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle.BundleRunner.Count
                objBundle = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle

                lowCount = objBundle.Template.GroupRefs("BundleRunner").LowCountLimit
                highCount = objBundle.Template.GroupRefs("BundleRunner").HighCountLimit

                ' Enable buttons
                If currentCount < highCount And m_Editable Then
                    Me.addButton.IsEnabled = True
                End If

                If currentCount <> lowCount And m_Editable Then
                    Me.deleteButton.IsEnabled = True
                End If

                If m_Editable Then
                    ' Only show nudge arrows for pass layout
                    Nudge1.Visibility = Visibility.Visible
                End If

            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.LongitudinalBaffle
                currentCount = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle.LongitudinalBaffle.Count
                objBundle = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle

                lowCount = objBundle.Template.GroupRefs("LongitudinalBaffle").LowCountLimit
                highCount = objBundle.Template.GroupRefs("LongitudinalBaffle").HighCountLimit

                ' Enable buttons
                If currentCount < highCount And m_Editable Then
                    Me.addButton.IsEnabled = True
                End If

                If currentCount <> lowCount And m_Editable Then
                    Me.deleteButton.IsEnabled = True
                End If

            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.PPLaneSStrips
                currentCount = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle.SStripCentral.Count
                objBundle = mApp.Objects.Item(m_ObjectName).Value.GetProperty("DBS2Exchanger").TubeBundle

                lowCount = objBundle.Template.GroupRefs("SStripCentral").LowCountLimit
                highCount = objBundle.Template.GroupRefs("SStripCentral").HighCountLimit

                ' Enable buttons
                If currentCount < highCount And m_Editable Then
                    Me.addButton.IsEnabled = True
                End If

                If currentCount <> lowCount And m_Editable Then
                    Me.deleteButton.IsEnabled = True
                End If

                If m_Editable Then
                    ' Only show nudge arrows for pass layout
                    Nudge1.Visibility = Visibility.Visible
                End If

            Case ATVSTDrawings.STDrawings.TubeLayoutCategory.Shroud

        End Select
    End Function

    Private Function GetComboBoxItemText(ByVal index As Integer) As String
        If index < 0 OrElse index > cmbCategories.Items.Count - 1 Then
            Return String.Empty
        End If

        Dim item As Object = cmbCategories.Items(index)
        If TypeOf item Is System.Windows.Controls.ComboBoxItem Then
            Return item.Content.ToString()
        Else
            Return item.ToString()
        End If
    End Function
    Private Function GetLastComboBoxItemText() As String
        Return GetComboBoxItemText(cmbCategories.Items.Count - 1)
    End Function

    Private Sub innerBorder_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles innerBorder.SizeChanged
    End Sub

    Public Sub ResetBorderThickness()
        STDrawings1.BorderThickness = New Thickness(0)
        Me.Margin = New Thickness(18, 0, 18, 0)
        Me.optTL(3).IsChecked = False
        STDrawings1.Diagram.Cls()
        Me.DrawBorder(Me.optTL(3).IsChecked)
    End Sub

#End Region

#Region "Add new element"

#Region "access"
    Public Event DrawingNameChange()
    Public Property Editable_Renamed() As Boolean
        Get
            Editable_Renamed = m_Editable
        End Get
        Set(value As Boolean)
            m_Editable = value
            TubeLayoutDataEditor1.Editable = value
        End Set
    End Property

    ''' <summary>
    ''' Get and set FirstTime boolean flag
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Set function is only called in UC_Exchanger control</remarks>
    Public Property FirstTime() As Boolean
        Get
            ' return static variable
            FirstTime = m_FirstTime
        End Get
        Set(value As Boolean)
            m_FirstTime = value
        End Set
    End Property

    ' Provide way to roll back subcomponent collapse
    Public ReadOnly Property TubeCount() As Short
        Get
            Return STDrawings1.TubeCount
        End Get
    End Property

    ' Provide way to get STDrawings class from outside
    Public ReadOnly Property STDrawings() As ATVSTDrawings.STDrawings
        Get
            Return Me.STDrawings1
        End Get
    End Property

#End Region

    Private Sub vibrationButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles vibrationButton.Click
        ' Disable vibration for French TASC
        If mApp.GetScalar("ShlType").Value = 9 Then
            Exit Sub
        End If

        Me.optTL(6).IsChecked = Me.optTL(6).IsChecked = False
        Me.DisplayTubeDetails(Me.optTL(6).IsChecked)
        If Me.optTL(6).IsChecked Then
            Me.cmbCategories.SelectedIndex = 6
        End If
    End Sub

#End Region

    Public Sub Dispose()
        RemoveHandler STDrawings1.TubeLayoutComponentHighLighted, AddressOf STDrawings1_TubeLayoutComponentHighLighted
        RemoveHandler STDrawings1.ExcelEnabled, AddressOf STDrawings1_ExcelEnabled
        RemoveHandler STDrawings1.Change, AddressOf STDrawings1_Change
        RemoveHandler STDrawings1.MouseRightButtonDown, AddressOf STDrawings1_MouseRightButtonDown
        RemoveHandler STDrawings1.ShellZoomChanged, AddressOf ATVTubeLayoutDrawing_ShellZoomChanged
        If mApp IsNot Nothing Then RemoveHandler mApp.RunStarted, AddressOf mApp_RunStarted
    End Sub
End Class
