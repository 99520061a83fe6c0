Imports System.ComponentModel.Design
Imports System.Design
Imports System.Windows.Forms.Design

''' <summary>
''' The designer that DropDownButton's Designer attribute names; its ActionLists and Verbs are in
''' DropDownButtonDesigner.ActionListsAndVerbs.vb.
''' </summary>
Partial Public Class DropDownButtonDesigner
    Inherits ControlDesigner
End Class
