Imports AnyControlComboColumn
Imports TimeEditProject

''' <summary>
''' ControlConverter (job 13) and Module1.Serialize (job 21).
''' </summary>
Public Class ConverterTests

    ''' <summary>
    ''' The round trip has to carry a comma inside a text value, the size, and a property of a
    ''' sub-object (FlatAppearance.BorderSize), so the string form must keep all three and read them
    ''' back.
    ''' </summary>
    <Fact>
    Public Sub ConvertToAndFrom_RoundTripsAControl()
        Dim converter As New ControlConverter
        Dim original As New Button With {.Text = "OK, go", .Width = 90}
        original.FlatAppearance.BorderSize = 3
        Dim text = CStr(converter.ConvertTo(original, GetType(String)))
        Assert.StartsWith("Button@@", text)
        Dim rebuilt = Assert.IsType(Of Button)(converter.ConvertFrom(text))
        Assert.Equal("OK, go", rebuilt.Text)
        Assert.Equal(original.Size, rebuilt.Size)
        Assert.Equal(3, rebuilt.FlatAppearance.BorderSize)
        ' NestedBox sits in a namespace below the test assembly's name, and its type must still be
        ' found again when the text is turned back into a control.
        Assert.IsType(Of Nested.NestedBox)(converter.ConvertFrom(converter.ConvertTo(New Nested.NestedBox, GetType(String))))

        ' Text written by hand as TypeName@@Name:Value,Name:Value also builds a control. An
        ' unknown type name gives Nothing, not an exception.
        Dim typed = Assert.IsType(Of Button)(converter.ConvertFrom("Button@@Text:Hi,Width:70"))
        Assert.Equal("Hi", typed.Text)
        Assert.Equal(70, typed.Width)
        Assert.Null(converter.ConvertFrom("NoSuchControl@@Text:Hi"))

        ' ControlText is the column's string form of its control. Assigning it to a second column
        ' rebuilds a TimeEdit with its Hr24 setting kept.
        Dim column As New GridColumn With {.Control = New TimeEdit With {.Hr24 = True}}
        Dim other As New GridColumn With {.ControlText = column.ControlText}
        Assert.True(Assert.IsType(Of TimeEdit)(other.Control).Hr24)
    End Sub

    ''' <summary>
    ''' Clone returns a new control of the same type, while Copy fills a control that already
    ''' exists. Both carry list items, the selected index, check marks and tree nodes.
    ''' </summary>
    <Fact>
    Public Sub CloneAndCopy_CarryItemsSelectionChecksAndNodes()
        Dim list As New ListBox
        list.Items.AddRange({"a", "b", "c"})
        list.SelectedIndex = 1
        Dim listClone = Assert.IsType(Of ListBox)(ControlConverter.Clone(list))
        Assert.Equal({"a", "b", "c"}, listClone.Items.Cast(Of String)())
        Assert.Equal(1, listClone.SelectedIndex)

        Dim checks As New CheckedListBox
        checks.Items.AddRange({"x", "y"})
        checks.SetItemChecked(1, True)
        Dim checksCopy As New CheckedListBox
        ControlConverter.Copy(checks, checksCopy)
        Assert.Equal(2, checksCopy.Items.Count)
        Assert.False(checksCopy.GetItemChecked(0))
        Assert.True(checksCopy.GetItemChecked(1))

        Dim tree As New TreeView
        tree.Nodes.Add("first")
        tree.Nodes.Add("second")
        Dim treeClone = Assert.IsType(Of TreeView)(ControlConverter.Clone(tree))
        Assert.Equal({"first", "second"}, treeClone.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))

        ' Copying between different control types must not throw. The label's Text stays empty and
        ' takes nothing from the list.
        Dim label As New Label
        ControlConverter.Copy(list, label)
        Assert.Equal("", label.Text)
    End Sub

    <Fact>
    Public Sub Serialize_GivesXmlOrEmptyText()
        ' A list of strings serializes to XML with a UTF-8 declaration. Nothing gives empty text,
        ' and so does a Hashtable.
        Dim xml = Serialize(New List(Of String) From {"one"})
        Assert.StartsWith("<?xml version=""1.0"" encoding=""utf-8""?>", xml)
        Assert.Contains("<string>one</string>", xml)
        Assert.Equal("", Serialize(Nothing))
        Assert.Equal("", Serialize(New Hashtable))
    End Sub

End Class

Namespace Nested
    ''' <summary>A control in a namespace below its assembly's simple name.</summary>
    Public Class NestedBox
        Inherits TextBox
    End Class
End Namespace
