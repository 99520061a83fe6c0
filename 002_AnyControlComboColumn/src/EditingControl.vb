Option Compare Text

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Windows.Forms.Layout
Imports Microsoft.Win32



''' <summary>
''' Hidden from the designer toolbox because it only works hosted as a grid cell editor.
''' </summary>
<ToolboxItem(False)> _
Public Class EditingControl
    Inherits Control
    Implements IDataGridViewEditingControl

    ''' <summary>
    ''' Keeps only the horizontal part of the nine cell alignments, e.g. BottomRight gives Right.
    ''' Any other value is reported through ErrMsg and gives Left.
    ''' </summary>
    Public Shared Function TranslateAlignment(ByVal align As DataGridViewContentAlignment) As HorizontalAlignment
        Try
            Select Case align
                Case DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.BottomLeft
                    Return HorizontalAlignment.Left
                Case DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.BottomCenter
                    Return HorizontalAlignment.Center
                Case DataGridViewContentAlignment.TopRight, DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.BottomRight
                    Return HorizontalAlignment.Right
            End Select

            ' Reached only when no case matched, so unsupported values go through the same ErrMsg
            ' path.
            Throw New ArgumentException("Error: Invalid Content Alignment!")
        Catch ex As Exception
            ErrMsg(ex)
        End Try

        Return HorizontalAlignment.Left
    End Function

    <DefaultValue("")> _
    Public Overrides Property Text() As String
        Get
            Try
                ' The hosted control's text wins; the base text is only used while no control is
                ' assigned.
                If _Control IsNot Nothing Then Return _Control.Text
                Return MyBase.Text
            Catch ex As Exception
                ErrMsg(ex)
                Return ""
            End Try
        End Get

        Set(ByVal value As String)
            Try
                ' Nothing is stored as "" so the comparison below and the control never see a
                ' null.
                If value Is Nothing Then value = ""
                ' Option Compare Text makes this comparison case-insensitive, so a change only in
                ' letter case is skipped. Skipping an equal value avoids a TextChanged that would
                ' mark the cell dirty.
                If (_Control Is Nothing) OrElse (_Control.Text = value) Then Exit Property

                '------------------------------------------
                ' The next block was added in 2009 to solve a 3rd-party bug lacking value-display in autocomplete edit
                _Control.ResetText()    'Alteraçao desde 2009
                ' ResetText and this assignment can each raise TextChanged on the hosted control,
                ' and each marks the cell dirty.
                _Control.Text = value
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Property name of the control that holds the control's value
    ''' </summary>
    <DefaultValue("Text")> _
    Public Property ValuePropertyName() As String = "Text"

    ''' <summary>
    ''' Property name of the control holding the "has value" flag (Changing Control Property Values to Match Nullable Data Types)
    ''' </summary>
    <DefaultValue("")> _
    Public Property HasValuePropertyName() As String = ""

    ''' <summary>
    ''' The real control used to edit
    ''' </summary>
    Protected WithEvents _Control As Control

    <TypeConverter(GetType(ControlConverter))> _
    Public Property Control() As Control
        Get
            Return _Control
        End Get
        Set(ByVal value As Control)
            Try
                ' Removes the previously hosted control so the wrapper never holds more than one
                ' child.
                Controls.Clear()
                ' Because the field is WithEvents, assigning it moves the TextChanged handler to
                ' the new control. Assigning Nothing fails on the next line, and the error goes to
                ' ErrMsg.
                _Control = value
                _Control.Margin = Padding.Empty
                MyBase.Padding = Padding.Empty
                Margin = Padding.Empty
                ' With margins and padding at zero, Fill makes the hosted control cover the whole
                ' editor area.
                _Control.Dock = DockStyle.Fill
                Controls.Add(_Control)
                ' The control might arrive hidden, so it is forced visible.
                _Control.Visible = True
            Catch ex As Exception
                ErrMsg(ex)

            End Try
        End Set
    End Property

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        Try
            MyBase.OnVisibleChanged(e)
            ' The grid shows and hides the editing control; the hosted child stays visible, so it
            ' appears with the wrapper.
            If _Control IsNot Nothing Then _Control.Visible = True
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        Try
            MyBase.OnTextChanged(e)

            ' Every text change counts as an edit. The grid is told only once it has assigned
            ' itself through EditingControlDataGridView.
            EditingControlValueChanged = True
            If EditingControlDataGridView IsNot Nothing Then EditingControlDataGridView.NotifyCurrentCellDirty(True)
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

