Imports AnyControlComboColumn

''' <summary>
''' DropDownButton, DropDownCombo, DropDownPanel, DropDownTextBox and CloseButton (jobs 15-19).
''' </summary>
Public Class DropDownTests

    ''' <summary>
    ''' The three items map indexes 0, 1 and 2 to alpha, beta and gamma, and the tests below rely on
    ''' that.
    ''' </summary>
    Private Shared Function ListOfThree() As ListBox
        Dim list As New ListBox
        list.Items.AddRange({"alpha", "beta", "gamma"})
        Return list
    End Function

    <Fact>
    Public Sub DropDownButton_ClickTogglesAndTheListKeepsItOpenWhileFocused()
        Dim combo As New DropDownCombo
        Dim list = ListOfThree()
        Dim button = combo.DropDownButton
        button.DropDownControl = list
        Using ShowForm(combo)
            Click(button)
            Assert.True(button.DroppedDown())
            Assert.True(list.Visible)

            Cursor.Position = list.PointToScreen(New Point(5, 5))
            list.Focus()
            Application.DoEvents()
            Assert.True(button.DroppedDown())
            list.SelectedIndex = 1

            ' Closing copies the list's text to the combo, so selected index 1 ends up as "beta".
            Click(button)
            Assert.False(button.DroppedDown())
            Assert.Equal("beta", combo.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DropDownButton_CopiesValuesByPropertyNameAndClosesWhenLeft()
        Dim combo As New DropDownCombo
        Dim other As New TextBox
        Dim list = ListOfThree()
        Dim button = combo.DropDownButton
        ' With SelectedItem named as the value property, opening pushes the combo's text into the
        ' list: "gamma" selects index 2. Closing reads the item back.
        button.DropDownControlValuePropertyName = "SelectedItem"
        button.DropDownControl = list
        Using ShowForm(combo, other)
            combo.Text = "gamma"
            button.OpenDropDown()
            Assert.Equal(2, list.SelectedIndex)
            list.SelectedIndex = 0

            list.Focus()
            ' Focus goes first to the list and then away to another control. Leaving in this way
            ' closes the drop-down and copies "alpha" into the combo.
            other.Focus()
            Application.DoEvents()
            Assert.False(button.DroppedDown())
            Assert.Equal("alpha", combo.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DropDownButton_OpensAboveForDirectionUp()
        Dim combo As New DropDownCombo
        Dim list = ListOfThree()
        combo.DropDownButton.DropDownControl = list
        combo.DropDownButton.DropDownDirection = ArrowDirection.Up
        ' ShowForm stacks its controls, so the 150-pixel label puts the combo at top 180 and
        ' leaves room above it. With direction Up, the list's bottom on screen must not fall below
        ' the combo's top.
        Using ShowForm(New Label With {.Height = 150}, combo)
            combo.DropDownButton.OpenDropDown()
            Application.DoEvents()
            Assert.True(list.RectangleToScreen(list.ClientRectangle).Bottom <= combo.PointToScreen(Point.Empty).Y)
        End Using
    End Sub

    <Fact>
    Public Sub DropDownCombo_ShowButtonHidesTheButton()
        Dim combo As New DropDownCombo
        Using ShowForm(combo)
            ' By default the button is shown and is a child of the combo. Turning ShowButton off
            ' hides it.
            Assert.True(combo.ShowButton)
            Assert.Same(combo, combo.DropDownButton.Parent)
            combo.ShowButton = False
            Assert.False(combo.DropDownButton.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub DropDownPanel_PerformClickOpensAndTextIsTheDisplayArea()
        Dim panel As New DropDownPanel
        panel.DropDownButton.DropDownControl = New MonthCalendar
        Using ShowForm(panel)
            ' The panel's Text is shown in _DisplayArea, and PerformClick opens the drop-down just
            ' as a click on the button does.
            panel.Text = "today"
            Assert.Equal("today", panel._DisplayArea.Text)
            panel.PerformClick()
            Assert.True(panel.DropDownButton.DroppedDown())
        End Using
    End Sub

    <Fact>
    Public Sub DropDownTextBox_LocksMultiLineMembers()
        ' The multi-line members set through the DropDownTextBox type don't reach the base
        ' TextBox. Read through a TextBox variable, they stay at single-line values.
        Dim box As New DropDownTextBox With {.Multiline = True, .AcceptsTab = True, .ScrollBars = ScrollBars.Both}
        Dim asTextBox As TextBox = box
        Assert.False(asTextBox.Multiline)
        Assert.False(asTextBox.AcceptsTab)
        Assert.Equal(ScrollBars.None, asTextBox.ScrollBars)
    End Sub

    <Fact>
    Public Sub CloseButton_ShowsTheCloseImageAt16By16()
        ' The requested 40 by 40 size and the text "x" are both overridden: the image and the
        ' control stay 16 by 16, and Text stays empty.
        Dim close As New CloseButton With {.Text = "x", .Size = New Size(40, 40)}
        Assert.NotNull(close.Image)
        Assert.Equal(New Size(16, 16), close.Image.Size)
        Assert.Equal(New Size(16, 16), close.Size)
        Assert.Equal("", close.Text)
    End Sub

End Class
