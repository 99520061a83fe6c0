' A TextBox subclass that names DropDownControl as its default property and
' DropDownTextBoxDesigner as its designer. It shadows the multiline-related properties with
' setters that discard writes, and hides them from the designer. Through this type the box
' therefore keeps TextBox's single-line defaults.
Imports System.ComponentModel

Imports System.Windows.Forms.Design

<ComponentModel.DefaultProperty("DropDownControl")>
<System.Windows.Forms.Docking(DockingBehavior.Never)>
<ComponentModel.Designer(GetType(DropDownTextBoxDesigner))>
Public Class DropDownTextBox
    Inherits TextBox
''' <summary>
''' Lines can be read but not assigned through this type. Text is still written through Text.
''' </summary>
<ComponentModel.Browsable(False)>
<Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Shadows Property Lines() As String()
        Get
            Return MyBase.Lines
        End Get
        Set(value As String())
        End Set
    End Property
''' <summary>
''' Only AcceptsReturn carries Obsolete, so only its use warns at compile time.
''' </summary>
<System.Obsolete>
<Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>
<ComponentModel.Browsable(False)>
    Public Shadows Property AcceptsReturn() As Boolean
        Get
            Return MyBase.AcceptsReturn
        End Get
        Set(value As Boolean)
        End Set
    End Property
    <Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>
<ComponentModel.Browsable(False)>
    Public Shadows Property AcceptsTab() As Boolean
        Get
            Return MyBase.AcceptsTab
        End Get
        Set(value As Boolean)
        End Set
    End Property
<Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>
<ComponentModel.Browsable(False)>
    Public Shadows Property ScrollBars() As ScrollBars
        Get
            Return MyBase.ScrollBars
        End Get
        Set(value As ScrollBars)
        End Set
    End Property
''' <summary>
''' Multiline writes are dropped, so the box cannot be switched to several lines through this type.
''' </summary>
<Global.System.ComponentModel.DesignerSerializationVisibility(Global.System.ComponentModel.DesignerSerializationVisibility.Hidden)>
<ComponentModel.Browsable(False)>
    Public Shadows Property Multiline() As Boolean
        Get
            Return MyBase.Multiline
        End Get
        Set(value As Boolean)
        End Set
    End Property
End Class
