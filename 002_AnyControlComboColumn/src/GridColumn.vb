' Provides a DataGridView column that uses GridCell and holds one template control, whose type and
' properties each cell copies into its editing control. The same control is reachable three ways:
' Control takes any suitable control, NewControl and ControlText expose it only when it has no
' name, the latter as a string through ControlConverter. ValuePropertyName and
' HasValuePropertyName tell the editor which properties carry the value and the has-value flag,
' and the overridable functions let a subclass transform values for painting, editing and reading.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
<System.Drawing.ToolboxBitmap(GetType(GridColumn), "GridColumn.bmp")> _
Public Class GridColumn
    Inherits System.Windows.Forms.DataGridViewColumn
    Private _Control As Windows.Forms.Control
    ''' <summary>
    ''' Shared by every GridColumn, so the missing-control message appears at most once per process.
    ''' </summary>
    Private Shared MsgShown As Boolean
    Public Sub New()
        MyBase.New()
        CellTemplate = New GridCell
        ' Object lets the column hold values of any type.
        ValueType = GetType(Object)
    End Sub
    <EditorBrowsable(EditorBrowsableState.Advanced)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <DisplayName("EditingControl(Create New)")>
    <TypeConverter(GetType(ControlConverter))>
    <Editor(GetType(ControlEditor), GetType(UITypeEditor))>
    <DefaultValue(GetType(Windows.Forms.Control), "Nothing")>
    Public Overridable Property NewControl() As Windows.Forms.Control
        Get
            Try
                ' A named control is returned only through Control; this property returns only an
                ' unnamed one.
                If _Control Is Nothing OrElse Not String.IsNullOrEmpty(_Control.Name) Then
                    Return Nothing
                End If
                Return _Control
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try
        End Get
        Set(ByVal value As Windows.Forms.Control)
            ' Goes through the Control setter, so its checks apply here too.
            Control = value
        End Set
    End Property
    <DisplayName("EditingControl(Created in the form)")>
    <DefaultValue(GetType(Windows.Forms.Control), "Nothing")>
    Public Overridable Property Control() As Windows.Forms.Control
        Get
            Try
                If _Control Is Nothing Then
                    ' Only the first read without a control in the process shows the message;
                    ' later ones just return Nothing.
                    If MsgShown = False Then
                        MsgShown = True
                        MsgBox("Please Set Control proeprty of GridColumn")
                    End If
                End If
                Return _Control
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try
        End Get
        Set(ByVal value As Windows.Forms.Control)
            Try
                ' Nothing, the grid, any control containing the grid, or a Form is ignored and the
                ' previous control is kept, so once set the control cannot be cleared here.
                If value Is Nothing Then Exit Property
                If value Is Me OrElse value Is Me.DataGridView OrElse _
                    value.Contains(Me.DataGridView) OrElse _
                        GetType(Form).IsAssignableFrom(value.GetType) Then
                    Exit Property
                End If
                _Control = value
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property
    <Browsable(False)>
    <DefaultValue("")>
    Public Overridable Property ControlText() As String
        Get
            Try
                ' Named controls give an empty string; an unnamed one is turned into text by
                ' ControlConverter.
                If _Control Is Nothing OrElse Not String.IsNullOrEmpty(_Control.Name) Then
                    Return ""
                End If
                Dim ctlConverter As New ControlConverter
                Return ctlConverter.ConvertTo(_Control, GetType(String))
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try
        End Get
        Set(ByVal value As String)
            Try
                If value Is Nothing Then Exit Property
                Dim ctlConverter As New ControlConverter
                ' The converted control still passes the Control setter's checks.
                Me.Control = ctlConverter.ConvertFrom(value)
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Name of the editor control's property that carries the cell value; GridCell copies it to the
    ''' EditingControl at each edit start.
    ''' </summary>
    <DefaultValue("Text")>
    Public Overridable Property ValuePropertyName As String = "Text"
    ''' <summary>
    ''' Empty means the control has no has-value property, so GridCell assigns nothing for null
    ''' values.
    ''' </summary>
    <DefaultValue("")>
    Public Overridable Property HasValuePropertyName As String = ""

    Public Overridable Function EditingControlFormattedValue(Value As Object, FormattedValue As Object) As Object
        ' Default hands the grid's formatted value to the editor unchanged.
        Return FormattedValue
    End Function
    Public Overridable Function PaintFormattedValue(Value As Object, FormattedValue As Object) As String
        Try
            ' Nothing paints as an empty string; anything else as its ToString.
            If FormattedValue Is Nothing Then Return ""
            Return FormattedValue.ToString
        Catch ex As Exception
            ErrMsg(ex)
            Return ""
        End Try
    End Function
    Public Overridable Function GetValue(Value As Object) As Object
        ' Default returns the stored value unchanged.
        Return Value
    End Function
End Class
