' Gives this control designer no designer actions: ActionLists and Verbs each build a new, empty
' collection on every read, so neither smart-tag items nor designer verbs are offered.
Partial Public Class DropDownButtonDesigner
    Inherits System.Windows.Forms.Design.ControlDesigner

    Public Overrides ReadOnly Property ActionLists As System.ComponentModel.Design.DesignerActionListCollection
        Get
            Return New System.ComponentModel.Design.DesignerActionListCollection
        End Get
    End Property

    Public Overrides ReadOnly Property Verbs As System.ComponentModel.Design.DesignerVerbCollection
        Get
            Return New System.ComponentModel.Design.DesignerVerbCollection
        End Get
    End Property

End Class
