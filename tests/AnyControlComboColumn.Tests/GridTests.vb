Imports AnyControlComboColumn
Imports TimeEditProject

''' <summary>
''' GridColumn, TGridColumn, GridCell and EditingControl in a real DataGridView (jobs 10, 11, 12, 20).
''' </summary>
Public Class GridTests

    ''' <summary>
    ''' Makes the cell current and starts editing without selecting all. The grid's editing control
    ''' must be the library's EditingControl, whose Control is the hosted control.
    ''' </summary>
    Private Shared Function EditCell(grid As DataGridView, column As Integer, row As Integer) As EditingControl
        grid.CurrentCell = grid(column, row)
        Assert.True(grid.BeginEdit(False))
        Return Assert.IsType(Of EditingControl)(grid.EditingControl)
    End Function

    <Fact>
    Public Sub GridColumn_EditsTheCellWithACloneOfItsControl()
        Dim grid As New DataGridView With {.Width = 500}
        ' HasValuePropertyName maps a cell's value to the picker's check box: a date checks it,
        ' and DBNull unchecks it.
        Dim column As New GridColumn With {.Control = New DateTimePicker With {.ShowCheckBox = True},
                                           .ValuePropertyName = "Value", .HasValuePropertyName = "Checked"}
        grid.Columns.Add(column)
        grid.Rows.Add(#3/5/2024#)
        grid.Rows.Add(DBNull.Value)
        Using ShowForm(grid)
            ' The editor shows a clone of the column's template picker, never the template itself.
            ' The clone is visible, is loaded from the cell, and ending the edit writes the new
            ' date back.
            Dim editor = EditCell(grid, 0, 0)
            Dim picker = Assert.IsType(Of DateTimePicker)(editor.Control)
            Assert.NotSame(column.Control, picker)
            Assert.True(picker.Visible)
            Assert.Equal(#3/5/2024#, picker.Value.Date)
            picker.Value = #1/2/2025#
            Assert.True(grid.EndEdit())
            ' Only the date part is compared.
            Assert.Equal(#1/2/2025#, CDate(grid(0, 0).Value).Date)

            ' Row 1 holds DBNull, so the picker starts unchecked and the formatted value is empty
            ' text. Ending the edit leaves the cell empty.
            editor = EditCell(grid, 0, 1)
            picker = CType(editor.Control, DateTimePicker)
            Assert.False(picker.Checked)
            Assert.Equal("", editor.EditingControlFormattedValue)
            Assert.True(grid.EndEdit())
            Assert.Equal("", grid(0, 1).FormattedValue)
        End Using
    End Sub

    <Fact>
    Public Sub TGridColumn_CreatesItsControlOfTypeT()
        Dim grid As New DataGridView With {.Width = 500}
        Dim numbers As New TGridColumn(Of NumericUpDown) With {.ValuePropertyName = "Value"}
        Dim times As New GridColumn With {.Control = New TimeEdit, .ValuePropertyName = "Value"}
        grid.Columns.Add(numbers)
        grid.Columns.Add(times)
        grid.Rows.Add(3, DBNull.Value)
        Using ShowForm(grid)
            Dim number = Assert.IsType(Of NumericUpDown)(EditCell(grid, 0, 0).Control)
            ' NumericUpDown.Value is a Decimal, hence 3D.
            Assert.Equal(3D, number.Value)
            number.Value = 42
            Assert.True(grid.EndEdit())
            Assert.Equal(42, CInt(grid(0, 0).Value))

            Dim time = Assert.IsType(Of TimeEdit)(EditCell(grid, 1, 0).Control)
            ' The DBNull cell loads as empty text.
            Assert.Equal("", time.Text)
            ' Typing overwrites the selected character, so the first position is selected before
            ' "0930p" is typed. The cell ends up holding 21:30.
            time.Select(0, 1)
            Type(time, "0930p")
            Assert.True(grid.EndEdit())
            Assert.Equal(TimeSerial(21, 30, 0), CDate(grid(1, 0).Value))
        End Using
    End Sub

    ''' <summary>Where the dark pixels of a cell lie, from 0 (left edge) to 1 (right edge).</summary>
    Private Shared Function InkPosition(picture As Bitmap, cell As Rectangle) As Double
        ' Averages the x position of dark pixels, with a 2-pixel margin on each side so the grid
        ' lines don't count. The result is the offset from the cell's left edge divided by its
        ' width. For example, in a cell running from 100 to 300 with ink averaging x = 260, the
        ' value is (260 - 100) / 200 = 0.8.
        Dim sum As Double = 0, count As Integer = 0
        For x = cell.Left + 2 To cell.Right - 3
            For y = cell.Top + 2 To cell.Bottom - 3
                If picture.GetPixel(x, y).GetBrightness() < 0.5 Then sum += x : count += 1
            Next
        Next
        Return (sum / count - cell.Left) / cell.Width
    End Function

    <Fact>
    Public Sub GridCell_DrawsRightToLeftWhenTheControlDiffersFromTheGrid()
        ' The grid itself is left-to-right. Column 0's text box is right-to-left, so its text must
        ' be drawn near the cell's right edge, while column 1's text stays near the left.
        Dim grid As New DataGridView With {.Width = 450, .RowHeadersVisible = False}
        grid.Columns.Add(New GridColumn With {.Control = New TextBox With {.RightToLeft = RightToLeft.Yes}, .Width = 200})
        grid.Columns.Add(New GridColumn With {.Control = New TextBox, .Width = 200})
        grid.Rows.Add("abc", "abc")
        Using ShowForm(grid)
            ' Without this, the current cell's selection highlight would add dark pixels to the
            ' count and move the average.
            grid.ClearSelection()
            Dim picture As New Bitmap(grid.Width, grid.Height)
            grid.DrawToBitmap(picture, New Rectangle(Point.Empty, grid.Size))
            Assert.True(InkPosition(picture, grid.GetCellDisplayRectangle(0, 0, False)) > 0.8)
            Assert.True(InkPosition(picture, grid.GetCellDisplayRectangle(1, 0, False)) < 0.2)
        End Using
    End Sub

    <Fact>
    Public Sub EditingControl_KeysValueNamesAndAlignment()
        ' A CheckBox is edited through its CheckState property.
        Dim editor As New EditingControl(New CheckBox) With {.ValuePropertyName = "CheckState"}
        Dim asEditor As IDataGridViewEditingControl = editor
        ' InputProcessKeys is matched against the full key data, so Enter is wanted but
        ' Shift+Enter is not.
        editor.InputProcessKeys = {Keys.Enter}
        Assert.True(asEditor.EditingControlWantsInputKey(Keys.Enter, False))
        Assert.False(asEditor.EditingControlWantsInputKey(Keys.Shift Or Keys.Enter, False))
        ' A key that is not in the list can still be claimed by a FormWantsInputKey handler that
        ' sets Handled.
        AddHandler editor.FormWantsInputKey, Sub(sender, e) e.Handled = (e.KeyCode = Keys.Tab)
        Assert.True(asEditor.EditingControlWantsInputKey(Keys.Tab, False))

        ' The formatted value "Checked" is assigned to CheckState, and reading the formatted value
        ' gives "Checked" back.
        editor.EditingControlFormattedValue = "Checked"
        Assert.True(CType(editor.Control, CheckBox).Checked)
        Assert.Equal("Checked", editor.EditingControlFormattedValue)
        ' Once a has-value property is named, DBNull sets that property (here Enabled) to False,
        ' and the formatted value reads as empty text.
        editor.HasValuePropertyName = "Enabled"
        editor.EditingControlFormattedValue = DBNull.Value
        Assert.False(editor.Control.Enabled)
        Assert.Equal("", editor.EditingControlFormattedValue)

        ' Only the horizontal part of the cell alignment counts, and NotSet falls back to Left.
        Assert.Equal(HorizontalAlignment.Right, EditingControl.TranslateAlignment(DataGridViewContentAlignment.BottomRight))
        Assert.Equal(HorizontalAlignment.Center, EditingControl.TranslateAlignment(DataGridViewContentAlignment.TopCenter))
        Assert.Equal(HorizontalAlignment.Left, EditingControl.TranslateAlignment(DataGridViewContentAlignment.NotSet))
    End Sub

End Class
