Imports System.ComponentModel.Design
Imports System.Design
Imports System.Windows.Forms.Design

''' <summary>
''' Has no overrides and uses base ControlDesigner behaviour through the Designer attribute.
''' </summary>
Partial Public Class DropDownButtonDesigner
    Inherits ControlDesigner
End Class
