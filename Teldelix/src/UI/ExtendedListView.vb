Namespace Teldelix.UI
''' <summary>
''' A ListView that moves and removes its selected items. Moved items stay selected.
''' </summary>
Public Class ExtendedListView
    Inherits ListView

    ''' <summary> Gets or sets a value indicating whether the user can edit the item text in place. </summary>
    Public Property Editable() As Boolean
        Get
            Return LabelEdit
        End Get
        Set(ByVal value As Boolean)
            LabelEdit = value
        End Set
    End Property

    Public ReadOnly Property CanMoveUp() As Boolean
        Get
            ' Relies on SelectedIndices being in ascending order, so entry 0 is the topmost
            ' selected row. Nothing can move up once that row is row 0.
            Return SelectedIndices.Count > 0 AndAlso SelectedIndices(0) > 0
        End Get
    End Property

    Public ReadOnly Property CanMoveDown() As Boolean
        Get
            ' Likewise the last entry is the lowest selected row, which must sit above the final
            ' row.
            Return SelectedIndices.Count > 0 AndAlso _
                SelectedIndices(SelectedIndices.Count - 1) < Items.Count - 1
        End Get
    End Property

    Public Sub RemoveSelection()
        For Each item As ListViewItem In GetSelection()
            Items.Remove(item)
        Next
    End Sub

    Public Sub MoveSelectionUp()
        If Not CanMoveUp Then Exit Sub
        ' Top row first: with rows 1 and 2 selected, row 1 goes to 0 and then row 2 goes to 1, so
        ' no item passes a selected one that is still to move.
        For Each item As ListViewItem In GetSelection()
            MoveItem(item, item.Index - 1)
        Next
    End Sub

    Public Sub MoveSelectionDown()
        If Not CanMoveDown Then Exit Sub
        Dim selection As List(Of ListViewItem) = GetSelection()
        ' Bottom row first. With rows 0 and 1 of three selected, row 1 goes to 2 and then row 0
        ' goes to 1. In top-first order the two rows would swap and then swap back.
        selection.Reverse()
        For Each item As ListViewItem In selection
            MoveItem(item, item.Index + 1)
        Next
    End Sub

    Private Function GetSelection() As List(Of ListViewItem)
        Dim selection As New List(Of ListViewItem)
        For Each index As Integer In SelectedIndices
            selection.Add(Items(index))
        Next
        Return selection
    End Function

    ''' <summary>
    ''' Removing the item drops its selection, so it is selected again after the insert.
    ''' </summary>
    Private Sub MoveItem(ByVal item As ListViewItem, ByVal index As Integer)
        BeginUpdate()
        Items.Remove(item)
        Items.Insert(index, item)
        item.Selected = True
        EndUpdate()
    End Sub
End Class
End Namespace
