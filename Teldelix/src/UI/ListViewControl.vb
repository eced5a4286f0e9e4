Namespace Teldelix.UI
''' <summary> A control that wraps a ListView and adds some up/down/add/remove/edit buttons. </summary>
Partial Public Class ListViewControl

    ''' <summary> The components contained by the control. </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary> Add event handler for clicking the Add button. </summary>
    Public Event ButtonClickAdd()
    ''' <summary> Edit event handler for clicking the Edit button. Also raised when a selected item is double clicked. </summary>
    Public Event ButtonClickEdit()

    ''' <summary>
    ''' The values are stored here because Visible reads False while the parent is hidden, so the
    ''' buttons cannot report the setting.
    ''' </summary>
    Private ShowEditButtonValue As Boolean = True
    Private ShowUpDownValue As Boolean = True

    ''' <summary> Initializes a new instance of the ListViewControl class. </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary> Gets or sets a value indicating whether the Edit button shows. </summary>
    <System.ComponentModel.DefaultValue(True)> _
    Property ShowEditButton() As Boolean
        Get
            Return ShowEditButtonValue
        End Get
        Set(ByVal value As Boolean)
            ShowEditButtonValue = value
            bEdit.Visible = value
        End Set
    End Property

    ''' <summary> Gets or sets a value indicating whether the Up and Down buttons show. </summary>
    <System.ComponentModel.DefaultValue(True)> _
    Property ShowUpDown() As Boolean
        Get
            Return ShowUpDownValue
        End Get
        Set(ByVal value As Boolean)
            ShowUpDownValue = value
            bUp.Visible = value
            bDown.Visible = value

            ' sort automatically when up/down hidden 
            ' So the user can still see the list sorted which is nice
            If value Then
                ' no sorting, so the items keep the order set with up/down
                lv.Sorting = Windows.Forms.SortOrder.None
            Else
                ' sort ascending
                lv.Sorting = Windows.Forms.SortOrder.Ascending
            End If
        End Set
    End Property

    ''' <summary> Update the enabled state of the buttons based on the selected items. </summary>
    Public Sub UpdateControls()
        bRemove.Enabled = lv.SelectedItems.Count > 0
        bUp.Enabled = lv.CanMoveUp
        bDown.Enabled = lv.CanMoveDown
        ' Edit works on a single entry only, while Remove accepts any selection.
        bEdit.Enabled = lv.SelectedItems.Count = 1
    End Sub

    ''' <summary> A handler for the Load event. </summary>
    ''' <param name="e">The EventArgs. </param>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

        ' select the first item on load if there is one
        If lv.Items.Count > 0 Then
            lv.Items(0).Selected = True
        End If

        ' Updates the buttons directly, so their state is correct even when the list is empty and
        ' no selection event fires.
        UpdateControls()
        MyBase.OnLoad(e)
    End Sub

    ' the following methods provide event handlers for the up, down, add, remove and edit buttons
    ' they are shared with the double-click event to keep consistency and just reduce repeating code
    ' it updates the buttons on each action as they probably no longer make sense in the new state

    Private Sub bAdd_Click() Handles bAdd.Click
        ' Listeners may add items, so the buttons are refreshed after the event returns.
        RaiseEvent ButtonClickAdd()
        UpdateControls()
    End Sub

    Private Sub bRemove_Click() Handles bRemove.Click
        lv.RemoveSelection()
        UpdateControls()
    End Sub

    Private Sub bUp_Click() Handles bUp.Click
        lv.MoveSelectionUp()
        UpdateControls()
    End Sub

    Private Sub bDown_Click() Handles bDown.Click
        lv.MoveSelectionDown()
        UpdateControls()
    End Sub

    Private Sub bEdit_Click() Handles bEdit.Click
        RaiseEvent ButtonClickEdit()
        UpdateControls()
    End Sub

    Private Sub lv_SelectedIndexChanged() Handles lv.SelectedIndexChanged
        UpdateControls()
    End Sub

    ''' <summary> Event handler for double clicking in the list area.  Same as clicking add or edit. </summary>
    Private Sub lv_DoubleClick() Handles lv.DoubleClick
        ' select the same as clicking the edit/config button
        If lv.SelectedItems.Count > 0 Then
            ' PerformClick reuses the button handlers, so the button refresh also happens here.
            bEdit.PerformClick()
        Else
            bAdd.PerformClick()
        End If
    End Sub

    Protected Overrides Sub OnLayout(ByVal e As System.Windows.Forms.LayoutEventArgs)
        MyBase.OnLayout(e)

        ' Centres Up just above the middle of the control. With the designer height of 231, a
        ' margin of 3 and a button height of 24, this gives 115 - 3 - 24 = 88.
        bUp.Top = Me.Height \ 2 - bAdd.Margin.Top - bUp.Height
        ' 63 is the bottom of Remove (33 + 24 = 57) plus a 6 pixel gap, so Up never overlaps
        ' Remove on short controls.
        If bUp.Top < 63 Then
            bUp.Top = 63
        End If

        ' Down sits one button height plus two margins below Up. For example, 88 + 24 + 6 = 118.
        bDown.Top = bUp.Top + bUp.Height + bAdd.Margin.Top * 2
    End Sub

End Class
End Namespace
