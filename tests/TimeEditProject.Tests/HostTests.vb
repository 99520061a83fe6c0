Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports TimeEditProject

''' <summary>
''' The converters in a PropertyGrid (job 8) and TimeEditDesigner on a DesignSurface (job 9).
''' </summary>
Public Class HostTests

    ''' <summary>Enters text in a grid entry through the grid's own SetValue, as typing it does.</summary>
    Private Shared Sub EnterText(item As GridItem, text As String)
        ' SetValue is looked up on the entry's runtime type and returns True only when the grid
        ' accepts the text. A rejected entry therefore fails the assertion.
        Assert.True(CBool(item.GetType().GetMethod("SetValue").Invoke(item, New Object() {text, Nothing})))
    End Sub

    ''' <summary>
    ''' ValueText is the text the grid displays for the entry.
    ''' </summary>
    Private Shared Function ShownText(item As GridItem) As String
        Return CStr(item.GetType().GetProperty("ValueText").GetValue(item))
    End Function

    <Fact>
    Public Sub Converters_InAPropertyGrid()
        Dim edit As New TimeEdit
        Dim picker As New DateTimePicker With {.ShowCheckBox = True, .Value = #3/5/2024#}
        Dim grid As New PropertyGrid With {.Height = 300}
        Using ShowForm(edit, picker, grid)
            edit.WorkingDayDateControl = picker
            grid.SelectedObject = edit
            Dim endTime = Entry(grid, "WorkingDayEndTime")

            ' Text without a colon is read as hours then minutes. "930" gives 09:30, "2530" wraps
            ' past 24 hours to 01:30, a trailing P adds 12 hours, and "100" gives 01:00. The grid
            ' shows every result in 24-hour form.
            EnterText(endTime, "930")
            Assert.Equal(TimeSerial(9, 30, 0), edit.WorkingDayEndTime)
            Assert.Equal("09:30", ShownText(endTime))
            EnterText(endTime, "2530")
            Assert.Equal("01:30", ShownText(endTime))
            EnterText(endTime, "9P")
            Assert.Equal("21:00", ShownText(endTime))
            EnterText(endTime, "930P")
            Assert.Equal("21:30", ShownText(endTime))
            EnterText(endTime, "100")
            Assert.Equal("01:00", ShownText(endTime))
            EnterText(endTime, "9:30 PM")
            Assert.Equal("21:30", ShownText(endTime))

            ' 26.25 hours is one day plus 02:15. The box shows only the time, while
            ' NullableDateAndTime adds the extra day to the picker's date: 2024/03/05 becomes
            ' 2024/03/06 02:15. Refresh makes the grid reread values that changed outside it.
            edit.Value = TimeSpan.FromHours(26.25)
            grid.Refresh()
            Assert.Equal("02:15 AM", edit.Text)
            Assert.Equal("2024/03/05", ShownText(Entry(grid, "WorkingDayDate")))
            Assert.Equal("2024/03/06 02:15", ShownText(Entry(grid, "NullableDateAndTime")))
        End Using
    End Sub

    <Fact>
    Public Sub Designer_HidesTextMembers()
        ' On a design surface the TimeEdit gets TimeEditDesigner. The designer removes the
        ' text-box members from the property list but keeps Hr24.
        Using surface As New DesignSurface(GetType(Form))
            Dim host = CType(surface.GetService(GetType(IDesignerHost)), IDesignerHost)
            Dim edit = host.CreateComponent(GetType(TimeEdit))
            Assert.IsType(Of TimeEditDesigner)(host.GetDesigner(edit))
            Dim properties = TypeDescriptor.GetProperties(edit)
            For Each hidden In {"Text", "PasswordChar", "Multiline", "Lines", "WordWrap"}
                Assert.Null(properties(hidden))
            Next
            Assert.NotNull(properties("Hr24"))
        End Using
    End Sub

End Class
