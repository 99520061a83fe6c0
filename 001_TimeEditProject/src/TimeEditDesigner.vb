' A design-time designer that hides the password, text, multiline, autocomplete and word-wrap
' entries from the Properties window and gives the control no smart-tag actions or designer verbs.
Imports System.Windows.Forms.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.ComponentModel
Imports System.ComponentModel

Public Class TimeEditDesigner
    Inherits ControlDesigner
    Protected Overrides Sub PreFilterProperties(ByVal properties As System.Collections.IDictionary)
        Try
            ' Removing a key the dictionary lacks leaves it unchanged without throwing, so absent
            ' property names are harmless.
            properties.Remove("PasswordChar")
            properties.Remove("UseSystemPasswordChar")
            properties.Remove("Text")
            properties.Remove("Lines")
            properties.Remove("Multiline")
            properties.Remove("AutoCompleteMode")
            properties.Remove("AutoCompleteSource")
            properties.Remove("AutoCompleteCustomSource")
            properties.Remove("WordWrap")
            MyBase.PreFilterProperties(properties)
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub
    Public Overrides ReadOnly Property ActionLists() As System.ComponentModel.Design.DesignerActionListCollection
        Get
            ' Returning Nothing leaves the control without a smart-tag panel.
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property Verbs() As System.ComponentModel.Design.DesignerVerbCollection
        Get
            ' With Nothing here, the designer adds no verb commands.
            Return Nothing
        End Get
    End Property
End Class
