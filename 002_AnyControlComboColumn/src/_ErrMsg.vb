' Appends error messages to a text log under C:\Temp and can also show them in a message box. The
' exception overload builds the text from the message and stack trace. Static state lasts for the
' whole process: the current log path, and the messages already written, which are skipped on
' later calls.
Option Compare Text

Module _ErrMsg

  Public Sub ErrMsg(sMsg As String, Optional bShow As Boolean = False, Optional LogFileName As String = "", Optional LogOnce As Boolean = False)
    ' A failure in any step is skipped, so logging never raises an error to the caller.
    On Error Resume Next '20150807
    Static LogFileFullName As String
    Static alreadyDoneList As New List(Of String)
    LogFileName = LogFileName.Trim

    ' A message starting with "<" is logged on every call when LogOnce is True; any other message
    ' is logged only the first time it is seen.
    If Left(sMsg, 1) = "<" AndAlso LogOnce Then
    Else
      If alreadyDoneList.Contains(sMsg) Then
        Exit Sub
      End If
      alreadyDoneList.Add(sMsg)
    End If

    Dim f = FreeFile()
    If Not IO.Directory.Exists("C:\Temp") Then MkDir("C:\Temp")

    Dim newLogFileFullName As String
    If LogFileName = "" Then
      newLogFileFullName = "C:\Temp\Errors.txt"
    Else
      newLogFileFullName = "C:\Temp\" & LogFileName & ".txt"
    End If

    ' Runs on the first call and whenever the target file changes. A file over 102400 bytes is
    ' deleted before a fresh date header is written.
    If LogFileFullName <> newLogFileFullName Then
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

  Public Sub ErrMsg(ex As Exception)
    ' A Nothing exception writes nothing.
    If ex Is Nothing Then Exit Sub

    Dim sMsg = ex.Message & vbCrLf & ex.StackTrace & vbCrLf
    ErrMsg(sMsg)

    Return
  End Sub


End Module
