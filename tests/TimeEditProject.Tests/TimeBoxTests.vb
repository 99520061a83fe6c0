Imports TimeEditProject

''' <summary>
''' Jobs 1-6 on a TimeEdit, and the same on a TextBox driven by a TimeProperties (job 7). The time
''' members are reached late-bound, as both classes name them alike.
''' </summary>
Public Class TimeBoxTests

    ''' <summary>Returns the object with the time members; box is the text box that takes the input.</summary>
    Private Shared Function Create(useTimeProperties As Boolean, ByRef box As TextBox) As Object
        ' With TimeProperties, the input goes to a plain TextBox and the returned object drives
        ' it. Otherwise the TimeEdit is both the box and the time object.
        If useTimeProperties Then
            box = New TextBox
            Return New TimeProperties(box)
        End If
        Dim edit As New TimeEdit
        box = edit
        Return edit
    End Function

    ''' <summary>
    ''' Each theory runs twice, once for each kind of box.
    ''' </summary>
    <Theory, InlineData(False), InlineData(True)>
    Public Sub Typing_OverwritesOneCharacterWithFixUps(useTimeProperties As Boolean)
        Dim box As TextBox = Nothing
        Dim time = Create(useTimeProperties, box)
        Using ShowForm(box)
            ' Typing into an empty box fills 09:30, and the p sets PM.
            Type(box, "0930p")
            Assert.Equal("09:30 PM", box.Text)

            ' A one-character selection is overwritten: a 7 on the first hour digit gives 07:30
            ' PM.
            box.Select(0, 1)
            Type(box, "7")
            Assert.Equal("07:30 PM", box.Text)

            ' An 8 typed on the tens digit of the minutes, which can't go above 5, becomes 08
            ' instead of 80.
            box.Select(3, 1)
            Type(box, "8")
            Assert.Equal("07:08 PM", box.Text)

            ' Typing the separator jumps the caret to position 3, the start of the minutes.
            box.Select(0, 1)
            Type(box, ":")
            Assert.Equal(3, box.SelectionStart)

            ' Typing an a switches to AM without moving the caret.
            Type(box, "a")
            Assert.Equal("07:08 AM", box.Text)
            Assert.Equal(3, box.SelectionStart)

            ' A non-digit written through SelectedText is refused just as a typed one would be.
            box.Select(0, 1)
            box.SelectedText = "x"
            Assert.Equal("07:08 AM", box.Text)

            ' In 12-hour mode, a 1 typed on the first hour digit turns 07 into 12 rather than the
            ' out-of-range 17.
            box.Select(0, 1)
            Type(box, "1")
            Assert.Equal("12:08 AM", box.Text)

            ' In 24-hour mode, a 2 on the first digit of 09 gives 23 rather than 29.
            time.Hr24 = True
            time.RawText = "09:30"
            box.Select(0, 1)
            Type(box, "2")
            Assert.Equal("23:30", box.Text)
        End Using
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub UpDownAndWheel_StepThePartUnderTheCaret(useTimeProperties As Boolean)
        Dim box As TextBox = Nothing
        Dim time = Create(useTimeProperties, box)
        Using ShowForm(box)
            ' Each Up on the minutes' tens digit adds 5 minutes: 09:30, then 09:35, then 09:40.
            ' One wheel notch toward the user (-120) steps back to 09:35, and the caret stays at
            ' 3.
            time.RawText = "09:30"
            box.Select(3, 1)
            Press(box, Keys.Up)
            Press(box, Keys.Up)
            Assert.Equal("09:40 AM", box.Text)
            Assert.Equal(3, box.SelectionStart)

            Wheel(box, -120)
            Assert.Equal("09:35 AM", box.Text)

            ' Up on position 6, the AM/PM part, switches to PM.
            box.Select(6, 1)
            Press(box, Keys.Up)
            Assert.Equal("09:35 PM", box.Text)

            ' Down on the hour wraps 00 round to 23, and the caret stays at 0.
            time.Hr24 = True
            time.RawText = "00:15"
            box.Select(0, 1)
            Press(box, Keys.Down)
            Assert.Equal("23:15", box.Text)
            Assert.Equal(0, box.SelectionStart)
        End Using
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub EditingKeys_ClearResetAndMove(useTimeProperties As Boolean)
        Dim box As TextBox = Nothing
        Dim time = Create(useTimeProperties, box)
        Using ShowForm(box)
            ' Backspace at the end resets the minutes, so 14:25 becomes 02:00 PM. At the start in
            ' 12-hour mode it turns PM into AM.
            time.RawText = "14:25"
            box.Select(5, 0)
            Press(box, Keys.Back)
            Assert.Equal("02:00 PM", box.Text)

            box.Select(0, 0)
            Press(box, Keys.Back)
            Assert.Equal("02:00 AM", box.Text)

            ' In 24-hour mode, Backspace right after the hours resets them, so 14:25 becomes
            ' 00:25.
            time.Hr24 = True
            time.RawText = "14:25"
            box.Select(2, 0)
            Press(box, Keys.Back)
            Assert.Equal("00:25", box.Text)

            ' Left from the minutes moves to position 1, the last hour digit, stepping over the
            ' colon.
            box.Select(3, 1)
            Press(box, Keys.Left)
            Assert.Equal(1, box.SelectionStart)

            ' A click at x = 2 selects one character. Delete then empties the whole box, and
            ' HasValue becomes False.
            Click(box, 2)
            Assert.Equal(1, box.SelectionLength)

            Press(box, Keys.Delete)
            Assert.Equal("", box.Text)
            Assert.False(time.HasValue)
        End Using
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub Hr24_RerendersAndRawTextTakesDayPrefix(useTimeProperties As Boolean)
        Dim box As TextBox = Nothing
        Dim time = Create(useTimeProperties, box)
        Using ShowForm(box)
            ' Changing Hr24 redraws the value that is already set in the other format.
            time.RawText = "14:00"
            Assert.Equal("02:00 PM", box.Text)
            time.Hr24 = True
            Assert.Equal("14:00", box.Text)
            time.Hr24 = False
            Assert.Equal("02:00 PM", box.Text)

            ' A day prefix in RawText is dropped from both the display and RawText. The value
            ' "24:00" shows as empty text.
            time.RawText = "1.01:30"
            Assert.Equal("01:30 AM", box.Text)
            Assert.Equal("01:30", time.RawText)

            time.RawText = "24:00"
            Assert.Equal("", box.Text)
        End Using
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub Values_EmptyIsDBNullAndDateComesFromIncludeDateInValueSet(useTimeProperties As Boolean)
        Dim box As TextBox = Nothing
        Dim time = Create(useTimeProperties, box)
        Using ShowForm(box)
            ' A new box holds DBNull.Value itself and reports no value.
            Assert.Same(DBNull.Value, time.Value)
            Assert.False(time.HasValue)

            ' A string value is parsed like typed text, so "930" is 09:30.
            time.Value = "930"
            Assert.Equal("09:30 AM", box.Text)
            Assert.Equal(TimeSerial(9, 30, 0), time.NullableTime)

            time.HasValue = True
            Assert.Equal("01:00 AM", box.Text)

            ' DBNull empties the box and makes NullableTime Nothing.
            time.Value = DBNull.Value
            Assert.Equal("", box.Text)
            Assert.Null(time.NullableTime)

            ' With IncludeDateInValueSet on, assigning a Date also moves the picker to that day.
            ' Value then returns the date and time together.
            Dim picker As New DateTimePicker With {.ShowCheckBox = True, .Value = #3/5/2024#}
            time.WorkingDayDateControl = picker
            time.IncludeDateInValueSet = True
            time.Value = #7/1/2024 11:00:00 PM#
            Assert.Equal("11:00 PM", box.Text)
            Assert.Equal(#7/1/2024#, picker.Value.Date)
            Assert.Equal(#7/1/2024 11:00:00 PM#, time.Value)
        End Using
    End Sub

    <Theory, InlineData(False), InlineData(True)>
    Public Sub WorkingDay_TimesBeforeTheEndBelongToTheNextDay(useTimeProperties As Boolean)
        Dim box As TextBox = Nothing
        Dim time = Create(useTimeProperties, box)
        Dim picker As New DateTimePicker With {.ShowCheckBox = True, .Value = #3/5/2024#}
        Using ShowForm(box, picker)
            time.WorkingDayDateControl = picker
            ' Times earlier than the 04:00 end belong to the day after the picker's date. So 02:30
            ' falls on 3/6, while 22:00 stays on 3/5.
            time.WorkingDayEndTime = TimeSerial(4, 0, 0)

            time.RawText = "02:30"
            Assert.Equal(#3/6/2024 2:30:00 AM#, time.NullableDateAndTime)
            time.RawText = "22:00"
            Assert.Equal(#3/5/2024 10:00:00 PM#, time.NullableDateAndTime)

            ' Setting a date and time before the end time moves the picker back a day: June 10 at
            ' 01:00 puts the picker on June 9.
            time.NullableDateAndTime = #6/10/2024 1:00:00 AM#
            Assert.Equal(#6/9/2024#, picker.Value.Date)
            Assert.Equal("01:00 AM", box.Text)

            ' With the picker unchecked, the date part starts from 1/1/0001, and 01:00, being
            ' before 04:00, still adds a day, giving 0001-01-02 01:00.
            picker.Checked = False
            Assert.Equal(New Date(1, 1, 2, 1, 0, 0), time.NullableDateAndTime)

            ' Without a date control, the assigned date and time are kept as they are.
            time.WorkingDayDateControl = Nothing
            time.NullableDateAndTime = #6/12/2024 1:00:00 AM#
            Assert.Equal(#6/12/2024 1:00:00 AM#, time.NullableDateAndTime)
        End Using
    End Sub

    <Fact>
    Public Sub Binding_ReadsAndWritesTheRow()
        Dim edit As New TimeEdit
        Dim table As New DataTable
        table.Columns.Add("T", GetType(Date))
        table.Rows.Add(#3/5/2024 9:30:00 PM#)
        table.Rows.Add(DBNull.Value)
        Using form = ShowForm(edit)
            ' Binding Value to a Date column shows row 0's time, 09:30 PM.
            edit.DataBindings.Add(New Binding("Value", table, "T"))
            Assert.Equal("09:30 PM", edit.Text)

            edit.NullableTime = TimeSerial(8, 15, 0)
            ' WriteValue stores the bare TimeSerial value in the row, with no date from the row
            ' added to it.
            edit.DataBindings(0).WriteValue()
            Assert.Equal(TimeSerial(8, 15, 0), table.Rows(0)("T"))

            ' Moving the binding to the DBNull row clears the box.
            form.BindingContext(table).Position = 1
            Assert.Equal("", edit.Text)
        End Using
    End Sub

End Class
