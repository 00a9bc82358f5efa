' A small working replacement for the tube layout data editor: the parts of one category of the exchanger as
' columns, numbered as in their collection, with a row for each value the data model keeps for them (lengths in the
' unit the user works in). Values are typed in when Editable; a column's header selects the part; Add, Delete and
' the nudge arrows change the parts.

Public Class TubeLayoutDataEditor
    Inherits UserControl

    ''' <summary>The categories of parts, named and numbered as the drawing's.</summary>
    Public Enum eCategories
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

    Public Event AddPart(sender As Object, e As TubeLayoutCategoryEventArgs)
    Public Event DeletePart(sender As Object, e As TubeLayoutCategoryEventArgs)
    Public Event Change(sender As Object, e As EventArgs)
    Public Event ClickWithHighLight(sender As Object, e As ClickWithHighLightEventArgs)

    Private Const LabelWidth As Double = 170
    Private Const ColumnWidth As Double = 90

    Private mApp As IATVApp
    Private mShownCategory As Integer = -1
    Private ReadOnly mTable As New Grid()
    Private ReadOnly mScroller As New ScrollViewer With {.Content = mTable, .HorizontalScrollBarVisibility = ScrollBarVisibility.Auto,
                                                         .VerticalScrollBarVisibility = ScrollBarVisibility.Disabled}
    Private ReadOnly mHeaders As New Dictionary(Of Integer, Button)

    Public Sub New()
        Content = mScroller
    End Sub

    Public Property DataSource As Exchanger
    Public Property TubeLayoutCategory As eCategories
    Public Property MaxVisibleCols As Integer
    Public Property Editable As Boolean

    ''' <summary>The numbers of the selected columns.</summary>
    Public ReadOnly Property SelectedRecords As New List(Of Integer)

    Public Sub SetApp(app As IATVApp)
        mApp = app
    End Sub

    Public Sub Display()
        If mShownCategory <> TubeLayoutCategory Then SelectedRecords.Clear()
        mShownCategory = TubeLayoutCategory
        mTable.Children.Clear()
        mTable.RowDefinitions.Clear()
        mTable.ColumnDefinitions.Clear()
        mHeaders.Clear()

        Dim parts As IPartList = DataSource?.Parts(TubeLayoutCategory.ToString())
        Dim count As Integer = If(parts Is Nothing, 0, parts.Count)
        SelectedRecords.RemoveAll(Function(col) col > count)
        If count = 0 Then Return

        mScroller.MaxWidth = LabelWidth + MaxVisibleCols * ColumnWidth
        mTable.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(LabelWidth)})
        mTable.RowDefinitions.Add(New RowDefinition())
        Dim units As IATVUOMCls = LengthUnits()
        Dim unitText As String = " (" & units.GetUomString(units.DefaultUOM(mApp.UomSet - 1)) & ")"
        For Each value As PartValue In PartValue.All(parts.Part(1))
            mTable.RowDefinitions.Add(New RowDefinition())
            Place(New TextBlock With {.Text = value.Name & If(value.IsLength, unitText, "")}, mTable.RowDefinitions.Count - 1, 0)
        Next

        For col As Integer = 1 To count
            Dim column As Integer = col
            mTable.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(ColumnWidth)})
            mHeaders(column) = New Button With {.Content = column.ToString()}
            AddHandler mHeaders(column).Click, Sub() ToggleColumn(column)
            Place(mHeaders(column), 0, column)
            MarkColumn(column)

            Dim row As Integer = 0
            For Each value As PartValue In PartValue.All(parts.Part(column))
                Dim box As New TextBox With {.Text = ShownText(value), .IsReadOnly = Not Editable}
                AddHandler box.LostFocus, Sub() WriteValue(value, box)
                row += 1
                Place(box, row, column)
            Next
        Next
    End Sub

    Private Sub Place(element As UIElement, row As Integer, column As Integer)
        Grid.SetRow(element, row)
        Grid.SetColumn(element, column)
        mTable.Children.Add(element)
    End Sub

    Private Function LengthUnits() As IATVUOMCls
        Return mApp.ATVService.GetUom("LengthShort")
    End Function

    ''' <summary>A length from the model's unit into the unit the user works in, or back.</summary>
    Private Function ConvertLength(length As Double, toShownUnit As Boolean) As Double
        Dim units As IATVUOMCls = LengthUnits()
        Dim kept As Integer = units.DefaultUOM(9)
        Dim shown As Integer = units.DefaultUOM(mApp.UomSet - 1)
        Return If(toShownUnit, units.ConvertUnit(length, kept, shown), units.ConvertUnit(length, shown, kept))
    End Function

    Private Function ShownText(value As PartValue) As String
        Return If(value.IsLength, ConvertLength(value.Value, True), value.Value).ToString("G10")
    End Function

    ''' <summary>Writes a changed value typed into a box into the part; a value that is not a number is not written.</summary>
    Private Sub WriteValue(value As PartValue, box As TextBox)
        Dim typed As Double
        If box.Text <> ShownText(value) AndAlso Double.TryParse(box.Text, typed) Then
            value.Value = If(value.IsLength, ConvertLength(typed, False), typed)
            RaiseEvent Change(Me, EventArgs.Empty)
        End If
        box.Text = ShownText(value)
    End Sub

    Private Sub ToggleColumn(col As Integer)
        Dim state As Boolean = Not SelectedRecords.Contains(col)
        SetColumnHighlight(col, state)
        RaiseEvent ClickWithHighLight(Me, New ClickWithHighLightEventArgs(col, TubeLayoutCategory, state))
    End Sub

    ''' <summary>Selects or unselects a column, and marks it so.</summary>
    Public Sub SetColumnHighlight(col As Integer, state As Boolean)
        SelectedRecords.Remove(col)
        If state Then SelectedRecords.Add(col)
        If mHeaders.ContainsKey(col) Then MarkColumn(col)
    End Sub

    Private Sub MarkColumn(col As Integer)
        If SelectedRecords.Contains(col) Then
            mHeaders(col).Background = SystemColors.HighlightBrush
        Else
            mHeaders(col).ClearValue(BackgroundProperty)
        End If
    End Sub

    Public Sub Add()
        RaiseEvent AddPart(Me, New TubeLayoutCategoryEventArgs(TubeLayoutCategory, 0))
    End Sub

    ''' <summary>Deletes the selected part (the first selected, where there are several); nothing when none is.</summary>
    Public Sub Delete()
        If SelectedRecords.Count = 0 Then Return
        Dim index As Integer = SelectedRecords(0)
        SelectedRecords.Clear()
        RaiseEvent DeletePart(Me, New TubeLayoutCategoryEventArgs(TubeLayoutCategory, index))
    End Sub

    ''' <summary>Moves the position of each selected part by the step, typed in the unit the user works in.</summary>
    Public Sub NudgeButtons_Updated(stepText As String, e As ButtonClickEventArgs)
        Dim stepLength As Double
        If SelectedRecords.Count = 0 OrElse Not Double.TryParse(stepText, stepLength) Then Return
        stepLength = ConvertLength(stepLength, False)
        Dim parts As IPartList = DataSource.Parts(TubeLayoutCategory.ToString())
        For Each col As Integer In SelectedRecords
            For Each value As PartValue In PartValue.All(parts.Part(col))
                If value.Name = "X" Then value.Value += stepLength * e.DX
                If value.Name = "Y" Then value.Value += stepLength * e.DY
            Next
        Next
        Display()
        RaiseEvent Change(Me, EventArgs.Empty)
    End Sub
End Class

Public Class TubeLayoutCategoryEventArgs
    Inherits EventArgs

    Public Sub New(category As TubeLayoutDataEditor.eCategories, index As Integer)
        TubeLayoutCategory = category
        Me.index = index
    End Sub

    Public ReadOnly Property TubeLayoutCategory As TubeLayoutDataEditor.eCategories
    ''' <summary>The part's 1-based number in its collection (0 for a part to add).</summary>
    Public ReadOnly Property index As Integer
End Class

Public Class ClickWithHighLightEventArgs
    Inherits EventArgs

    Public Sub New(col As Integer, category As TubeLayoutDataEditor.eCategories, state As Boolean)
        Me.Col = col
        TubeLayoutCategory = category
        Hightlight = state
    End Sub

    Public ReadOnly Property Col As Integer
    Public ReadOnly Property TubeLayoutCategory As TubeLayoutDataEditor.eCategories
    Public ReadOnly Property Hightlight As Boolean
End Class
