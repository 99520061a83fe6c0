' Turns a Windows Forms control into one line of text and back, and copies one control's settings
' onto another. ConvertTo reads the control through PropertyValue(Object), which builds a table of
' the property values that differ from attribute defaults or a fresh instance, and
' CollectionString(IDictionary) joins that table as "TypeName@AssemblyName@Key:Value,...".
' ConvertFrom splits such text into a string table, and CreateInstance builds the control by
' reflection from its type and assembly names before the PropertyValue setter converts each entry
' back onto it. Collection-valued properties such as list items, selections and tree nodes take
' their own text forms through the CollectionString(ICollection, Object) pair, and Clone and Copy
' reuse the same table without going through text. Option Compare Text makes every = and <> string
' comparison and every Select Case in this class case-insensitive.
Option Compare Text

Imports System.ComponentModel

''' <summary>
''' As an ExpandableObjectConverter it lets a property grid expand a control-valued property into
''' the child properties that GetProperties returns.
''' </summary>
Public Class ControlConverter
    Inherits ExpandableObjectConverter

    ''' <summary>
    ''' Used whenever no assembly is given. Its simple name, the text before the first comma, is
    ''' also the prefix that CreateInstance puts in front of a type name without a dot.
    ''' </summary>
    Public Const WinFormsAssemblyName As String = _
         "System.Windows.Forms, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"
    ''' <summary>
    ''' These two keys are reserved in every property table: CollectionString(IDictionary) writes
    ''' them as the first two "@" fields rather than as Key:Value pairs, and ConvertFrom reads them
    ''' back from those fields.
    ''' </summary>
    Private Const c_AssemblyName As String = "AssemblyName"
    Private Const c_TypeName As String = "TypeName"

#Region "override Property"


    ''' <summary>
    ''' Returning True makes the property grid show an expand box for the control value.
    ''' </summary>
    Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
        ' The descriptors come from the value's runtime type, not from the declared property type,
        ' so a property typed Control that holds a TextBox expands into the TextBox's properties.
        Try
            If value Is Nothing Then
                ' With no value there is no runtime type to ask, so the base converter decides.
                Return MyBase.GetProperties(context, value, attributes)
            Else
                Return TypeDescriptor.GetProperties(value.GetType)
            End If

        Catch ex As Exception
            _ErrMsg.ErrMsg(ex)
            ' An error yields no properties, so the grid shows the value without children.
            Return Nothing
        End Try
    End Function

#End Region

#Region "Instance from Name List"

    ''' <summary>
    ''' True tells the designer to rebuild the whole value through CreateInstance whenever a child
    ''' property is edited, instead of setting the child on the existing object.
    ''' </summary>
    Public Overrides Function GetCreateInstanceSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Builds a new control and applies the table to it. Without a context or owner instance, as
    ''' when ConvertFrom calls it, the type comes from the TypeName and AssemblyName entries; with
    ''' an owner, the new control copies the type of the control in the owner's "Control" or
    ''' "DropDownControl" property.
    ''' </summary>
    Public Overrides Function CreateInstance(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
            ByVal propertyValues As System.Collections.IDictionary) As Object
        Try
            Dim Result As Control
            If context Is Nothing OrElse context.Instance Is Nothing Then
                ' Without a type name nothing can be built, so Nothing is returned and no entry is
                ' applied.
                Dim TypeName As String = CType(propertyValues(c_TypeName), String)
                If String.IsNullOrEmpty(TypeName) Then
                    Return Nothing
                End If
                ' An empty assembly name is replaced with WinFormsAssemblyName inside
                ' CreateInstance(String, String).
                Dim AssemblyName As String = ""
                If propertyValues.Contains(c_AssemblyName) Then
                    AssemblyName = CType(propertyValues(c_AssemblyName), String)
                End If
                Result = CType(CreateInstance(TypeName, AssemblyName), Control)

            Else
                ' Read by reflection, which also finds non-public properties; an owner without
                ' such a property gives Nothing and the next name is tried.
                Dim oControl As Control = _
                    CType(PropertyValue(context.Instance, "Control"), Control)
                If oControl Is Nothing Then
                    oControl = _
                        CType(PropertyValue(context.Instance, "DropDownControl"), Control)
                End If
                If oControl Is Nothing Then
                    Return Nothing
                End If
                ' Only the type of the existing control is reused: a new instance is built through
                ' its public parameterless constructor and the existing control is left as it is.
                Result = CType(ControlConverter.CreateInstance(oControl.GetType), Control)
            End If
            ' A type without a public parameterless constructor, or a name that does not load,
            ' ends here with Nothing.
            If Result Is Nothing Then
                Return Nothing
            End If

            'migrate Property into instance
            If propertyValues IsNot Nothing AndAlso propertyValues.Count > 0 Then
                ' The TypeName and AssemblyName entries also reach the setter, where they match no
                ' property and are passed over, unless the control happens to have properties with
                ' those names.
                PropertyValue(Result) = propertyValues
            End If
            If context IsNot Nothing Then
                'update DesignSurface
                context.OnComponentChanged()
            End If

            ' The caller receives a new object; the designer is expected to put it in place of the
            ' old value.
            Return Result
        Catch ex As Exception
            _ErrMsg.ErrMsg(ex)
            Return Nothing
        End Try
    End Function

