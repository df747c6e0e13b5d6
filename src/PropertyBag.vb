Imports System.ComponentModel
Imports System.Drawing.Design

' A row of a PropertyBag. Tag is its identity; the caption, description, flags and values may
' change at run time and are read again on each request of the grid.
Friend Class PropertySpec
    ''' <summary>
    ''' Raised from SpecEditor.EditValue when the grid's "..." button is pressed. The value is
    ''' ByRef, so a handler can replace it, and the replacement is what the grid receives. With no
    ''' handler, the value comes back unchanged.
    ''' </summary>
    Friend Event Editor_EditValueEvent(ByVal ps As PropertySpec, ByRef value As Object)

    ''' <summary>
    ''' Tag becomes the descriptor's name. TypeDescriptor's Find, the bag's Item and the
    ''' GetValue/SetValue handlers all identify the row by it.
    ''' </summary>
    Friend Tag As String
    ''' <summary>
    ''' Shown as the row's DisplayName, which is read live from the spec.
    ''' </summary>
    Friend Name As String
    ''' <summary>
    ''' Category and Description are copied into attributes when a SpecDescriptor is built. A change
    ''' shows once GetProperties builds new descriptors.
    ''' </summary>
    Friend Category As String
    Friend Description As String
    ''' <summary>
    ''' Read live by IsReadOnly, so a handler can lock or unlock a row between refreshes.
    ''' </summary>
    Friend [ReadOnly] As Boolean = False
    ''' <summary>
    ''' A spec with Browsable False is skipped by GetProperties. TypeDescriptor then finds no row
    ''' for it, though Item still returns it.
    ''' </summary>
    Friend Browsable As Boolean = True
    ''' <summary>
    ''' When this is set, Converter returns a SpecConverter listing these strings. Left Nothing, the
    ''' value type's own converter is used.
    ''' </summary>
    Friend Combo_Values As String()
    ''' <summary>
    ''' Used as the descriptor's PropertyType and for the fallback converter.
    ''' </summary>
    Friend ValueType As Type
    ''' <summary>
    ''' Seeds e.Value before GetValue is raised, so it is what the grid shows when no handler
    ''' answers.
    ''' </summary>
    Friend DefaultValue As Object
    ''' <summary>
    ''' Returned by GetStandardValuesExclusive. True makes the drop-down refuse typed text.
    ''' </summary>
    Private m_ComboListOnly As Boolean
    ''' <summary>
    ''' When True, Editor returns a SpecEditor, which gives the row a modal "..." button.
    ''' </summary>
    Private m_Editor As Boolean

    ''' <summary>
    ''' New specs start writable, browsable, with no drop-down and no editor button.
    ''' </summary>
    Friend Sub New(ByVal tag As String, ByVal name As String, ByVal type As Type, Optional ByVal category As String = "", Optional ByVal description As String = "", Optional ByVal defaultValue As Object = Nothing)
        Me.Tag = tag
        Me.Name = name
        Me.ValueType = type
        Me.Category = category
        Me.Description = description
        Me.DefaultValue = defaultValue
    End Sub

    ' A drop-down that also takes text typed in.
    Friend Function Combo_Setup(ByVal values As String()) As PropertySpec
        ' Returns Me so setup calls chain inside bag.Properties.Add(...).
        Combo_Values = values
        m_ComboListOnly = False
        Return Me
    End Function

    ' A drop-down list whose values are the only choices.
    Friend Function ComboList_Setup(ByVal values As String()) As PropertySpec
        ' The order matters: Combo_Setup resets the flag to False, so it must run before the flag
        ' is set True.
        Combo_Setup(values)
        m_ComboListOnly = True
        Return Me
    End Function

    ' From a Hashtable: its values, in the order of their keys, are the captions.
    Friend Function ComboList_Setup(ByVal values As Hashtable) As PropertySpec
        ' An empty table gives keys(-1), an empty array, and so an empty list. The keys must be
        ' comparable with each other for Array.Sort.
        Dim keys(values.Count - 1) As Object
        values.Keys.CopyTo(keys, 0)
        Array.Sort(keys)
        ' Example: the table {2:"c", 0:"a", 1:"b"} sorts its keys to 0, 1, 2, which gives the
        ' captions "a", "b", "c".
        Return ComboList_Setup(Array.ConvertAll(keys, Function(k) CStr(values(k))))
    End Function

    ' A "..." button that raises Editor_EditValueEvent.
    Friend Function Editor_Setup() As PropertySpec
        m_Editor = True
        Return Me
    End Function

    ''' <summary>
    ''' Derives from StringConverter, so a typed entry reaches SetValue as a string.
    ''' </summary>
    Private Class SpecConverter
        Inherits StringConverter
        Private ReadOnly m_Spec As PropertySpec

        Friend Sub New(ByVal spec As PropertySpec)
            m_Spec = spec
        End Sub

        ''' <summary>
        ''' True makes the grid show a drop-down for the row.
        ''' </summary>
        Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
            Return m_Spec.m_ComboListOnly
        End Function

        Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As StandardValuesCollection
            ' Combo_Values is read on every call, so a replaced array shows the next time the list
            ' opens.
            Return New StandardValuesCollection(m_Spec.Combo_Values)
        End Function
    End Class

    Private Class SpecEditor
        Inherits UITypeEditor
        Private ReadOnly m_Spec As PropertySpec

        Friend Sub New(ByVal spec As PropertySpec)
            m_Spec = spec
        End Sub

        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            ' Modal is the style that gives the "..." button.
            Return UITypeEditorEditStyle.Modal
        End Function

        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
            ' value passes ByRef through Editor_EditValue into the event. Whatever a handler
            ' writes is what is returned. For example, a handler appending " + 1" turns "x" into
            ' "x + 1".
            m_Spec.Editor_EditValue(value)
            Return value
        End Function
    End Class

    ''' <summary>
    ''' Private, yet SpecEditor can call it because nested classes reach their container's private
    ''' members.
    ''' </summary>
    Private Sub Editor_EditValue(ByRef value As Object)
        RaiseEvent Editor_EditValueEvent(Me, value)
    End Sub

    Friend Function Converter() As TypeConverter
        If Combo_Values Is Nothing Then Return TypeDescriptor.GetConverter(ValueType)
        ' A new converter is made on each request; it holds the spec, not a copy of the values.
        Return New SpecConverter(Me)
    End Function

    Friend Function Editor() As UITypeEditor
        If m_Editor Then Return New SpecEditor(Me)
        Return Nothing
    End Function
End Class

''' <summary>
''' Value is writable so that GetValue handlers can fill it in.
''' </summary>
Friend Class PropertySpecEventArgs
    Inherits EventArgs
    Friend ReadOnly [Property] As PropertySpec
    Friend Value As Object

    Friend Sub New(ByVal [property] As PropertySpec, ByVal value As Object)
        Me.Property = [property]
        Me.Value = value
    End Sub
