Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design
Imports AnyControlComboColumn

''' <summary>
''' ControlEditor in a PropertyGrid (job 14) and the designers on a DesignSurface (job 22).
''' </summary>
Public Class HostTests

    ''' <summary>
    ''' A depth-first walk of the control tree that uses a stack and includes the root itself.
    ''' Callers don't depend on the order.
    ''' </summary>
    Private Shared Function Descendants(Of T As Class)(root As Control) As IEnumerable(Of T)
        Dim found As New List(Of T)
        Dim pending As New Stack(Of Control)({root})
        While pending.Count > 0
            Dim c = pending.Pop()
            If TypeOf c Is T Then found.Add(TryCast(c, T))
            For Each child As Control In c.Controls
                pending.Push(child)
            Next
        End While
        Return found
    End Function

    <Fact>
    Public Sub ControlEditor_ListsControlTypesAndCreatesTheChosenOne()
        Dim grid As New PropertyGrid With {.Height = 300}
        Dim column As New GridColumn With {.Control = New TextBox}
        Using form = ShowForm(grid)
            grid.SelectedObject = column
            ' The NewControl entry has to be selected before its editor is run. The grid's
            ' drop-down host is a child control that implements IWindowsFormsEditorService, and
            ' Single fails unless there is exactly one.
            Dim entry = Input.Entry(grid, "NewControl")
            entry.Select()
            Dim service = Descendants(Of IWindowsFormsEditorService)(grid).Single()

            ' While the drop-down is open the grid runs its own loop; the user's choice is made
            ' from there.
            Dim listed As List(Of String) = Nothing
            ' EditValue doesn't return while its drop-down is open, so the choice runs from
            ' Application.Idle. It records the listed names, sets the list's text to
            ' DateTimePicker and closes the drop-down, which lets EditValue return.
            Dim choose As EventHandler =
                Sub()
                    For Each open As Form In Application.OpenForms
                        For Each list In Descendants(Of ListBox)(open)
                            listed = list.Items.Cast(Of String)().ToList()
                            list.Text = "DateTimePicker"
                            service.CloseDropDown()
                        Next
                    Next
                End Sub
            AddHandler Application.Idle, choose
            Try
                ' EditValue is looked up on the entry's runtime type, because GridItem itself does
                ' not expose it.
                entry.GetType().GetMethod("EditValue").Invoke(entry, New Object() {service})
            Finally
                RemoveHandler Application.Idle, choose
            End Try

            ' The list holds standard control names and leaves out Form. Controls from the library
            ' appear as Name@Assembly.
            Assert.Contains("NumericUpDown", listed)
            Assert.DoesNotContain("Form", listed)
            Assert.Contains(listed, Function(name) name.StartsWith("DropDownCombo@AnyControlComboColumn"))
            ' The choice replaced the column's TextBox with a new DateTimePicker.
            Assert.IsType(Of DateTimePicker)(column.Control)
        End Using
    End Sub

    <Fact>
    Public Sub Designers_GiveNoVerbsOrSmartTagLists()
        ' A DesignSurface with a Form root provides an IDesignerHost. Creating components through
        ' the host attaches each one's designer.
        Using surface As New DesignSurface(GetType(Form))
            Dim host = CType(surface.GetService(GetType(IDesignerHost)), IDesignerHost)
            Dim button = host.CreateComponent(GetType(DropDownButton))
            Dim designer = Assert.IsType(Of DropDownButtonDesigner)(host.GetDesigner(button))
            ' The button's designer offers no verbs and no smart-tag action lists.
            Assert.Empty(designer.Verbs)
            Assert.Empty(designer.ActionLists)
            Dim box = host.CreateComponent(GetType(DropDownTextBox))
            Assert.IsType(Of DropDownTextBoxDesigner)(host.GetDesigner(box))
        End Using
    End Sub

End Class