#Region "IDataGridViewEditingControl Members"

    ''' <summary>
    ''' Called by the DataGridView when it is necessary to apply the grid cell style to the editing control.
    ''' </summary>
    ''' <param name="dataGridViewCellStyle">The cell style to be applied.</param>
    Protected Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl

    End Sub

    ''' <summary>
    ''' Gets or sets the hosting DataGridView instance for this control
    ''' </summary>
    <DefaultValue(GetType(DataGridView), "Nothing")> _
    <Bindable(False)> _
    <Browsable(False)> _
    Private Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView

    ''' <summary>
    ''' Gets or sets the formatted value of the editing control.
    ''' </summary>
    Public Overridable Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' Checked before the value property, so a cleared flag gives "" whatever the value
            ' property holds.
            Try
                '------------------------------------
                ' If the "has value" flag is avail and disabled: Exit
                If Not String.IsNullOrEmpty(HasValuePropertyName) AndAlso Not CBool(ControlConverter.PropertyValue(_Control, HasValuePropertyName, True)) Then Return ""

                '------------------------------------
                ' Value not provided? Return the regular editcontrol text
                If ValuePropertyName = "Text" Then Return Text

                '--------------------------------------
                ' Retrieve the PropertyDescriptor for the ValuePropertyName property (ex.: ".AutoValue", ".Value, etc")
                Dim controlProperties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(_Control.GetType)
                ' Lookup ignores case, so "value" also finds a property named Value.
                Dim controlValueProp As PropertyDescriptor = controlProperties.Find(ValuePropertyName, True)

                '------------------------------------
                ' Try to read the value (ex.: control.value, control.text, control.autovalue)
                '   into a string (passing it by the property TypeConverter or ToString())
                If controlValueProp IsNot Nothing Then
                    Dim objValue As Object = controlValueProp.GetValue(_Control)
                    If controlValueProp.Converter Is Nothing Then
                        Return objValue.ToString
                    Else
                        ' The property's own TypeConverter formats the value with the current
                        ' culture, e.g. a DateTime becomes culture-formatted date text.
                        Return controlValueProp.Converter.ConvertTo(objValue, GetType(String))
                    End If
                Else
                    ' An unknown property name gives Nothing instead of an error.
                    Return Nothing
                End If
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try
        End Get

        Set(ByVal value As Object)
            Try
                '------------------------------------
                ' Set the "hasvalue" flag (if provided)
                '------------------------------------
                If Not String.IsNullOrEmpty(HasValuePropertyName) Then
                    ' Nothing or DBNull only clears the flag. The value property is left alone, so
                    ' the control keeps its previous value.
                    If value Is Nothing OrElse TypeOf value Is DBNull OrElse (value.GetType.Name = "Nullable`1" AndAlso value.ToString = "") Then
                        ControlConverter.PropertyValue(_Control, HasValuePropertyName, Nothing) = False
                        Exit Property
                    End If
                End If

                ' The grid's null text "" leaves a value property other than Text alone (Mono's grid
                ' hands it in again after InitializeEditingControl).
                If ValuePropertyName <> "Text" AndAlso "".Equals(value) Then Exit Property

                '------------------------------------
                ' Text is the value property: set the text and exit
                '------------------------------------
                If ValuePropertyName = "Text" Then
                    ' In text mode a null value is shown as empty text.
                    If value Is Nothing Then
                        Text = ""
                    Else
                        Text = value.ToString
                    End If
                    Exit Property
                End If

                '--------------------------------------
                ' Retrieve the PropertyDescriptor for the ValuePropertyName property (ex.: ".AutoValue", ".Value, etc")
                Dim controlProperties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(_Control.GetType)
                Dim controlValueProp As PropertyDescriptor = controlProperties.Find(ValuePropertyName, True)

                '--------------------------------------
                ' Get a converter to/from the control (passing it by the PropertyDescriptor.Converter)
                If (value IsNot Nothing) AndAlso (value.GetType Is GetType(String)) AndAlso (controlValueProp IsNot Nothing) AndAlso (controlValueProp.Converter IsNot Nothing) Then
                    ' Only string input is converted, e.g. "12" to Int32 for a numeric Value
                    ' property. Other types go to SetValue unchanged, so they must already match
                    ' the property type.
                    value = controlValueProp.Converter.ConvertFrom(value)
                End If

                '--------------------------------------
                ' Set the control's value
                If controlValueProp IsNot Nothing Then
                    ' When the property name is not found, the value is dropped without an error.
                    controlValueProp.SetValue(_Control, value)
                End If
            Catch ex As Exception
                ErrMsg(ex)

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Not used. Implemented with an internal property. No need for row tracking.
    ''' </summary>
    <Browsable(False)> _
    <DefaultValue(0)> _
    <Bindable(False)> _
    Private Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex

    ''' <summary>
    ''' Gets or sets a value indicating whether the value of the editing control differs from the original value. Set every time the text changes.
    ''' </summary>
    <DefaultValue(False)> _
    <Bindable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged

    ''' <summary>
    ''' Keys listed here are always kept by the editor instead of the grid.
    ''' </summary>
    <DefaultValue(GetType(Keys()), "Nothing")> _
    Public Property InputProcessKeys() As Keys()

    ''' <summary>
    ''' Event raising so that host can process filtering
    ''' </summary>
    Public Event FormWantsInputKey As KeyEventHandler
    Protected Overridable Overloads Function WantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean
        Try
            If InputProcessKeys IsNot Nothing Then
                ' keyData includes modifiers, so a listed Enter does not match Shift+Enter.
                If Array.IndexOf(InputProcessKeys, keyData) >= 0 Then
                    Return True
                End If
            End If

            ' Without a FormWantsInputKey handler, Handled stays False and the grid keeps the key.
            Dim e As New KeyEventArgs(keyData)
            RaiseEvent FormWantsInputKey(Me, e)
            Return e.Handled
        Catch ex As Exception
            ErrMsg(ex)
            Return False
        End Try
    End Function

    Private Function EditingControlWantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        Return WantsInputKey(keyData, dataGridViewWantsInputKey)
    End Function

    Private ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return _Control.Cursor
        End Get
    End Property

    Protected Overridable Overloads Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object
        Return EditingControlFormattedValue
    End Function

    Private Function IDataGridViewEditingControl_GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return GetEditingControlFormattedValue(context)
    End Function

    ''' <summary>
    ''' Clearing the flag at edit start means only text changes after this point count as edits.
    ''' </summary>
    Protected Overridable Overloads Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean)
        EditingControlValueChanged = False
    End Sub

    Private Sub IDataGridViewEditingControl_PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        PrepareEditingControlForEdit(selectAll)
    End Sub

    ''' <summary>
    ''' Gets the value indicating whether the editing control must be repositioned when its EditingControlValueChanged property value changes.
    ''' </summary>
    Protected Overridable ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            ' False tells the grid never to move or resize the editor when its value changes.
            Return False
        End Get
    End Property

#End Region

    Private Sub OnControlTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _Control.TextChanged
        Try
            ' Raising the wrapper's own TextChanged marks the cell dirty for changes typed into
            ' the hosted control.
            OnTextChanged(e)

            '----------------------------------------------------
            ' 2009: Foram acionados mecanismos para que "Text" seja uma proriedade que considere o "Value" menos o "DisplayMember"
            If _Control IsNot Nothing Then
                MyBase.Text = _Control.Text
            End If
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hosts the given control right away through the Control setter.
    ''' </summary>
    Public Sub New(ByVal vControl As Control)
        MyBase.New()

        Control = vControl
    End Sub

    ''' <summary>
    ''' Leaves no control hosted; until Control is set, Text falls back to the base text.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub
End Class
