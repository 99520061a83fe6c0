Imports AnyControlComboColumn
Imports TimeEditProject

''' <summary>
''' The libraries' start: one form holding their controls, joined the way they are meant to be
''' used, and a PropertyGrid that shows the control last entered or the column whose header was
''' clicked, so the type converters and the control editor run in it.
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New ExampleForm)
    End Sub
End Module

Public Class ExampleForm
    Inherits Form

    Private ReadOnly Grid As New PropertyGrid With {.Dock = DockStyle.Right, .Width = 300}
    Private ReadOnly TimeBox As New TextBox With {.Location = New Point(10, 70), .Width = 80}
    Private ReadOnly TimeBoxProperties As New TimeProperties(TimeBox) With {.Hr24 = True}

    Public Sub New()
        Text = "TimeEdit and AnyControlComboColumn"
        ClientSize = New Size(900, 430)

        ' A 12-hour TimeEdit whose working day comes from the date picker and whose Value is bound.
        Dim workingDay As New DateTimePicker With {.Location = New Point(100, 10), .ShowCheckBox = True}
        Dim start As New TimeEdit With {.Location = New Point(10, 10), .Width = 80,
                                        .WorkingDayDateControl = workingDay, .WorkingDayEndTime = TimeSerial(4, 0, 0)}
        Dim shifts As New DataTable
        shifts.Columns.Add("Start", GetType(Date))
        shifts.Rows.Add(#9:30:00 PM#)
        start.DataBindings.Add("Value", shifts, "Start")

        ' Dates, numbers and times edited in the cells with the columns' own controls.
        Dim cells As New DataGridView With {.Location = New Point(10, 110), .Size = New Size(570, 120)}
        cells.Columns.Add(New GridColumn With {.HeaderText = "Date", .ValuePropertyName = "Value", .HasValuePropertyName = "Checked",
                                               .Control = New DateTimePicker With {.ShowCheckBox = True}})
        ' The count column's control is right-to-left, so its cells are drawn right-to-left.
        Dim counts As New TGridColumn(Of NumericUpDown) With {.HeaderText = "Count", .ValuePropertyName = "Value"}
        counts.Control.RightToLeft = RightToLeft.Yes
        cells.Columns.Add(counts)
        cells.Columns.Add(New GridColumn With {.HeaderText = "Time", .ValuePropertyName = "Value", .Control = New TimeEdit})
        cells.Rows.Add(#3/5/2024#, 3, "09:30")
        cells.Rows.Add(DBNull.Value, 7, DBNull.Value)
        AddHandler cells.ColumnHeaderMouseClick, Sub(sender, e) Grid.SelectedObject = cells.Columns(e.ColumnIndex)

        ' Drop-downs: a list under a combo, and a checked list whose checked items fill a panel.
        Dim fruits As New ListBox
        fruits.Items.AddRange({"apple", "banana", "cherry"})
        Dim combo As New DropDownCombo With {.Location = New Point(10, 250), .Width = 150}
        combo.DropDownButton.DropDownControl = fruits
        Dim days As New CheckedListBox With {.CheckOnClick = True}
        days.Items.AddRange({"Friday", "Monday", "Wednesday"})
        Dim panel As New DropDownPanel With {.Location = New Point(180, 250), .Size = New Size(200, 22)}
        panel.DropDownButton.DropDownControlValuePropertyName = "CheckedItems"
        panel.DropDownButton.DropDownControl = days
        Dim plain As New DropDownTextBox With {.Location = New Point(400, 250), .Width = 150}
        Dim close As New CloseButton With {.Location = New Point(560, 253)}

        Controls.AddRange({Grid, start, workingDay, TimeBox, cells, combo, panel, plain, close})
        For Each entered As Control In {start, workingDay, TimeBox, cells, combo, panel, plain, close}
            AddHandler entered.Enter, AddressOf ShowInGrid
        Next
    End Sub

    ''' <summary>The TimeProperties stands for the text box it drives.</summary>
    Private Sub ShowInGrid(sender As Object, e As EventArgs)
        Grid.SelectedObject = If(sender Is TimeBox, TimeBoxProperties, sender)
    End Sub
End Class
