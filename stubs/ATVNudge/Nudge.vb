' A small working replacement for the nudge control: four arrow buttons, each raising ButtonClick with its
' direction, beside the step typed in and the unit it is in.

Public Class Nudge
    Inherits UserControl

    Public Event ButtonClick(sender As Object, e As ButtonClickEventArgs)

    Private ReadOnly mStep As New TextBox With {.Width = 50, .VerticalContentAlignment = VerticalAlignment.Center}
    Private ReadOnly mUnits As New TextBlock With {.Margin = New Thickness(4, 0, 4, 0), .VerticalAlignment = VerticalAlignment.Center}

    Public Sub New()
        Dim row As New StackPanel With {.Orientation = Orientation.Horizontal}
        For Each arrow In {("Up", 0, 1), ("Down", 0, -1), ("Left", -1, 0), ("Right", 1, 0)}
            Dim button As New Button With {.Content = arrow.Item1}
            Dim direction As New ButtonClickEventArgs(arrow.Item2, arrow.Item3)
            AddHandler button.Click, Sub() RaiseEvent ButtonClick(Me, direction)
            row.Children.Add(button)
        Next
        row.Children.Add(mStep)
        row.Children.Add(mUnits)
        Content = row
    End Sub

    ''' <summary>The step typed in.</summary>
    Public ReadOnly Property NudgeTextAsString As String
        Get
            Return mStep.Text
        End Get
    End Property

    ''' <summary>The unit the step is in, shown beside it.</summary>
    Public Property UnitsString As String
        Get
            Return mUnits.Text
        End Get
        Set(value As String)
            mUnits.Text = value
        End Set
    End Property
End Class

''' <summary>The direction of the arrow clicked: -1, 0 or 1 across (X, to the right) and up (Y).</summary>
Public Class ButtonClickEventArgs
    Inherits EventArgs

    Public Sub New(dx As Integer, dy As Integer)
        Me.DX = dx
        Me.DY = dy
    End Sub

    Public ReadOnly Property DX As Integer
    Public ReadOnly Property DY As Integer
End Class
