' Provides the DataGridView text cell used by GridColumn. It paints the formatted value itself
' only when the column's control reads in a different direction from the grid, and otherwise
' leaves painting to the base cell. Editing goes through an EditingControl whose inner control is
' cloned from, or refreshed by copying, the column's control each time an edit starts. The value
' type, stored values, painted text and editor values all pass through the owning column's
' overridable hooks.
Imports System.Windows.Forms
Imports System.Drawing

Public Class GridCell
    Inherits System.Windows.Forms.DataGridViewTextBoxCell
    ''' <summary>
    ''' Gives Inherit unless the column has a control whose direction differs from the grid's; with
    ''' a grid of No and a control of Yes, the result is Yes. Reading column.Control when none is
    ''' set triggers the column's one-time message box, and an exception gives No.
    ''' </summary>
    Public Function RightToLeft() As System.Windows.Forms.RightToLeft
        Try
            Dim column As GridColumn = Me.OwningColumn
            Dim result As System.Windows.Forms.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
            If (Not column Is Nothing AndAlso Not column.Control Is Nothing) Then
                result = column.Control.RightToLeft
            End If
            If (result = Me.DataGridView.RightToLeft) Then
                Return System.Windows.Forms.RightToLeft.Inherit
            Else
                Return result
            End If
        Catch ex As Exception
            ErrMsg(ex)
            Return Windows.Forms.RightToLeft.No
        End Try
    End Function

    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, _
    ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, _
    ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, _
    ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, _
    ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, _
    ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        Try
            ' Computed first because both painting paths below draw this string.
            Dim s = OwningColumn.PaintFormattedValue(value, formattedValue)

            ' Static locals in an instance method live as long as this cell object, so each cell
            ' builds its two formats once, not on every paint.
            Static rightToLeftFormat As New StringFormat(StringFormatFlags.DirectionRightToLeft)
            Static leftToRightFormat As New StringFormat()

            ' Computed on every paint, so a later change of the control's or the grid's direction
            ' shows.
            Dim frl As Windows.Forms.RightToLeft = RightToLeft()
            If (frl = System.Windows.Forms.RightToLeft.Inherit) Then
                ' Same-direction case: the base cell draws the column's string with its normal
                ' alignment, colours and selection handling.
                MyBase.Paint(graphics, clipBounds, cellBounds, _
            rowIndex, cellState, value, s, _
            errorText, cellStyle, advancedBorderStyle, paintParts)
                Return
            End If

            ' Text colour falls back from the column's style to the grid's default style, then the
            ' grid's ForeColor, then black; an empty colour and a fully transparent black, both
            ' ARGB 0, count as unset.
            Dim d As New SolidBrush(OwningColumn.DefaultCellStyle.ForeColor)
            If d.Color = Nothing Then
                d.Dispose()
                d = New SolidBrush(DataGridView.DefaultCellStyle.ForeColor)
            End If
            If d.Color.ToArgb = 0 Then
                d.Dispose()
                d = New SolidBrush(DataGridView.ForeColor)
            End If
            If d.Color.ToArgb = 0 Then
                d.Dispose()
                d = New SolidBrush(Color.Black)
            End If

            ' Font falls back from the column's style to the row's, then the grid's default style,
            ' then the grid's Font.
            Dim f As Font = OwningColumn.DefaultCellStyle.Font
            If f Is Nothing Then
                f = OwningRow.DefaultCellStyle.Font
            End If
            If f Is Nothing Then
                f = DataGridView.DefaultCellStyle.Font
            End If
            If f Is Nothing Then
                f = DataGridView.Font
            End If

            ' Empty value and error text make the base draw background, borders and selection but
            ' no text, leaving the text to DrawString.
            MyBase.Paint(graphics, clipBounds, cellBounds, _
            rowIndex, cellState, "", "", _
            "", cellStyle, advancedBorderStyle, paintParts)

            Dim r As RectangleF = New RectangleF(cellBounds.X, cellBounds.Y, _
             cellBounds.Width, cellBounds.Height)
            ' Trims one pixel at top and bottom: a 100 by 22 cell at (0, 0) draws its text in (0,
            ' 1, 100, 20).
            r.Inflate(0, -1)

            Select Case frl
                Case Windows.Forms.RightToLeft.No
                    graphics.DrawString(s, f, d, r, leftToRightFormat)
                Case Windows.Forms.RightToLeft.Yes
                    graphics.DrawString(s, f, d, r, rightToLeftFormat)
            End Select
            d.Dispose()
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the column's ValueType, which GridColumn's constructor sets to Object.
    ''' </summary>
    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return OwningColumn.ValueType
        End Get
    End Property
    Public Overrides ReadOnly Property EditType() As Type
        Get
            ' The grid makes, or reuses, an EditingControl as the editor for every cell of this
            ' type.
            Return GetType(EditingControl)
        End Get
    End Property
    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle)
        Try
            ' Mono's text box cell puts its own text box in as the grid's editing control, so
            ' there only the EditingControl made from EditType is kept.
            If Type.GetType("Mono.Runtime") Is Nothing Then MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
            Dim gridEditingControl As EditingControl = DataGridView.EditingControl
            ' With no control set, the getter first shows its one-time message, then a plain
            ' TextBox becomes the column's control through its setter.
            If OwningColumn.Control Is Nothing Then
                OwningColumn.Control = New TextBox
            End If
            ' Copied on every edit start, so a change to the column's property names takes effect
            ' at the next edit.
            gridEditingControl.ValuePropertyName = Me.OwningColumn.ValuePropertyName
            gridEditingControl.HasValuePropertyName = Me.OwningColumn.HasValuePropertyName
            Dim v = OwningColumn.EditingControlFormattedValue(Value, FormattedValue)
            ' Clones when the editor has no inner control or one of another type; otherwise copies
            ' the column control's properties into the existing one, so it is reused across edits.
            If gridEditingControl.Control Is Nothing OrElse gridEditingControl.Control.GetType Is OwningColumn.Control.GetType = False Then
                gridEditingControl.Control = ControlConverter.Clone(OwningColumn.Control)
            Else
                ControlConverter.Copy(OwningColumn.Control, gridEditingControl.Control)
            End If
            ' Prepared before the value is assigned below.
            CType(gridEditingControl, System.Windows.Forms.IDataGridViewEditingControl).PrepareEditingControlForEdit(False)
            ' A DBNull cell (whose formatted value is the style's NullValue) or a Nothing or DBNull
            ' value sets the HasValue property to False instead of assigning a value. With no
            ' HasValuePropertyName, nothing is assigned.
            If IsDBNull(Value) OrElse IsDBNull(v) OrElse v Is Nothing Then
                If Not String.IsNullOrEmpty(OwningColumn.HasValuePropertyName) Then
                    ControlConverter.PropertyValue(gridEditingControl.Control, OwningColumn.HasValuePropertyName, Nothing) = False
                End If
            ElseIf v IsNot Nothing Then
                gridEditingControl.EditingControlFormattedValue = v
            End If
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Every stored value passes through the column's GetValue hook, so grid reads of Value see the
    ''' value the column returns.
    ''' </summary>
    Protected Overrides Function GetValue(ByVal rowIndex As Integer) As Object
        Return OwningColumn.GetValue(MyBase.GetValue(rowIndex))
    End Function
    ''' <summary>
    ''' Requires the cell to sit in a GridColumn: another column type makes the CType throw, and a
    ''' cell not yet in a column gets Nothing.
    ''' </summary>
    Public Shadows ReadOnly Property OwningColumn() As GridColumn
        Get
            Return CType(MyBase.OwningColumn, GridColumn)
        End Get
    End Property
End Class
