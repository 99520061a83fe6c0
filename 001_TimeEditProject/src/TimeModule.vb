' Wraps the Win32 calls that set and read a window's text, and names the editable parts of a time
' value.
Imports System.Runtime.InteropServices

Module TimeModule

    <DllImport("User32.dll", EntryPoint:="SetWindowText", CharSet:=CharSet.Auto)> Public Function SetWindowText(ByVal hWnd As IntPtr, ByVal text As String) As Integer
    End Function

    ''' <summary>
    ''' cch is the buffer capacity in characters, so lpString should already hold that many
    ''' characters for GetWindowText to write into.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="GetWindowText", CharSet:=CharSet.Auto)> Public Function GetWindowText(ByVal hWnd As IntPtr, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, ByVal cch As Integer) As Integer
    End Function

End Module

Public Enum TimePart
    None = 0
    Minute = 1
    Hour = 2
    AMPM = 3
End Enum
