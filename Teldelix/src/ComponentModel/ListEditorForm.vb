Imports System.Collections

Namespace Teldelix.ComponentModel
''' <summary>
''' The modal form of ListEditor: lb lists the items, Add and Remove change the list, and the
''' selected items are edited in a DefaultListEditorControl.
''' </summary>
Public Class ListEditorForm
    Inherits Form

    Private ItemType As Type
    Private Editor As IEditor

    Friend WithEvents lb As ListBox
    Friend WithEvents bAdd As Button
    Friend WithEvents bRemove As Button
    Friend WithEvents bOK As Button
    Friend WithEvents bCancel As Button

    Public Sub New(ByVal list As IList, ByVal itemType As Type, ByVal title As String)
        Me.ItemType = itemType
        ' Created before InitializeComponent, which casts Editor to Control and places it on the
        ' form.
        Me.Editor = New DefaultListEditorControl(itemType)
        InitializeComponent()
        Me.Text = title
        For Each o As Object In list
            lb.Items.Add(o)
        Next
        AddHandler Editor.ValueChanged, AddressOf Editor_ValueChanged
        ' Selecting the first item hands it to Editor through lb_SelectedIndexChanged. An empty
        ' list leaves nothing selected.
        If lb.Items.Count > 0 Then lb.SelectedIndex = 0
    End Sub

    Private Sub InitializeComponent()
        Dim editorControl As Control = CType(Editor, Control)
        Me.lb = New ListBox
        Me.bAdd = New Button
        Me.bRemove = New Button
        Me.bOK = New Button
        Me.bCancel = New Button
        Me.SuspendLayout()
        '
        'lb
        '
        Me.lb.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        Me.lb.IntegralHeight = False
        Me.lb.Name = "lb"
        Me.lb.Location = New Point(12, 12)
        Me.lb.SelectionMode = SelectionMode.MultiExtended
        Me.lb.Size = New Size(180, 280)
        '
        'editor
        '
        editorControl.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        editorControl.Location = New Point(204, 12)
        editorControl.Size = New Size(276, 310)
        '
        'bAdd
        '
        Me.bAdd.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Me.bAdd.Name = "bAdd"
        Me.bAdd.Location = New Point(12, 298)
        Me.bAdd.Size = New Size(87, 24)
        Me.bAdd.Text = "&Add"
        '
        'bRemove
        '
        Me.bRemove.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Me.bRemove.Name = "bRemove"
        Me.bRemove.Location = New Point(105, 298)
        Me.bRemove.Size = New Size(87, 24)
        Me.bRemove.Text = "&Remove"
        '
        'bOK
        '
        Me.bOK.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.bOK.DialogResult = DialogResult.OK
        Me.bOK.Name = "bOK"
        Me.bOK.Location = New Point(312, 334)
        Me.bOK.Size = New Size(81, 24)
        Me.bOK.Text = "OK"
        '
        'bCancel
        '
        Me.bCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        Me.bCancel.DialogResult = DialogResult.Cancel
        Me.bCancel.Name = "bCancel"
        Me.bCancel.Location = New Point(399, 334)
        Me.bCancel.Size = New Size(81, 24)
        Me.bCancel.Text = "Cancel"
        '
        'ListEditorForm
        '
        Me.AcceptButton = Me.bOK
        Me.CancelButton = Me.bCancel
        Me.ClientSize = New Size(492, 370)
        Me.Controls.Add(Me.lb)
        Me.Controls.Add(editorControl)
        Me.Controls.Add(Me.bAdd)
        Me.Controls.Add(Me.bRemove)
        Me.Controls.Add(Me.bOK)
        Me.Controls.Add(Me.bCancel)
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ResumeLayout(False)
    End Sub

    Private Sub bAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bAdd.Click
        ' lb allows several selected items, so the old selection is cleared first and only the new
        ' item ends up selected. ItemType needs a public parameterless constructor.
        lb.SelectedIndices.Clear()
        lb.SelectedIndex = lb.Items.Add(Activator.CreateInstance(ItemType))
    End Sub

    Private Sub bRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bRemove.Click
        ' The selection is copied first because removing items changes SelectedItems while it
        ' would be enumerated.
        For Each o As Object In New ArrayList(lb.SelectedItems)
            lb.Items.Remove(o)
        Next
    End Sub

    Private Sub lb_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lb.SelectedIndexChanged
        ' With nothing selected the upper bound is -1, which gives an empty array.
        Dim objects(lb.SelectedItems.Count - 1) As Object
        lb.SelectedItems.CopyTo(objects, 0)
        Editor.SetSelectedObjects(objects)
    End Sub

    ''' <summary>
    ''' Setting an item again makes the list show its new text.
    ''' </summary>
    Private Sub Editor_ValueChanged()
        ' Works on a copy of the indices taken before any item is reassigned.
        For Each index As Integer In New ArrayList(lb.SelectedIndices)
            lb.Items(index) = lb.Items(index)
        Next
    End Sub
End Class
End Namespace