End Class

' A set of specs that a PropertyGrid shows; the grid's reads and writes are handed on as the
' GetValue and SetValue events.
Friend Class PropertyBag
    Implements ICustomTypeDescriptor

    ''' <summary>
    ''' Raised with Value preset to the spec's DefaultValue. The handlers' last write to e.Value is
    ''' what the grid shows.
    ''' </summary>
    Friend Event GetValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs)
    ''' <summary>
    ''' Carries the grid's new value. The bag does not store it; the handlers must.
    ''' </summary>
    Friend Event SetValue(ByVal sender As Object, ByVal e As PropertySpecEventArgs)

    ''' <summary>
    ''' List order is row order. Specs added here appear on the next GetProperties call.
    ''' </summary>
    Friend ReadOnly Properties As New List(Of PropertySpec)

    Friend ReadOnly Property Item(ByVal tag As String) As PropertySpec
        Get
            ' Returns the first spec with that tag, or Nothing. Specs that are not Browsable are
            ' included.
            Return Properties.Find(Function(ps) ps.Tag = tag)
        End Get
    End Property

    Private Sub OnGetValue(ByVal e As PropertySpecEventArgs)
        RaiseEvent GetValue(Me, e)
    End Sub

    Private Sub OnSetValue(ByVal e As PropertySpecEventArgs)
        RaiseEvent SetValue(Me, e)
    End Sub

    Private Class SpecDescriptor
        Inherits PropertyDescriptor
        Private ReadOnly m_Bag As PropertyBag
        Private ReadOnly m_Spec As PropertySpec

        Friend Sub New(ByVal bag As PropertyBag, ByVal spec As PropertySpec)
            ' The tag is passed as the descriptor's name, so TypeDescriptor's Find(tag) locates
            ' the row.
            MyBase.New(spec.Tag, {New CategoryAttribute(spec.Category), New DescriptionAttribute(spec.Description)})
            m_Bag = bag
            m_Spec = spec
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return m_Spec.Name
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return GetType(PropertyBag)
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return m_Spec.ReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return m_Spec.ValueType
            End Get
        End Property

        Public Overrides ReadOnly Property Converter As TypeConverter
            Get
                Return m_Spec.Converter()
            End Get
        End Property

        Public Overrides Function GetEditor(ByVal editorBaseType As Type) As Object
            Dim editor As UITypeEditor = m_Spec.Editor()
            ' The spec's editor is offered only for UITypeEditor requests. Other requests, or
            ' specs without an editor, go to the base lookup.
            If editor IsNot Nothing AndAlso editorBaseType Is GetType(UITypeEditor) Then Return editor
            Return MyBase.GetEditor(editorBaseType)
        End Function

        Public Overrides Function GetValue(ByVal component As Object) As Object
            ' The component argument is not used. Tests pass Nothing.
            Dim e As New PropertySpecEventArgs(m_Spec, m_Spec.DefaultValue)
            m_Bag.OnGetValue(e)
            Return e.Value
        End Function

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            m_Bag.OnSetValue(New PropertySpecEventArgs(m_Spec, value))
        End Sub

        ''' <summary>
        ''' With no reset, the grid offers no Reset command. ShouldSerializeValue False means no
        ''' value counts as changed from its default.
        ''' </summary>
        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function

        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub

        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return False
        End Function
    End Class

    ' Built afresh on each request, so changed specs show after the grid's Refresh. Rows that
    ' are not Browsable are left out.
    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        Dim list As New List(Of PropertyDescriptor)
        For Each ps As PropertySpec In Properties
            If ps.Browsable Then list.Add(New SpecDescriptor(Me, ps))
        Next
        Return New PropertyDescriptorCollection(list.ToArray())
    End Function

    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' The attribute filter is ignored; both overloads give the same rows.
        Return GetProperties(Nothing)
    End Function

    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        ' The True argument makes TypeDescriptor read the class's own metadata instead of calling
        ' back into this descriptor, which would recurse.
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        ' Every row belongs to the bag itself, and the bag is passed on to the descriptors as
        ' component.
        Return Me
    End Function
End Class
