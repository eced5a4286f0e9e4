' Builds a stacked editor for the public properties of an item type, with one child control for
' each property whose type has a registered Definition, and keeps the selected objects in step
' with those controls. InitControls creates the controls once, from the first object's property
' descriptors, and records a Binder for each property name. SetSelectedObjects then loads the
' first selected object's values into those controls. When a control reports a change, its Binder
' writes the new value by reflection into every selected object, and PropertyControl raises
' ValueChanged. SetSelectedObjects must run before any edit, since Binder reads the
' SelectedObjects array it stores.
Imports System.ComponentModel
Imports System.Reflection

Namespace Teldelix.ComponentModel
<ToolboxItem(False)> Public Class PropertyControl : Inherits Control : Implements IEditor

    ''' <summary>
    ''' Maps a property's Type to the Definition that names the control that edits it and the
    ''' settings to apply to that control. Only Boolean and String are registered in the
    ''' constructor, so properties of other types get no control.
    ''' </summary>
    Private Definitions As New Hashtable
    Private ItemType As Type

    Public Sub New(ByVal itemType As Type)
        Me.ItemType = itemType
        ' Each Definition's default string is a comma-separated list of Name=Value control
        ' settings, which InitControls applies. The String entry has none.
        Definitions(GetType(Boolean)) = _
            New Definition(GetType(Boolean), GetType(PropertyCheckBox), _
            "FlatStyle=System")
        Definitions(GetType(String)) = _
            New Definition(GetType(String), GetType(LabelTextBox), _
            "")
    End Sub

    Private SelectedObjects() As Object
    Private Properties As System.ComponentModel.PropertyDescriptorCollection
    ''' <summary>
    ''' Binders keyed by property name. InitControls fills it, and SetSelectedObjects looks entries
    ''' up in it.
    ''' </summary>
    Private Binders As New Hashtable

    ''' <summary>
    ''' objects must hold at least one element. Controls are built from and filled with objects(0)
    ''' only, while edits are later written to all of them.
    ''' </summary>
    Public Sub SetSelectedObjects(ByVal objects() As Object) Implements IEditor.SetSelectedObjects

        Me.SelectedObjects = objects

        Dim firstObject As Object = objects(0)
        Me.InitControls(firstObject)
        Dim type As Type = firstObject.GetType

        Dim binder As Binder
        For Each propertyDescriptor As System.ComponentModel.PropertyDescriptor In _
            Me.Properties
            binder = CType(Me.Binders(propertyDescriptor.Name), Binder)
            If binder Is Nothing Then Continue For
            ' Values are read by reflection on the first object's runtime type, using the
            ' descriptor's name.
            binder.ControlInterface.Value = _
                type.GetProperty(propertyDescriptor.Name).GetValue(objects(0), Nothing)
        Next

    End Sub

    Public Sub InitControls(ByVal o As Object)

        ' Controls are built only while this control has no children, so later selections reuse
        ' the layout and Properties taken from the first object ever passed.
        If Me.Controls.Count = 0 Then

            Dim typeConverter As TypeConverter = _
                TypeDescriptor.GetConverter(Me.ItemType)
            ' A converter that supplies properties can tailor them to the instance o. Otherwise
            ' the static properties of ItemType are used.
            If typeConverter IsNot Nothing AndAlso _
                typeConverter.GetPropertiesSupported Then
                Me.Properties = typeConverter.GetProperties(o)
            Else
                Me.Properties = TypeDescriptor.GetProperties(Me.ItemType)
            End If

            For Each propertyDescriptor As System.ComponentModel.PropertyDescriptor In _
                Me.Properties
                Dim defaultValuesAttribute As DefaultValuesAttribute = _
                    CType(propertyDescriptor.Attributes(GetType(DefaultValuesAttribute)), DefaultValuesAttribute)
                Dim definition As Definition = _
                    Me.Definitions(propertyDescriptor.PropertyType)
                ' A property of a type with no definition, such as Integer, gets no control.
                If definition Is Nothing Then Continue For
                Dim binder As New Binder
                binder.PropertyControl = Me
                binder.Definition = definition
                binder.PropertyName = propertyDescriptor.Name
                Me.Binders(binder.PropertyName) = binder
                ' A DefaultValuesAttribute on the property replaces the type's default settings
                ' rather than merging with them.
                If defaultValuesAttribute IsNot Nothing Then
                    binder.DefaultValues = defaultValuesAttribute.DefaultValues
                Else
                    binder.DefaultValues = binder.Definition.DefaultValues
                End If

                ' ControlType needs a parameterless constructor and must implement IEditorControl,
                ' or the creation or the cast fails.
                binder.ControlInstance = _
                    Activator.CreateInstance(binder.Definition.ControlType)
                binder.ControlInterface = CType(binder.ControlInstance, IEditorControl)
                binder.ControlInstance.Width = Me.Width
                binder.ControlInstance.Text = propertyDescriptor.DisplayName
                binder.ControlInstance.Anchor = AnchorStyles.Top Or _
                    AnchorStyles.Left Or AnchorStyles.Right
                ' Stacks controls vertically: top is the sum of every existing child's height plus
                ' 5 for each. After two 20-pixel controls, the next one goes at 50.
                Dim top As Integer = 0
                For Each control As Control In Me.Controls
                    top += control.Height + 5
                Next
                binder.ControlInstance.Top = top
                ' Each non-empty setting, such as FlatStyle=System, is split at '=' by StringHelp.
                ' The named control property is found by reflection, and the text is converted to
                ' that property's type by its TypeConverter.
                For Each setting As String In binder.DefaultValues.Split(","c)
                    If setting <> "" Then
                        Dim propertyInfo As PropertyInfo = _
                            binder.Definition.ControlType.GetProperty(StringHelp.GetLeft(setting, "="))

                        propertyInfo.SetValue(binder.ControlInstance, _
                           TypeDescriptor.GetConverter(propertyInfo.PropertyType).ConvertFrom(StringHelp.GetRight(setting, "=")), _
                           Nothing)
                    End If
                Next
                ' The handler is attached only after the default settings are applied, so changes
                ' made while applying them reach no handler.
                AddHandler binder.ControlInterface.ValueChanged, _
                    AddressOf binder.ControlValueChanged
                Me.Controls.Add(binder.ControlInstance)
            Next
        End If
    End Sub

    Public Class Definition
        Public ValueType As Type
        Public ControlType As Type
        Public DefaultValues As String
        Public Sub New(ByVal valueType As Type, ByVal controlType As Type, _
            ByVal defaultValues As String)
            Me.ValueType = valueType
            Me.ControlType = controlType
            Me.DefaultValues = defaultValues
        End Sub
    End Class

    Public Class Binder
        Public Definition As Definition
        Public PropertyName As String
        Public ControlInstance As Control
        Public ControlInterface As IEditorControl
        Public PropertyControl As PropertyControl
        Public DefaultValues As String

        ''' <summary>
        ''' Pushes the control's current value into the named property of every selected object,
        ''' then raises the owner's ValueChanged once.
        ''' </summary>
        Public Sub ControlValueChanged()
            For Each item As Object In Me.PropertyControl.SelectedObjects
                item.GetType.GetProperty(Me.PropertyName).SetValue( _
                    item, Me.ControlInterface.Value, Nothing)
            Next
            Me.PropertyControl.RaiseValueChanged()
        End Sub

    End Class

    Public Event ValueChanged() Implements IEditor.ValueChanged
    Public Sub RaiseValueChanged() Implements IEditor.RaiseValueChanged
        RaiseEvent ValueChanged()
    End Sub

End Class
End Namespace
