''' <summary>
''' Appends error text to a log file under C:\Temp, Errors.txt unless a name is given, and can also
''' show it in a message box. Static state lasts across calls: a list of messages already written,
''' used to skip repeats, and the current log path, whose change triggers a timestamped header. The
''' Exception overload joins message and stack trace and sends them through the string overload, and
''' On Error Resume Next keeps logging errors from reaching callers.
''' </summary>
Module _ErrMsg

    Public Sub ErrMsg(ByVal sMsg As String, Optional ByVal bShow As Boolean = False, Optional ByVal LogFileName As String = "", Optional ByVal LogOnce As Boolean = False)
        On Error Resume Next

        Static alreadyDoneList As New List(Of String)

        Static LogFileFullName As String

        LogFileName = LogFileName.Trim

        ' Messages starting with "<" and passed with LogOnce True bypass the repeat check; every
        ' other message is written only once per process.
        If Left(sMsg, 1) = "<" AndAlso LogOnce = True Then
            ' no action needed here
        Else
            If alreadyDoneList.Contains(sMsg) Then Exit Sub
            alreadyDoneList.Add(sMsg)
        End If

        Dim f As Integer = FreeFile()

        If IO.Directory.Exists("C:\Temp") = False Then
            MkDir("C:\Temp")
        End If

        Dim newLogFileFullName As String
        If LogFileName <> "" Then
            newLogFileFullName = "C:\Temp\" & LogFileName & ".txt"
        Else
            newLogFileFullName = "C:\Temp\Errors.txt"
        End If

        If LogFileFullName <> newLogFileFullName Then
            ' A log over 102400 bytes is deleted so the file starts over.
            If FileLen(newLogFileFullName) > 102400 Then
                Kill(newLogFileFullName)
            End If
            FileOpen(f, newLogFileFullName, OpenMode.Append, OpenAccess.Write)
            Print(f, vbCrLf & vbCrLf & "Date: " & Now.ToString("yyyy/MM/dd HH:mm:ss") & vbCrLf)
            FileClose(f)
            LogFileFullName = newLogFileFullName
        End If

        f = FreeFile()
        FileOpen(f, LogFileFullName, OpenMode.Append, OpenAccess.Write)
        Print(f, vbCrLf & vbCrLf & "Date: " & Now.ToString("yyyy/MM/dd HH:mm:ss") & vbCrLf)
        Print(f, sMsg)
        FileClose(f)

        If bShow Then
            On Error Resume Next
            MsgBox(sMsg)
        End If

    End Sub

    Public Sub ErrMsg(ByVal ex As Exception)
        If ex Is Nothing Then
            Exit Sub
        End If
        Dim errStr As String
        errStr = ex.Message & vbCrLf & ex.StackTrace & vbCrLf
        ErrMsg(errStr)
    End Sub

End Module