#Region "Property Shared  from Component"

    'MSDNQuickStart: Expandalble Object Sample

    ''' <summary>
    ''' Get Property and ChildProperty String
    ''' </summary>
    Overloads Shared Property PropertyValue( _
                ByVal Component As Object, _
                Optional ByVal ComponentWithDefaultValues As Object = Nothing) As IDictionary
        Get
            ' Builds a table from property name to text, or to a nested table for content
            ' properties, holding only values that differ from their defaults.
            ' ComponentWithDefaultValues supplies defaults the attributes do not give; when left
            ' out, a fresh instance of the same type serves.
            Try
                If Component Is Nothing Then
                    Return Nothing
                End If
                If ComponentWithDefaultValues Is Nothing Then
                    ' Returns Nothing for a type without a public parameterless constructor;
                    ' defaults then come only from the parent control and DefaultValueAttribute.
                    ComponentWithDefaultValues = CreateInstance(Component.GetType)
                End If
                If ComponentWithDefaultValues IsNot Nothing AndAlso _
                    Component.GetType IsNot ComponentWithDefaultValues.GetType Then
                    ' This should not happen.
                    MsgBox("Component.GetType IsNot ComponentWithDefaultValues.GetType")
                    ' The throw is caught by the handler at the end of the getter, so the caller
                    ' gets Nothing rather than a partial table.
                    Throw New InvalidCastException()
                End If

                Dim sPropertyType As String
                Dim Props As PropertyDescriptorCollection
                ' Table that we will fill and return
                Dim PropertyValues As New Dictionary(Of String, Object)()
                ' Only a control gets the type and assembly entries. A nested object read by the
                ' recursive call yields property entries alone, which is what CollectionString
                ' expects when it writes them as "Parent.Child" keys.
                If GetType(Control).IsAssignableFrom(Component.GetType) Then
                    Dim sAssemblyName As String
                    sAssemblyName = Component.GetType.Assembly.FullName
                    sPropertyType = Component.GetType.FullName
                    ' Strips the assembly's simple name from the full type name. For example,
                    ' "System.Windows.Forms.TextBox" in "System.Windows.Forms, Version=..."
                    ' becomes "TextBox". CreateInstance adds the prefix back for names without a
                    ' dot. A type in a namespace below that keeps its full name.
                    If Component.GetType.Namespace = sAssemblyName.Substring(0, sAssemblyName.IndexOf(","c)) Then sPropertyType = sPropertyType.Replace( _
                        sAssemblyName.Substring(0, sAssemblyName.IndexOf(","c)) & ".", "")
                    ' For a TextBox this gives "TextBox", so the final text starts with
                    ' "TextBox@".
                    PropertyValues.Add(c_TypeName, sPropertyType)
                    ' Windows Forms types carry no assembly entry: the text becomes "TextBox@@..."
                    ' and ConvertFrom fills the empty field with WinFormsAssemblyName. StartsWith
                    ' here is not affected by Option Compare Text.
                    If Not sAssemblyName.StartsWith("System.Windows.Forms") Then
                        PropertyValues.Add(c_AssemblyName, sAssemblyName)
                    End If
                End If
                ' Gather the name and value of each property.
                Props = TypeDescriptor.GetProperties(Component)
                ' Each property adds at most one entry, keyed by its name, so the table never
                ' holds a name twice.
                For Each prop As PropertyDescriptor In Props
                    Dim value As Object
                    ' A property that cannot be read (some are not implemented in Mono) is
                    ' logged and left out.
                    Try
                        value = prop.GetValue(Component)
                    Catch ex As Exception
                        _ErrMsg.ErrMsg(ex)
                        Continue For
                    End Try
                    ' Null values are never written, so the setter never assigns Nothing from a
                    ' table built here.
                    If value Is Nothing Then
                        Continue For
                    End If

                    ' If the property should not be serialized, don't serialize it.
                    If prop.Attributes.Contains( _
                                New DesignerSerializationVisibilityAttribute( _
                                    DesignerSerializationVisibility.Hidden)) _
                        OrElse (prop.Attributes.Contains( _
                                        New DesignerSerializationVisibilityAttribute( _
                                          DesignerSerializationVisibility.Visible)) _
                                     AndAlso prop.IsReadOnly) Then
                        Continue For
                    End If

                    ' If prop should contains Childproperty
                    If prop.Attributes.Contains( _
                        New DesignerSerializationVisibilityAttribute( _
                            DesignerSerializationVisibility.Content)) Then
                        ' The property can serialize its content, so it contains child properties.
                        If GetType(ICollection).IsAssignableFrom(prop.PropertyType) Then

                            ' A content collection is read through CollectionString(ICollection,
                            ' Object). An empty string, as for an empty collection, a
                            ' ControlCollection or a list bound to a DataSource, adds no entry.
                            ' Content that is not a collection instead becomes a nested table
                            ' through a recursive call.
                            Dim sItems As String 'Collection item
                            sItems = CollectionString( _
                                        CType(prop.GetValue(Component), ICollection), _
                                        Component)
                            If Not String.IsNullOrEmpty(sItems) Then
                                PropertyValues.Add(prop.Name, sItems)
                            End If
                        Else
                            ' Recursively call this method to get its childproperty
                            PropertyValues.Add(prop.Name, PropertyValue(value))
                        End If
                    ElseIf prop.Attributes.Contains( _
                            New DesignerSerializationVisibilityAttribute( _
                                DesignerSerializationVisibility.Visible)) _
                             AndAlso Not prop.IsReadOnly Then

                        ' Otherwise, the property contains a simple value. Use its TypeConverter to convert it to a string         

                        ' First, determine a default value for the property.
                        Dim sDefaultValue As String = ""
                        ' The default used for comparison is chosen in this order: the parent's
                        ' value for an ambient property, then DefaultValueAttribute, then the
                        ' reference instance. If none applies, vValue stays Nothing.
                        Dim dattribute As DefaultValueAttribute = CType( _
                            prop.Attributes(GetType(DefaultValueAttribute)),  _
                            DefaultValueAttribute)
                        ' An ambient property, such as a font or color that follows the parent, is
                        ' compared with the parent's current value when ParentControlValue finds
                        ' one.
                        Dim AmbientValue As AmbientValueAttribute = CType( _
                            prop.Attributes(GetType(AmbientValueAttribute)), _
                            AmbientValueAttribute)
                        Dim vValue As Object = Nothing
                        Dim sValue As String = ""

                        ' If the property has an ambient value and the ParentControllist knows the value,
                        ' use the ParentControl ambient value as the default value.
                        If Not AmbientValue Is Nothing AndAlso _
                            ParentControlValue(Component, prop, vValue) Then

                            ' Otherwise, if the property has a default value,     use that as the default.
                        ElseIf Not dattribute Is Nothing Then
                            ' The attribute's value is used as is; the converter below turns it
                            ' into text the same way as the current value.
                            vValue = dattribute.Value

                            ' Otherwise, if the component has a DefaultValuesprovider, use its value as the default.
                        ElseIf Not ComponentWithDefaultValues Is Nothing Then
                            'componentwith shouldnot be nothing
                            Select Case prop.Name
                                ' These two always take the reference instance's value and never
                                ' look for a Default-prefixed property.
                                Case "BackColor", "ForeColor"
                                    vValue = prop.GetValue(ComponentWithDefaultValues)
                                Case Else
                                    Dim vDefValue As Object
                                    ' Looks for a property named "Default" plus the name, e.g.
                                    ' DefaultSize for Size; PropertyValue(Object, String) finds it
                                    ' even when it is protected. Without one, the reference
                                    ' instance's value serves.
                                    vDefValue = PropertyValue(Component, "Default" & prop.Name)
                                    If vDefValue Is Nothing Then
                                        vValue = prop.GetValue(ComponentWithDefaultValues)
                                    Else
                                        vValue = vDefValue
                                    End If
                            End Select
                        End If
                        ' Both values go through the same converter and culture, so the comparison
                        ' below is between two texts in one format.
                        If Not prop.Converter Is Nothing Then
                            ' If the property has a TypeConverter, use it to convert the value to a string.  

                            ' The culture is given, as Mono's converters do not default it. A
                            ' property whose converter fails is logged and left out.
                            Try
                                ' A converter that throws for either value drops this property
                                ' from the table, and the loop moves on.
                                sDefaultValue = CType(prop.Converter.ConvertTo(Nothing, Globalization.CultureInfo.CurrentCulture, _
                                        vValue, GetType(String)), String)
                                sValue = CType(prop.Converter.ConvertTo(Nothing, Globalization.CultureInfo.CurrentCulture, _
                                        value, GetType(String)), String)
                            Catch ex As Exception
                                _ErrMsg.ErrMsg(ex)
                                Continue For
                            End Try
                        ElseIf IsNumeric(value) Then
                            sValue = CDbl(value).ToString
                            sDefaultValue = CDbl(vValue).ToString
                        ElseIf IsDate(value) Then
                            ' Dates are compared to the minute, so values that differ only in
                            ' seconds count as equal and are not written.
                            sValue = CDate(value).ToString("yyyy/MM/dd HH:mm")
                            sDefaultValue = CDate(vValue).ToString("yyyy/MM/dd HH:mm")
                        Else
                            ' A missing default leaves sDefaultValue as "", so any non-empty text
                            ' is kept.
                            sValue = value.ToString
                            If Not (vValue Is Nothing) Then
                                sDefaultValue = vValue.ToString
                            End If
                        End If
                        If sValue <> sDefaultValue Then
                            ' Together with the equality check below, these six properties are
                            ' never written, so a converted or copied control keeps the new
                            ' instance's own name, position, tab order, visibility, enablement and
                            ' margin.
                            Select Case prop.Name
                                Case "Name", "Visible",
                                     "TabIndex",
                                     "Enabled",
                                     "Location",
                                     "Margin"
                                    sValue = ""
                            End Select
                        End If

                        'if Component is SimpleProperty Control
                        If GetType(Control).IsAssignableFrom(Component.GetType) Then
                            Dim oControl As Control = CType(Component, Control)
                            If oControl.Parent IsNot Nothing AndAlso _
                               value IsNot Nothing AndAlso _
                               value.GetType.Name = "Font" Then
                                If Font.Equals(CType(value, Font), oControl.Parent.Font) Then
                                    vValue = value
                                End If
                            End If
                        End If

                        ' With Option Compare Text this comparison is case-insensitive: "True" and
                        ' "true" count as equal and the property is dropped.
                        If sValue = sDefaultValue Then
                            sValue = ""
                        End If
                        ' A value whose text is "0" is dropped even when its default differs; on
                        ' reading, the new instance keeps its own default for it.
                        If sValue = "0" Then
                            sValue = ""
                        End If
                        ' Only non-empty text is stored, so a value whose text is empty never
                        ' reaches the table.
                        If Not String.IsNullOrEmpty(sValue) Then
                            PropertyValues.Add(prop.Name, sValue)
                        End If
                    End If
                Next
                ' The table is a Dictionary(Of String, Object); the setter and CollectionString
                ' depend on that exact type for nested values.
                Return PropertyValues
            Catch ex As Exception
                _ErrMsg.ErrMsg(ex)
                Return Nothing
            End Try
        End Get

        Set(ByVal PropertyValues As IDictionary)
            'get Properties from Component
            Try
                ' Applies each entry of the table to Component. Values can be text from
                ' ConvertFrom, text from this class's getter, or nested tables; each is routed by
                ' its kind and the target property's type.
                Dim sPropertyName As Object
                Dim Props As PropertyDescriptorCollection

                ' TypeDescriptor properties are used, so names match those the getter wrote.
                Props = TypeDescriptor.GetProperties(Component)

                ' Entries are applied in the table's enumeration order; a property whose setter
                ' depends on another being set first follows that order.
                For Each sPropertyName In PropertyValues.Keys
                    ' If the property is listed in Property Value(s), change it.
                    If sPropertyName Is Nothing OrElse sPropertyName.ToString = "" Then
                        ' Entries with empty keys, which ConvertFrom can produce from text such as
                        ' ":x", are passed over.
                        Continue For
                    End If

                    Dim sCollectionValue As Object
                    sCollectionValue = PropertyValues.Item(sPropertyName)
                    Dim prop As PropertyDescriptor
                    ' The search ignores case, so "text" from hand-written text matches the Text
                    ' property.
                    prop = Props.Find(CType(sPropertyName, String), True)
                    ' A "Parent.Child" key, as CollectionString writes a nested value, sets the
                    ' child on the object that the parent property holds.
                    If prop Is Nothing AndAlso CStr(sPropertyName).Contains(".") Then
                        ' The count of 2 keeps any further dots in the second part, so "A.B.C" is
                        ' split into "A" and "B.C" and the inner call splits again.
                        Dim sNames() As String = Split(CStr(sPropertyName), ".", 2)
                        PropertyValue(PropertyValue(Component, sNames(0))) = New Dictionary(Of String, String) From {{sNames(1), CStr(sCollectionValue)}}
                        Continue For
                    End If
                    ' Keys that match no property, including TypeName and AssemblyName on most
                    ' controls, are passed over.
                    If Not prop Is Nothing Then
                        If sCollectionValue Is Nothing Then
                            'do nothing
                        ElseIf GetType(IDictionary).IsAssignableFrom(sCollectionValue.GetType) Then
                            ' A nested table is applied recursively to the object the property
                            ' currently holds; the cast expects the Dictionary(Of String, Object)
                            ' form that the getter builds.
                            PropertyValue(prop.GetValue(Component)) = _
                                CType(sCollectionValue, Dictionary(Of String, Object))
                        ElseIf GetType(ICollection).IsAssignableFrom(prop.PropertyType) _
                                AndAlso TypeOf sCollectionValue Is String Then
                            ' Text for a collection property goes to the collection's own text
                            ' reader, which needs the owning control as well for list selections
                            ' and checks.
                            CollectionString(CType(prop.GetValue(Component), ICollection), _
                                                     Component) = CType(sCollectionValue, String)
                        ElseIf TypeOf sCollectionValue Is String AndAlso _
                            Not prop.PropertyType Is GetType(String) AndAlso _
                            Not prop.Converter Is Nothing Then
                            ' Strings go through the property's converter. String properties take
                            ' the text as is. The ";" that stood for the list separator is turned
                            ' back, e.g. "90; 23" for a Size. A value the converter cannot read is
                            ' logged and skipped, so the other properties are still set.
                            Try
                                prop.SetValue(Component, _
                                  prop.Converter.ConvertFrom(Nothing, Globalization.CultureInfo.CurrentCulture, _
                                    Replace(CStr(sCollectionValue), ";", Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator)))
                            Catch ex As Exception
                                _ErrMsg.ErrMsg(ex)
                            End Try
                        Else
                            ' Text read by ConvertFrom gets back the commas that CollectionString
                            ' wrote as ";". A value that cannot be set is logged and skipped.
                            If TypeOf PropertyValues Is Dictionary(Of String, String) Then sCollectionValue = Replace(CStr(sCollectionValue), ";", ",")
                            ' Values reach SetValue with no conversion, so they must already have
                            ' the property's type or a type it accepts.
                            Try
                                prop.SetValue(Component, sCollectionValue)
                            Catch ex As Exception
                                _ErrMsg.ErrMsg(ex)
                            End Try
                        End If
                    End If
                Next
            Catch ex As Exception
                _ErrMsg.ErrMsg(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Accepting String lets a user type the control's text form directly into the property grid.
    ''' </summary>
    Public Overrides Function CanConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        Try
            If sourceType Is GetType(String) Then
                Return True
            End If
            Return MyBase.CanConvertFrom(context, sourceType)
        Catch ex As Exception
            _ErrMsg.ErrMsg(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads a type by name from an assembly and builds it with its public parameterless
    ''' constructor. Any failure, including an assembly that does not load, gives Nothing without
    ''' reporting the error.
    ''' </summary>
    Public Overloads Shared Function CreateInstance(ByVal TypeName As String, _
        Optional ByVal AssemblyName As String = WinFormsAssemblyName) As Object
        Try
            If String.IsNullOrEmpty(TypeName) Then
                Return Nothing
            End If
            If String.IsNullOrEmpty(AssemblyName) Then
                ' ConvertFrom fills an empty assembly field the same way, so both paths fall back
                ' to Windows Forms.
                AssemblyName = WinFormsAssemblyName
            End If
            ' A bare name gets the assembly's simple name as namespace: "TextBox" with the default
            ' assembly becomes "System.Windows.Forms.TextBox". A name with a dot is used as given,
            ' so types in other assemblies need their full name.
            If Not TypeName.Contains(".") Then
                TypeName = Split(AssemblyName, ",")(0) & "." & TypeName
            End If
            Dim Asm As System.Reflection.Assembly
            ' Loads by the full display name given; a bare simple name also works when the runtime
            ' can resolve it.
            Asm = System.Reflection.Assembly.Load(AssemblyName)
            If Asm Is Nothing Then
                Throw New ArrayTypeMismatchException(AssemblyName & " is invalid")
            End If
            Dim value As Type
            ' This overload returns Nothing for an unknown name instead of throwing, so the check
            ' below turns that case into Nothing for the caller.
            value = Asm.GetType(TypeName)
            If value Is Nothing Then
                Throw New ArrayTypeMismatchException(AssemblyName & " is invalid")
            End If
            Return CreateInstance(value)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds an instance through the type's public parameterless constructor. A type without one,
    ''' such as a control that needs arguments, gives Nothing; an exception from the constructor is
    ''' reported and also gives Nothing.
    ''' </summary>
    Public Overloads Shared Function CreateInstance(ByVal vType As Type) As Object
        Try
            If vType Is Nothing Then
                Return Nothing
            End If
            Dim vConstructor As System.Reflection.ConstructorInfo = vType.GetConstructor(New Type() {})
            If vConstructor Is Nothing Then
                Return Nothing
            End If
            Return vConstructor.Invoke(New Object() {})
        Catch ex As Exception
            _ErrMsg.ErrMsg(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates a control from the text that ConvertTo writes.
    ''' </summary>
    ''' <param name="value">format :"TypeName@AssemblyName@Key1:Value1,Key2"</param>
    Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        ' Parses "TypeName@AssemblyName@Key:Value,..." into a Dictionary(Of String, String) and
        ' hands it to CreateInstance with no context, so the type fields decide what is built.
        Try
            If value Is Nothing OrElse Not TypeOf value Is String OrElse _
                    String.IsNullOrEmpty(CType(value, String)) Then
                Return Nothing
            End If

            Dim c As New Dictionary(Of String, String)
            Dim sArray() As String
            ' "TextBox" alone splits into one part; the ReDim below pads it to three, leaving the
            ' assembly and property parts Nothing.
            sArray = Split(CType(value, String), "@")
            If UBound(sArray) <> 2 Then
                ' The array is also cut to three parts when there are more: in "TextBox@@Text:a@b"
                ' the part after the third "@" is lost and Text becomes "a".
                ReDim Preserve sArray(2)
            End If
            ' An empty or missing assembly field, as in "TextBox@@Text:abc", becomes
            ' WinFormsAssemblyName.
            If String.IsNullOrEmpty(sArray(1)) Then
                sArray(1) = WinFormsAssemblyName
            End If
            c.Add(c_TypeName, sArray(0))
            c.Add(c_AssemblyName, sArray(1))

            Dim sProperties() As String
            Dim sProperty() As String
            ' Commas separate entries; CollectionString wrote commas inside values as ";", so
            ' "Location:10; 20" stays one entry. A Nothing part splits into a single empty item,
            ' which the loop passes over.
            sProperties = Split(sArray(2), ",")
            For i As Integer = 0 To UBound(sProperties)
                If String.IsNullOrEmpty(sProperties(i)) Then
                    Continue For
                End If
                ' An item without a colon, such as the empty one a skipped null value leaves
                ' behind, carries no value and is passed over.
                If Not sProperties(i).Contains(":") Then
                    Continue For
                End If
                ' Only the first two pieces are used, so a value containing a second ":" is cut at
                ' that colon.
                sProperty = Split(sProperties(i), ":")
                ' A key that appears twice makes Add throw; the handler below then returns Nothing
                ' for the whole text.
                c.Add(sProperty(0).Trim, sProperty(1).Trim)
            Next
            'This will call CreateInstance by Dictionary(Of String, String)
            Return CreateInstance(Nothing, c)
        Catch ex As Exception
            _ErrMsg.ErrMsg(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gives, through DefaultValue, the value of the same-named property on the control's parent,
    ''' and True when one was found. It returns False for non-controls, controls without a parent,
    ''' parents without that property, a Nothing value, or a value whose text contains "Default".
    ''' </summary>
    Private Shared Function ParentControlValue( _
            ByVal Component As Object, _
            ByVal ControlProperty As PropertyDescriptor, _
            ByRef DefaultValue As Object) As Boolean
        Try
            'if Component is not Control then return false
            If Not GetType(Control).IsAssignableFrom(Component.GetType) Then
                Return False
            End If
            Dim oControl As Control = CType(Component, Control)
            If oControl.Parent Is Nothing Then
                Return False
            End If
            Dim ParentProperties As PropertyDescriptorCollection
            Dim ParentProperty As PropertyDescriptor
            Dim vParentValue As Object
            ParentProperties = TypeDescriptor.GetProperties(oControl.Parent)
            ' The parent property is matched by name ignoring case; its type is not checked
            ' against the child's.
            ParentProperty = ParentProperties.Find(ControlProperty.Name, True)
            If ParentProperty Is Nothing Then
                Return False
            End If
            vParentValue = ParentProperty.GetValue(oControl.Parent)
            If vParentValue Is Nothing Then
                Return False
            End If
            ' Contains is an ordinal method call, so Option Compare Text does not apply here: only
            ' the exact casing "Default" rejects the value.
            If vParentValue.ToString.Contains("Default") Then
                Return False
            End If
            ' Set only when returning True; on False the caller's vValue is left as it was.
            DefaultValue = vParentValue
            Return True
        Catch ex As Exception
            _ErrMsg.ErrMsg(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Joins a property table into "TypeName@AssemblyName@Key:Value,...". A table without TypeName,
    ''' such as a nested one, gives ",Key:Value,..." with a leading comma that the nested case below
    ''' removes.
    ''' </summary>
    Overloads Shared ReadOnly Property CollectionString( _
        ByVal PropertyValues As IDictionary) As String
        Get
            Try
                Dim sValue As String
                sValue = ""
                If PropertyValues.Contains(c_TypeName) Then
                    ' For a TextBox table this starts the text as "TextBox@".
                    sValue = CType(PropertyValues(c_TypeName), String) & "@"
                    If PropertyValues.Contains(c_AssemblyName) Then
                        sValue &= CType(PropertyValues(c_AssemblyName), String)
                        ' The entry is removed from the caller's table, so the same table joined a
                        ' second time has an empty assembly field.
                        PropertyValues.Remove(c_AssemblyName)
                    End If
                    ' Without an assembly entry this gives "TextBox@@", the form ConvertFrom fills
                    ' with WinFormsAssemblyName.
                    sValue &= "@"
                End If
                Dim o As Object
                For Each o In PropertyValues.Keys
                    ' TypeName is still in the table, so it is skipped here; with Option Compare
                    ' Text the match ignores case.
                    Select Case o.ToString
                        Case c_TypeName, c_AssemblyName
                            Continue For
                    End Select
                    ' The comma is added before the null check below, so a Nothing value leaves an
                    ' empty item, which ConvertFrom passes over.
                    If Not sValue.EndsWith("@") Then
                        sValue &= ","
                    End If
                    Dim oProperty As Object
                    oProperty = PropertyValues.Item(o)
                    If oProperty Is Nothing Then
                        Continue For
                    End If
                    ' A nested table {Name:x, Size:9} under key "Font" joins to ",Name:x,Size:9";
                    ' each comma becomes ",Font." giving ",Font.Name:x,Font.Size:9", and Mid drops
                    ' the first character.
                    If GetType(IDictionary).IsAssignableFrom(oProperty.GetType) Then
                        ' Each child of a nested value is written as "Parent.Child:Value", so its
                        ' commas stay between properties.
                        sValue &= Mid(Replace(CollectionString(CType(oProperty, Dictionary(Of String, Object))), _
                            ",", "," & CType(o, String) & "."), 2)
                    Else
                        ' Commas inside a value become ";" so they do not split entries: Location
                        ' "10, 20" is written "Location:10; 20", and the setter turns ";" back
                        ' into the culture's list separator.
                        sValue &= CType(o, String) & ":" & _
                            Replace(CType(PropertyValues.Item(o), String), ",", ";")
                    End If
                Next
                ' A control with no entries gives "TextBox@@", which is trimmed to "TextBox";
                ' ConvertFrom pads the missing parts again.
                Return sValue.TrimEnd("@"c)
            Catch ex As Exception
                _ErrMsg.ErrMsg(ex)
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Appends each ";"-separated piece of the text as a string item. Items already in the list
    ''' stay, and a read-only list is left unchanged.
    ''' </summary>
    Overloads Shared WriteOnly Property CollectionString( _
               ByVal Items As IList) As String
        Set(ByVal value As String)
            Try
                Dim sArray() As String
                sArray = Split(value, ";")
                Dim sValue As String
                If Not Items.IsReadOnly Then
                    For Each sValue In sArray
                        Items.Add(sValue)
                    Next
                End If
            Catch ex As Exception
                _ErrMsg.ErrMsg(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Joins the items, each turned to text by CStr, with ";". An item CStr cannot convert throws
    ''' and makes the whole result "". An item containing ";" reads back as two items.
    ''' </summary>
    Overloads Shared ReadOnly Property CollectionString( _
               ByVal Items As ICollection) As String
        Get
            Try
                If Items Is Nothing OrElse Items.Count = 0 Then
                    Return ""
                End If
                Dim arr() As Object
                ' The array is sized from Count, which is at least 1 here because empty
                ' collections returned above.
                ReDim arr(Items.Count - 1)
                Items.CopyTo(arr, 0)
                Dim sarr() As String
                sarr = Array.ConvertAll(Of Object, String)(arr, Function(oItem As Object) CStr(oItem))
                Return Join(sarr, ";")
            Catch ex As Exception
                _ErrMsg.ErrMsg(ex)
                Return ""
            End Try
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Reads and writes a collection as text using the owning component where selections, check
    ''' states or a data source depend on it. List box items are written as
    ''' "text;selected[;checkstate]" records separated by tabs, tree nodes as tab-separated
    ''' "TreeNode: text" entries, other collections as ";"-separated text.
    ''' </summary>
    Overloads Shared Property CollectionString( _
            ByVal Items As ICollection, _
            ByVal Component As Object) As String
        Get
            Try
                If Items Is Nothing OrElse Items.Count = 0 Then
                    Return ""
                End If
                ' Child controls are not written, so a converted or copied container comes back
                ' without its children.
                If GetType(Control.ControlCollection).IsAssignableFrom(Items.GetType) Then
                    Return ""
                End If
                'Return nothing if ddwon use cbocolumn.Items.
                '!give a DataSource will data overwritten
                Dim ocontrolDataSource As Object
                ' PropertyValue(Object, String) returns Nothing for components without a
                ' DataSource property, so only a bound control skips writing its items here.
                ocontrolDataSource = PropertyValue(Component, "DataSource")
                If Not ocontrolDataSource Is Nothing Then
                    Return ""
                End If

                If GetType(ListBox.ObjectCollection).IsAssignableFrom(Items.GetType) AndAlso _
                   Not GetType(ListBox.SelectedIndexCollection).IsAssignableFrom(Items.GetType) AndAlso _
                   Not GetType(ListBox.SelectedObjectCollection).IsAssignableFrom(Items.GetType) AndAlso _
                   Not GetType(CheckedListBox.CheckedIndexCollection).IsAssignableFrom(Items.GetType) AndAlso _
                   Not GetType(CheckedListBox.CheckedItemCollection).IsAssignableFrom(Items.GetType) Then
                    ' A list box owner gives each item's selection and, for a CheckedListBox, its
                    ' check state, so the ObjectCollection branch of the setter can restore them.
                    If GetType(ListBox).IsAssignableFrom(Component.GetType) Then
                        Dim oListbox As ListBox = CType(Component, ListBox)
                        Dim sbtemp As String
                        sbtemp = ""
                        Dim i As Integer
                        i = 0
                        Dim oItem As Object
                        For Each oItem In Items
                            If oItem IsNot Nothing Then
                                If sbtemp <> "" Then
                                    sbtemp &= vbTab
                                End If
                                ' GetSelected gives "True" or "False" and CStr of the CheckState
                                ' enum gives its number, e.g. "Apple;True;1" for a selected,
                                ' checked item.
                                sbtemp &= oItem.ToString & ";" & oListbox.GetSelected(i)
                                If GetType(CheckedListBox).IsAssignableFrom(Component.GetType) Then
                                    sbtemp &= ";" & _
                                        CStr(CType(Component, CheckedListBox).GetItemCheckState(i))
                                End If
                            End If
                            ' The check follows the append, so records for indexes 0 to 101, at
                            ' most 102 items, are written before the loop stops.
                            If i > 100 Then
                                _ErrMsg.ErrMsg("Items.Count > 100", False, "", False)
                                Exit For
                            End If
                            i += 1
                        Next
                        Return sbtemp
                    Else
                        ' An ObjectCollection whose owner is not a list box is written as plain
                        ' ";"-separated text.
                        Return CollectionString(Items)
                    End If
                ElseIf GetType(TreeNodeCollection).IsAssignableFrom(Items.GetType) Then
                    ' More than 100 top-level nodes gives "" and writes no nodes at all.
                    If Items.Count > 100 Then
                        _ErrMsg.ErrMsg("Items.Count > 100", False, "", False)
                        Return ""
                    End If
                    Dim arr() As TreeNode
                    ReDim arr(Items.Count - 1)
                    Dim ttn As New TreeNodeConverter
                    CType(Items, TreeNodeCollection).CopyTo(arr, 0)
                    Dim sarr() As String
                    ' TreeNodeConverter gives "TreeNode: " plus the node's text for each top-level
                    ' node; the setter strips that prefix.
                    sarr = Array.ConvertAll(Of TreeNode, String)(arr, AddressOf ttn.ConvertToString)
                    Return Join(sarr, vbTab)

                Else
                    Return CollectionString(Items)
                End If
            Catch ex As Exception
                _ErrMsg.ErrMsg(ex)
                Return ""
            End Try
        End Get

        Set(ByVal value As String)
            ' Dispatches on the collection's type: selection and check collections change the
            ' state of items already in the list, while item collections and tree node collections
            ' append new entries. Empty text changes nothing.
            Try
                Dim sArray() As String
                If String.IsNullOrEmpty(value) Then
                    Return
                ElseIf GetType(ListBox.SelectedObjectCollection).IsAssignableFrom(Items.GetType) Then
                    If GetType(ListBox).IsAssignableFrom(Component.GetType) Then
                        ' The text holds item texts; an item is selected when its text appears
                        ' among them and deselected otherwise.
                        sArray = Split(value, ";")
                        Dim oListbox As ListBox = CType(Component, ListBox)
                        Dim i As Integer
                        For i = 0 To oListbox.Items.Count - 1
                            If Array.IndexOf(sArray, oListbox.Items(i).ToString) > -1 Then
                                oListbox.SetSelected(i, True)
                            Else
                                oListbox.SetSelected(i, False)
                            End If
                            ' As in the getter, the loop stops after index 101, so later items
                            ' keep their current selection.
                            If i > 100 Then
                                _ErrMsg.ErrMsg("Items.Count > 100", False, "", False)
                                Exit For
                            End If
                        Next
                        oListbox = Nothing
                    End If
                ElseIf GetType(ListBox.SelectedIndexCollection).IsAssignableFrom(Items.GetType) Then
                    If GetType(ListBox).IsAssignableFrom(Component.GetType) Then
                        Dim sArraybyint() As String
                        ' The text holds zero-based indexes: "0;2" selects the first and third
                        ' items and deselects the rest.
                        sArraybyint = Split(value, ";")
                        Dim oListbox As ListBox = CType(Component, ListBox)
                        Dim i As Integer
                        For i = 0 To oListbox.Items.Count - 1
                            If Array.IndexOf(sArraybyint, CType(i, String)) > -1 Then
                                oListbox.SetSelected(i, True)
                            Else
                                oListbox.SetSelected(i, False)
                            End If
                            If i > 100 Then
                                _ErrMsg.ErrMsg("Items.Count > 100", False, "", False)
                                Exit For
                            End If
                        Next
                        oListbox = Nothing
                    End If
                ElseIf GetType(CheckedListBox.CheckedItemCollection).IsAssignableFrom(Items.GetType) Then
                    If GetType(ListBox).IsAssignableFrom(Component.GetType) Then
                        ' An item is checked when its text appears in the ";"-separated list and
                        ' unchecked otherwise.
                        sArray = Split(value, ";")
                        Dim oListbox As CheckedListBox = CType(Component, CheckedListBox)
                        Dim i As Integer
                        For i = 0 To oListbox.Items.Count - 1
                            If Array.IndexOf(sArray, oListbox.Items(i).ToString) > -1 Then
                                oListbox.SetItemChecked(i, True)
                            Else
                                oListbox.SetItemChecked(i, False)
                            End If
                            If i > 100 Then
                                _ErrMsg.ErrMsg("Items.Count > 100", False, "", False)
                                Exit For
                            End If
                        Next
                        oListbox = Nothing
                    End If
                ElseIf GetType(CheckedListBox.CheckedIndexCollection).IsAssignableFrom(Items.GetType) Then
                    If GetType(ListBox).IsAssignableFrom(Component.GetType) Then
                        Dim sArraybyint() As String
                        sArraybyint = Split(value, ";")
                        Dim oListbox As CheckedListBox = CType(Component, CheckedListBox)
                        Dim i As Integer
                        For i = 0 To oListbox.Items.Count - 1
                            ' Indexes as text, e.g. "1" checks only the second item.
                            If Array.IndexOf(sArraybyint, CType(i, String)) > -1 Then
                                oListbox.SetItemChecked(i, True)
                            Else
                                oListbox.SetItemChecked(i, False)
                            End If
                            If i > 100 Then
                                _ErrMsg.ErrMsg("Items.Count > 100", False, "", False)
                                Exit For
                            End If
                        Next
                        oListbox = Nothing
                    End If
                ElseIf GetType(ListBox.ObjectCollection).IsAssignableFrom(Items.GetType) Then
                    If GetType(ListBox).IsAssignableFrom(Component.GetType) Then
                        Dim sRecord() As String
                        ' Each tab-separated record is "text;selected;checkstate" as the getter
                        ' writes it; the new items are appended after any already in the list.
                        sRecord = Split(value, vbTab)
                        Dim sArray2() As String
                        Dim oListbox As ListBox = CType(Component, ListBox)
                        Dim i As Integer
                        For i = 0 To sRecord.Length - 1
                            sArray2 = Split(sRecord(i), ";")
                            ' A record without a selected field is padded; the Nothing field
                            ' converts to False in the If below.
                            If UBound(sArray2) < 1 Then
                                ReDim Preserve sArray2(1)
                            End If
                            ' Items are added as strings, so the original item objects come back
                            ' as their text.
                            oListbox.Items.Add(sArray2(0))
                            ' The text "True" or "False" is converted to Boolean; any other text
                            ' throws and stops the remaining records.
                            If sArray2(1) Then
                                oListbox.SetSelected(i, True)
                            End If
                            If GetType(CheckedListBox).IsAssignableFrom(Component.GetType) Then
                                If UBound(sArray2) < 2 Then
                                    ReDim Preserve sArray2(2)
                                End If
                                ' A missing check state converts to 0, CheckState.Unchecked.
                                CType(Component, CheckedListBox).SetItemCheckState(i, _
                                    CInt(sArray2(2)))
                            End If
                        Next
                        oListbox = Nothing
                    ElseIf GetType(IList).IsAssignableFrom(Items.GetType) Then
                        ' An ObjectCollection whose owner is not a list box takes plain
                        ' ";"-separated items.
                        CollectionString(CType(Items, IList)) = value
                    Else
                        _ErrMsg.ErrMsg("Not Supported yet", False, "", False)
                    End If
                ElseIf GetType(TreeNodeCollection).IsAssignableFrom(Items.GetType) Then
                    Dim arr() As String
                    ' One node per tab-separated entry; each is appended after the existing
                    ' top-level nodes without children.
                    arr = Split(value, vbTab)
                    Dim arr2() As TreeNode
                    ' TreeNodeConverter reads no text, so each node is rebuilt from the
                    ' "TreeNode: text" form that the getter writes.
                    arr2 = Array.ConvertAll(Of String, TreeNode)(arr, Function(sNode) New TreeNode(If(sNode.StartsWith("TreeNode: "), sNode.Substring(10), sNode)))
                    CType(Items, TreeNodeCollection).AddRange(arr2)
                ElseIf GetType(IList).IsAssignableFrom(Items.GetType) Then
                    ' Any other writable list takes plain ";"-separated items.
                    CollectionString(CType(Items, IList)) = value
                Else
                    _ErrMsg.ErrMsg("Not Supported yet", False, "", False)
                End If
            Catch ex As Exception
                _ErrMsg.ErrMsg(ex)
            End Try
        End Set
    End Property

    Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
       ByVal culture As System.Globalization.CultureInfo, _
       ByVal value As Object, _
       ByVal destinationType As System.Type) As Object
        Try
            If destinationType Is GetType(String) AndAlso _
                Not value Is Nothing AndAlso _
                GetType(Control).IsAssignableFrom(value.GetType) Then
                Return CollectionString(PropertyValue(value))
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        Catch ex As Exception
            _ErrMsg.ErrMsg(ex)
            Return Nothing
        End Try
    End Function

#End Region '====convert From/To String====

#Region "Get/Set Property Text/Value by Name"

    ''' <summary>
    ''' Reads or writes one property by name through reflection. Public and non-public, instance,
    ''' static and inherited properties are all found, and collection-typed properties are read and
    ''' written as text through CollectionString(ICollection, Object).
    ''' </summary>
    Overloads Shared Property PropertyValue( _
                    ByVal Component As Object, _
                    ByVal sPropertyName As String, _
                    Optional ByVal DefaultValue As Object = Nothing) As Object
        Get
            Try
                If Component Is Nothing Then
                    ' A missing component, a missing property or a failed read all return the
                    ' caller's DefaultValue, Nothing unless given.
                    Return DefaultValue
                End If
                Dim PropertyInfo As Reflection.PropertyInfo
                ' A name matching more than one property, such as overloaded indexers, throws and
                ' is caught, returning DefaultValue.
                PropertyInfo = Component.GetType.GetProperty(sPropertyName, _
                     System.Reflection.BindingFlags.Instance Or _
                     System.Reflection.BindingFlags.Static Or _
                     System.Reflection.BindingFlags.Public Or _
                     System.Reflection.BindingFlags.NonPublic Or _
                     System.Reflection.BindingFlags.FlattenHierarchy)
                If PropertyInfo Is Nothing Then
                    Return DefaultValue
                End If
                ' A collection comes back as its text, so callers such as the DataSource check get
                ' a string or Nothing, never the collection itself.
                If GetType(ICollection).IsAssignableFrom(PropertyInfo.PropertyType) Then
                    Return CollectionString( _
                        CType(PropertyInfo.GetValue(Component, New Object() {}), ICollection), Component)
                End If
                Return PropertyInfo.GetValue(Component, New Object() {})
            Catch ex As Exception
                _ErrMsg.ErrMsg(ex)
                Return DefaultValue
            End Try
        End Get

        Set(ByVal value As Object)
            Try
                If Component Is Nothing Then
                    Return
                End If
                Dim PropertyInfo As Reflection.PropertyInfo
                PropertyInfo = Component.GetType.GetProperty(sPropertyName, _
                     System.Reflection.BindingFlags.Instance Or _
                     System.Reflection.BindingFlags.Static Or _
                     System.Reflection.BindingFlags.Public Or _
                     System.Reflection.BindingFlags.NonPublic Or _
                     System.Reflection.BindingFlags.FlattenHierarchy)
                If Not PropertyInfo Is Nothing Then
                    ' Text for a collection property goes to the collection text reader with the
                    ' owning component.
                    If GetType(ICollection).IsAssignableFrom(PropertyInfo.PropertyType) AndAlso _
                       TypeOf value Is String Then
                        CollectionString( _
                            CType(PropertyInfo.GetValue(Component, New Object() {}), ICollection), _
                            Component) = CType(value, String)
                    Else
                        ' Other values are assigned with no conversion, so the value must already
                        ' fit the property's type.
                        PropertyInfo.SetValue(Component, value, New Object() {})
                    End If
                End If
            Catch ex As Exception
                _ErrMsg.ErrMsg(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Clone
    ''' </summary>
    Shared Function Clone(ByVal Source As Control) As Control
        ' Returns a new control of the same type carrying the source's non-default settings, or
        ' Nothing when the type has no public parameterless constructor.
        Try
            If Source Is Nothing Then
                Return Nothing
            End If

            Dim oTarget As Control
            oTarget = CType(ControlConverter.CreateInstance(Source.GetType), Control)

            ' When the target could not be built, Copy returns at once and Clone returns Nothing.
            ControlConverter.Copy(Source, oTarget)
            Return oTarget
        Catch ex As Exception
            _ErrMsg.ErrMsg(ex)
            Return Nothing
        End Try
    End Function

    Public Overloads Shared Sub Copy(ByVal Source As Control, ByVal Target As Control)
        Try
            ' Copies only between two different objects of exactly the same type; any other pair
            ' is left unchanged.
            If Source Is Nothing OrElse Target Is Nothing OrElse _
               Source Is Target OrElse Not Source.GetType Is Target.GetType Then
                Return
            End If
            ' The getter's table goes straight to the setter without passing through text, so
            ' Name, Location and the other properties the getter leaves out are not copied.
            PropertyValue(Target) = PropertyValue(Source)

        Catch ex As Exception
            _ErrMsg.ErrMsg(ex)
        End Try
    End Sub

#End Region

End Class
