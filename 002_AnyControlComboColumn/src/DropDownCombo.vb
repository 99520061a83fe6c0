' Extends a TextBox with a DropDownButton docked on its right edge as a child control, created
' once in the constructor and told to use this text box as its display area; ShowButton just reads
' and writes the button's Visible flag.
Imports System.ComponentModel
Imports System.ComponentModel.Design
<ToolboxItem(True)> _
<DefaultProperty("DropDownButton")>
Public Class DropDownCombo
    Inherits System.Windows.Forms.TextBox
    Private _DropDownButton As DropDownButton
    <DefaultValue(True)>
    Public Property ShowButton As Boolean
        Get
            Return DropDownButton.Visible
        End Get
        Set(ByVal value As Boolean)
            DropDownButton.Visible = value
        End Set
    End Property
    ''' <summary>
    ''' Content visibility makes the designer save the button's own property settings even though
    ''' this property is read-only.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
    Public ReadOnly Property DropDownButton As DropDownButton
        Get
            Return _DropDownButton
        End Get
    End Property
    Public Sub New()
        Try
            _DropDownButton = New DropDownButton
            Controls.Add(_DropDownButton)
            DropDownButton.Dock = DockStyle.Right
            DropDownButton.DisplayArea = Me
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub
End Class
