' Test input: window messages handed to a control's own WndProc, the way the message loop hands
' real keys, characters, clicks and wheel notches to it.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Input
    Private ReadOnly WndProcMethod As Reflection.MethodInfo =
        GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

    Public Sub Send(target As Control, msg As Integer, wParam As Integer, Optional lParam As Integer = 0)
        WndProcMethod.Invoke(target, New Object() {Message.Create(target.Handle, msg, New IntPtr(wParam), New IntPtr(lParam))})
    End Sub

    ''' <summary>WM_KEYDOWN then WM_KEYUP.</summary>
    Public Sub Press(target As Control, key As Keys)
        Send(target, &H100, key)
        Send(target, &H101, key)
    End Sub

    ''' <summary>WM_KEYDOWN, WM_CHAR and WM_KEYUP for each character.</summary>
    Public Sub Type(target As Control, text As String)
        For Each ch As Char In text
            Dim key As Integer = AscW(Char.ToUpperInvariant(ch))
            Send(target, &H100, key)
            Send(target, &H102, AscW(ch))
            Send(target, &H101, key)
        Next
    End Sub

    ''' <summary>One WM_MOUSEWHEEL notch; a positive delta turns the wheel away from the user.</summary>
    Public Sub Wheel(target As Control, delta As Integer)
        Send(target, &H20A, delta << 16)
    End Sub

    ''' <summary>A left click at a point of the control, with the cursor moved there first.</summary>
    Public Sub Click(target As Control, Optional x As Integer = 5, Optional y As Integer = 5)
        Cursor.Position = target.PointToScreen(New Point(x, y))
        Send(target, &H201, 1, (y << 16) Or x)
        Send(target, &H202, 0, (y << 16) Or x)
        Application.DoEvents()
    End Sub

    ''' <summary>A shown form holding the controls, one under the other.</summary>
    Public Function ShowForm(ParamArray controls As Control()) As Form
        Dim form As New Form With {.Width = 600, .Height = 400}
        Dim top As Integer = 0
        For Each c In controls
            c.Top = top
            top += c.Height + 30
            form.Controls.Add(c)
        Next
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>The grid's entry for a property, found from the root of its items.</summary>
    Public Function Entry(grid As PropertyGrid, name As String) As GridItem
        Dim root As GridItem = grid.SelectedGridItem
        While root.Parent IsNot Nothing
            root = root.Parent
        End While
        Dim pending As New Stack(Of GridItem)({root})
        While pending.Count > 0
            Dim item = pending.Pop()
            If item.PropertyDescriptor IsNot Nothing AndAlso item.PropertyDescriptor.Name = name Then Return item
            For Each child As GridItem In item.GridItems
                pending.Push(child)
            Next
        End While
        Return Nothing
    End Function
End Module
