' Builds a panel that shows a display control, by default a borderless multiline TextBox filling
' the panel, beside a DropDownButton docked on the right. The constructor runs overridable steps
' in a fixed order: create the button, create the display area, add the display area, link it to
' the button, run the AddCtls hook, add the button, then dock both. Each create step returns early
' when its field is already set, so a subclass can supply its own controls by overriding them.
' Text and PerformClick forward to the display area and the button.
Imports System.ComponentModel
<ToolboxItem(False)>
<Designer(GetType(System.Windows.Forms.Design.ControlDesigner))>
Public Class DropDownPanel
    Inherits System.Windows.Forms.Panel
    <DefaultValue("")>
    Public Overrides Property Text As String
        Get
            Return m_DisplayArea.Text
        End Get
        Set(ByVal value As String)
            m_DisplayArea.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Opens the drop-down through the button instead of raising a click on the panel itself.
    ''' </summary>
    Overridable Sub PerformClick()
        m_DropDownButton.OpenDropDown()
    End Sub
    Private WithEvents m_DropDownButton As DropDownButton
    Public ReadOnly Property DropDownButton As DropDownButton
        Get
            Return m_DropDownButton
        End Get
    End Property
    Protected WithEvents m_DisplayArea As Control
    ''' <summary>
    ''' Multiline lets the text box take the panel's full height under Fill docking instead of
    ''' keeping a single-line height; with no border it blends into the panel's white background.
    ''' </summary>
    Protected Overridable Sub _CreateTextBoxArea()
        Try
            If m_DisplayArea IsNot Nothing Then Return
            m_DisplayArea = New TextBox
            With CType(m_DisplayArea, TextBox)
                .Multiline = True
                .BorderStyle = System.Windows.Forms.BorderStyle.None
            End With
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub
    Protected Overridable Sub _CreateDropDownButton()
        Try
            If m_DropDownButton IsNot Nothing Then Return
            m_DropDownButton = New DropDownButton
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Both fields must already be set; a missing one raises an exception that goes to ErrMsg
    ''' instead of the caller.
    ''' </summary>
    Protected Overridable Sub _InitializeDock()
        Try
            m_DisplayArea.Dock = System.Windows.Forms.DockStyle.Fill
            m_DropDownButton.Dock = System.Windows.Forms.DockStyle.Right
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <Description("just view properties ... DesignerSerializationVisibility.Hidden")>
    Public ReadOnly Property _DisplayArea As Control
        Get
            Return m_DisplayArea
        End Get
    End Property
    ''' <summary>
    ''' Empty hook; controls added here land between the display area and the button in Controls,
    ''' which changes their docking order.
    ''' </summary>
    Protected Overridable Sub AddCtls()

    End Sub
    <DefaultValue(GetType(Color), "White")>
    Public Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property
    ''' <summary>
    ''' Zero horizontal margin and one pixel above and below, the same value the constructor assigns
    ''' to Margin.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultMargin As System.Windows.Forms.Padding
        Get
            Return New Padding(0, 1, 0, 1)
        End Get
    End Property
    Public Sub New()
        Try
            _CreateDropDownButton()
            _CreateTextBoxArea()
            BackColor = Color.White

            SuspendLayout()
            Controls.Add(m_DisplayArea)
            DropDownButton.DisplayArea = m_DisplayArea
            AddCtls()
            ' Adding the button last puts it first in WinForms docking order, so it takes its
            ' right strip before the Fill control gets the rest.
            Controls.Add(m_DropDownButton)
            _InitializeDock()
            Margin = New Padding(0, 1, 0, 1)
            ' ResumeLayout(False) ends the batch without forcing a layout pass, and
            ' Invalidate(True) repaints the child controls as well.
            ResumeLayout(False)
            Invalidate(True)

        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' A named control gives False. An unnamed one gives its form site's DesignMode when a sited
    ''' form is found, otherwise valueIfUnKwnon, True by default; any exception gives False.
    ''' </summary>
    Public Function IsDesignModeAndChild(Optional valueIfUnKwnon As Boolean = True) As Boolean
        Try
            If String.IsNullOrEmpty(Name) Then
                Dim mf = FindForm()
                If mf IsNot Nothing AndAlso mf.Site IsNot Nothing Then
                    Return mf.Site.DesignMode
                Else
                    Return valueIfUnKwnon
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            ErrMsg(ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same test for any control passed in; a Nothing control throws inside the Try, so the result
    ''' is False.
    ''' </summary>
    Public Shared Function IsDesignModeAndChild(ctl As Control, Optional valueIfUnKwnon As Boolean = True) As Boolean
        Try
            If String.IsNullOrEmpty(ctl.Name) Then
                Dim mf = ctl.FindForm()
                If mf IsNot Nothing AndAlso mf.Site IsNot Nothing Then
                    Return mf.Site.DesignMode
                Else
                    Return valueIfUnKwnon
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            ErrMsg(ex)
            Return False
        End Try
    End Function
End Class
