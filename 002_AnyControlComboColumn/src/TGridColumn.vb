' Grid column that builds its hosted control itself from the type parameter and exposes it under
' that type. The constructor creates a ControlType instance and stores it through the base
' column's Control, which the shadowing Control property then returns. ControlText and NewControl
' are sealed and hidden from the designer: reads pass to the base, writes are dropped.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Drawing.Design
Imports System.Runtime.CompilerServices

Public Class TGridColumn(Of ControlType As {Control, New})
    Inherits GridColumn

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' The New constraint guarantees a parameterless constructor, so CreateInstance can build
        ' the control without arguments.
        MyBase.Control = Activator.CreateInstance(Of ControlType)()
    End Sub

    ''' <summary>
    ''' The control to be hosted in the column cell
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Shadows ReadOnly Property Control() As ControlType
        Get
            Return MyBase.Control
        End Get
    End Property

    ''' <summary>
    ''' Not supported in this version
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Obsolete()> _
    Public NotOverridable Overrides Property ControlText() As String
        Get
            Return MyBase.ControlText
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Not supported in this version
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Obsolete()> _
    Public NotOverridable Overrides Property NewControl() As Control
        Get
            Return MyBase.NewControl
        End Get
        Set(ByVal value As Control)

        End Set
    End Property
End Class
