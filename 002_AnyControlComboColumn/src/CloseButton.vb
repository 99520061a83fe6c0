' A 16-by-16 Label that shows the close image from the project resources and never shows text. The
' AutoSize, Text and Size setters ignore what they are given, and OnResize snaps any other resize
' back to 16 by 16. AutoSize, Text, TabIndex and Size are hidden from the property grid and not
' serialized by the designer.
Imports System.ComponentModel

<Designer(GetType(System.Windows.Forms.Design.ControlDesigner))>
<ToolboxItem(True)>
Public Class CloseButton
  Inherits Label

  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
  <Browsable(False)>
  Public Overrides Property AutoSize() As Boolean
    Get
      Return MyBase.AutoSize
    End Get
    Set(ByVal value As Boolean)
      ' The value given is ignored, so AutoSize stays False and the label never grows to fit its
      ' content.
      MyBase.AutoSize = False
    End Set
  End Property

  <DefaultValue("")>
  <Browsable(False)>
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
  Public Overrides Property Text() As String
    Get
      Return MyBase.Text
    End Get
    Set(ByVal value As String)
      ' Any text is discarded, so only the image is drawn.
      MyBase.Text = ""
    End Set
  End Property

  Sub New()
    MyBase.New()
    MyBase.Size = New Size(16, 16)
    Me.Image = My.Resources.close
  End Sub

  <Browsable(False)>
  <EditorBrowsable(EditorBrowsableState.Never)>
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
  Public Property Image1 As Integer '為了不見鬼的 serializer issue

  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
  <Browsable(False)>
  Public Overloads Property TabIndex As Integer
    Get
      Return MyBase.TabIndex
    End Get
    Set(value As Integer)
      MyBase.TabIndex = value
    End Set
  End Property

  Protected Overrides Sub OnResize(e As EventArgs)
    Try
      MyBase.OnResize(e)
      ' Each resize, whether from docking, anchoring or a designer drag, is forced back to 16 by
      ' 16 after the base handler runs; errors are logged instead of thrown.
      If Width <> 16 Then Width = 16
      If Height <> 16 Then Height = 16
    Catch ex As Exception
      ErrMsg(ex)
    End Try
  End Sub

  <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
  <Browsable(False)>
  Public Overloads Property Size As Size
    Get
      Return MyBase.Size
    End Get
    Set(value As Size)
      MyBase.Size = New Size(16, 16)
    End Set
  End Property

End Class
