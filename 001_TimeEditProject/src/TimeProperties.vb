' Adds time-of-day editing to an existing text box. The box text stays in the en-US "HH:mm" or
' "hh:mm tt" layout, and the selection is held at one character so that each typed digit
' overwrites one position and the hour, minute and AM/PM parts stay valid. The TextChanged handler
' rolls back any text that breaks the pattern. Text, NullableTime, NullableDateAndTime and Value
' build on each other, turning the box text into a time and then into a full date. The date comes
' from WorkingDayDate, which is stored in a field or read by reflection from a linked control.
' Up/Down keys and the mouse wheel step the part under the caret, and most members send their
' exceptions to ErrMsg.
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.ComponentModel

Imports System.Drawing.Design
''' <summary>
''' Designer data binding targets Value, which is DBNull for an empty box and a full date and time
''' otherwise.
''' </summary>
<DefaultBindingProperty("Value")>
Public Class TimeProperties : Inherits Component

    ''' <summary>
    ''' The edited box. Its Text is the only store of the time, so every value property is worked
    ''' out again from it, and its events drive all editing.
    ''' </summary>
    Private WithEvents _TextBox As TextBoxBase

    Private _Hr24 As Boolean
    ''' <summary>
    ''' Holds the date used when no control is linked. When a control is linked, it is reloaded from
    ''' that control.
    ''' </summary>
    Private _WorkingDayDate As Date = Nothing
    Private WithEvents _WorkingDayDateControl As Control

    Public Event Hr24Changed As EventHandler

    ''' <summary>
    ''' The en-US formats are set in the constructor so that "tt" always reads and writes AM/PM,
    ''' whatever the machine culture.
    ''' </summary>
    Private FormatProvider As System.Globalization.DateTimeFormatInfo
    ''' <summary>
    ''' Turns the regex group names Hour, Minute and AMPM back into TimePart values inside PartName.
    ''' </summary>
    Public PartNameConverter As New System.ComponentModel.EnumConverter(GetType(TimePart))

    ''' <summary>
    ''' The Text setter saves this flag, sets it while it writes the box, and then restores the
    ''' saved value, so a nested write keeps the outer setting.
    ''' </summary>
    Private _IgnoreTextChange As Boolean

    ''' <summary>
    ''' These obsolete fields are hidden from both the designer and the property grid, and they
    ''' carry no data.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Obsolete()> _
    <Browsable(False)> _
    Public CutCopyMaskFormat As DBNull

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Obsolete()> _
    <Browsable(False)> _
    Public TextMaskFormat As DBNull

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Obsolete()> _
    <Browsable(False)> _
    Public ResetOnSpace As DBNull

    ''' <summary>
    ''' Reads or replaces one two-character part of a time text by fixed offsets: hour at 0, minute
    ''' at 3 and AM/PM at 6. For "09:45 PM", Hour gives "09", Minute gives "45" and AMPM gives "PM".
    ''' In 24-hour mode AMPM is always empty, and any failure, such as text that is too short,
    ''' returns an empty string.
    ''' </summary>
    Private Property PartValue(ByVal vPartName As TimePart, ByVal sText As String) As String
        Get
            Try
                If String.IsNullOrEmpty(sText) OrElse vPartName = TimePart.None Then Return ""
                Select Case vPartName
                    Case TimePart.Hour
                        Return sText.Substring(0, 2)
                    Case TimePart.Minute
                        Return sText.Substring(3, 2)
                    Case TimePart.AMPM
                        If Hr24 Then Return ""
                        Return sText.Substring(6, 2)
                    Case Else
                        Return ""
                End Select
            Catch ex As Exception
                ErrMsg(ex)
                Return ""
            End Try
        End Get
        Set(ByVal sValue As String)
            Try
                ' Only values of exactly two characters are written. Anything else leaves the text
                ' unchanged.
                If vPartName = TimePart.None OrElse String.IsNullOrEmpty(sValue) OrElse sValue.Length <> 2 Then Exit Property
                ' An empty box is first given the default time through Value.
                If String.IsNullOrEmpty(sText) Then Value = DefaultValue
                Select Case vPartName
                    Case TimePart.Hour
                        ' Mid positions start at 1, so 1, 4 and 7 are the same places as offsets
                        ' 0, 3 and 6 in the getter.
                        Mid(sText, 1, 2) = sValue
                    Case TimePart.Minute
                        Mid(sText, 4, 2) = sValue
                    Case TimePart.AMPM
                        ' Writing an AM/PM part switches to 12-hour mode first, and Hr24 then
                        ' reformats the box.
                        If Hr24 Then Hr24 = False
                        Mid(sText, 7, 2) = sValue
                End Select
                ' sText is a copy, so the changed text is written back to the text box.
                Text = sText
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Builds the pattern for the current mode.
    ''' </summary>
    Private Function TimeRegex() As Regex
        Return TimeRegex(Hr24)
    End Function

    ''' <summary>
    ''' Builds a pattern that must match the whole string. In 24-hour mode it accepts 00:00 to
    ''' 23:59; in 12-hour mode it accepts 01:00 AM to 12:59 PM with exactly one space. The named
    ''' groups match the TimePart names, which lets PartName map a group back to its part.
    ''' ExplicitCapture keeps the unnamed groups out of the numbered list.
    ''' </summary>
    Private Function TimeRegex(ByVal vH24 As Boolean) As Regex
        Dim objOptions As RegexOptions
        Try
            objOptions = RegexOptions.IgnoreCase Or RegexOptions.ExplicitCapture
            If vH24 Then Return New Regex("^(?<Hour>([0-1]\d|2[0-3])):(?<Minute>[0-5]\d)$", objOptions)
            Return New Regex("^(?<Hour>(0[1-9]|1[0-2])):(?<Minute>[0-5]\d) (?<AMPM>(A|P)M)$", objOptions)
        Catch ex As Exception
            ErrMsg(ex)
            Return Nothing
        End Try
    End Function

    <RefreshProperties(RefreshProperties.All)> _
    <DefaultValue(False)> _
    Public Property Hr24 As Boolean
        Get
            Return _Hr24
        End Get
        Set(ByVal value As Boolean)
            Dim dValue As Nullable(Of DateTime)
            Try
                ' The time is read in the old mode and written back in the new one, so "01:30 PM"
                ' becomes "13:30" instead of failing to parse. If the mode does not change,
                ' nothing is rewritten and no event is raised.
                If _Hr24 <> value Then
                    dValue = NullableTime
                    _Hr24 = value
                    NullableTime = dValue
                    RaiseEvent Hr24Changed(Me, Nothing)
                End If
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Assigning the WithEvents field hooks the box events. Right-to-left layout is turned off so
    ''' that the fixed offsets 0 to 7 read left to right.
    ''' </summary>
    Public Sub New(ByVal TextBox As TextBoxBase)
        Try
            _TextBox = TextBox
            Dim objCultureInfo As New System.Globalization.CultureInfo("en-US")
            FormatProvider = objCultureInfo.DateTimeFormat
            _TextBox.RightToLeft = RightToLeft.No
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Judges a match already made against the current pattern. If there is no pattern, the result
    ''' counts as a match so that editing is not blocked.
    ''' </summary>
    Public Function IsMatch(ByVal Match As Match) As Boolean
        Try
            If TimeRegex() Is Nothing Then Return True
            If Match Is Nothing OrElse Not Match.Success Then Return False
            Return True
        Catch ex As Exception
            ErrMsg(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs the same test on a raw string. A null string makes Match throw, and the result is then
    ''' False.
    ''' </summary>
    Public Function IsMatch(ByVal sText As String) As Boolean
        Try
            Dim objRegEx As Regex = TimeRegex()
            If objRegEx Is Nothing Then Return True
            Dim Match As Match = objRegEx.Match(sText)
            If Match Is Nothing OrElse Not Match.Success Then Return False
            Return objRegEx.IsMatch(sText)
        Catch ex As Exception
            ErrMsg(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds the part that holds the caret. It matches the whole text and scans the groups from
    ''' last to first, returning the first group whose start is at or before SelectionStart. In
    ''' "09:45 PM" the groups start at 0, 3 and 6, so a caret at 4 gives Minute, a caret at 7 gives
    ''' AMPM and a caret at 2 gives Hour. Empty or non-matching text gives None.
    ''' </summary>
    Public Function PartName() As TimePart
        Try
            If String.IsNullOrEmpty(_TextBox.Text) Then Return TimePart.None
            Dim sText As String = _TextBox.Text
            Dim Match As Match = TimeRegex().Match(sText)
            If Match Is Nothing OrElse Not Match.Success Then
                Return TimePart.None
            End If
            For iPos As Integer = Match.Groups.Count - 1 To 0 Step -1
                ' Group 0 is the whole match and the named groups follow in pattern order, so
                ' scanning downward tests AMPM, then Minute, then Hour.
                If _TextBox.SelectionStart >= Match.Groups(iPos).Index Then Return PartNameConverter.ConvertFromString(TimeRegex().GroupNameFromNumber(iPos))
            Next
            Return TimePart.None
        Catch ex As Exception
            ErrMsg(ex)
            Return TimePart.None
        End Try
    End Function

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Format() As String
        Get
            Try
                ' HH runs from 00 to 23. hh with tt runs from 01 to 12 with an AM/PM designator.
                If Hr24 Then Return "HH:mm"
                Return "hh:mm tt"
            Catch ex As Exception
                ErrMsg(ex)
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' This is the starting text when a key press or HasValue fills an empty box. One o'clock is
    ''' valid in both patterns, whereas 00:00 would fail the 12-hour pattern.
    ''' </summary>
    Private ReadOnly Property DefaultValue As String
        Get
            Try
                If Hr24 Then Return "01:00"
                Return "01:00 AM"
            Catch ex As Exception
                ErrMsg(ex)
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Rolls back any change that breaks the pattern by restoring the last accepted text, which is
    ''' kept in a Static local for each instance. Empty text is always accepted. The rollback raises
    ''' TextChanged again, and that second pass stores the restored text.
    ''' </summary>
    Protected Sub OnTextChanged() Handles _TextBox.TextChanged
        Static sCurrentText As String
        Try
            If Not String.IsNullOrEmpty(_TextBox.Text) AndAlso TimeRegex() IsNot Nothing AndAlso Not TimeRegex().IsMatch(_TextBox.Text) Then
                _TextBox.Text = sCurrentText
                Exit Sub
            End If
            sCurrentText = _TextBox.Text
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Reshapes the hour before a typed digit lands, so that the result is still a valid hour. At
    ''' the first digit, a digit that cannot start an hour (3 to 9, or 2 in 12-hour mode) turns the
    ''' hour into "0x" and moves the selection to the second digit. For example, typing 7 at
    ''' position 0 of "11:30 AM" gives "07:30 AM". A leading 2 in 24-hour mode caps the second digit
    ''' at 3, and a leading 1 in 12-hour mode caps it at 2.
    ''' </summary>
    Private Sub OnHourKeyPress(ByRef e As System.Windows.Forms.KeyPressEventArgs)

        Try
            Dim AdjustHour As Boolean = False
            Select Case _TextBox.SelectionStart
                Case 0
                    Select Case e.KeyChar
                        Case "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c
                            AdjustHour = True
                        Case "2"c
                            If Not Hr24 Then
                                AdjustHour = True
                            Else
                                ' The Mid statement writes the changed string back through the
                                ' Text property, which parses and reformats it.
                                If _TextBox.Text(1) > "3"c Then Mid(Text, 2, 1) = "3"
                            End If
                        Case "1"c
                            If Not Hr24 AndAlso _TextBox.Text(1) > "2"c Then
                                Mid(Text, 2, 1) = "2"
                            End If
                    End Select
                ' At the second digit, the first digit decides. These cases reset the first digit
                ' to 0 so that the typed digit becomes a single-digit hour: a first digit above 2;
                ' a 2 followed by 4 to 9 in 24-hour mode; any 2 in 12-hour mode; and a 1 followed
                ' by 3 to 9 in 12-hour mode.
                Case 1
                    Select Case _TextBox.Text(0)
                        Case Is > "2"c
                            AdjustHour = True
                        Case "2"c
                            If Hr24 Then
                                Select Case e.KeyChar
                                    Case "4"c, "5"c, "6"c, "7"c, "8"c, "9"c
                                        AdjustHour = True
                                End Select
                            Else
                                AdjustHour = True
                            End If
                        Case "1"c
                            If Not Hr24 Then
                                Select Case e.KeyChar
                                    Case "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c
                                        AdjustHour = True
                                End Select
                            End If
                    End Select
            End Select
            ' The selection moves to position 1 with one character selected, so the key then
            ' overwrites the second digit.
            If AdjustHour Then _TextBox.Text = "0" & _TextBox.Text.Substring(1) : _TextBox.SelectionStart = 1 : _TextBox.SelectionLength = 1
            ' The key still passes through the shared filter, which lets digits through to the
            ' box.
            OnTimeKeyPress(e)
        Catch ex As Exception
            ErrMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Shared key filter. Digits pass through unchanged and are typed over the selection. P, L or
    ''' character code 1605 turns AM into PM, and A, W or character code 1589 turns it back; in
    ''' 24-hour mode these keys change nothing. A colon moves the caret to position 2, and every
    ''' other key is swallowed.
    ''' </summary>
    Private Sub OnTimeKeyPress(ByRef e As System.Windows.Forms.KeyPressEventArgs)
        Try
            Select Case e.KeyChar
                Case "P"c, "p"c, "L"c, "l"c, ChrW(1605)
                    ' Assigns Text rather than the box so that the new text is parsed and
                    ' reformatted. Replace is enough here because the only A or P in 12-hour text
                    ' is the designator.
                    If Not Hr24 AndAlso _TextBox.Text.Contains("A") Then Text = _TextBox.Text.Replace("A", "P")
                    ' Handled keeps the key out of the box. UpDown also calls this method with
                    ' made-up key events to flip AM and PM.
                    e.KeyChar = "0"c
                    e.Handled = True
                Case "A"c, "a"c, "W"c, "w"c, ChrW(1589)
                    If Not Hr24 AndAlso _TextBox.Text.Contains("P") Then Text = _TextBox.Text.Replace("P", "A")
                    e.KeyChar = "0"c
                    e.Handled = True
                Case ":"c
                    _TextBox.SelectionStart = 2
                    e.KeyChar = "0"c
                    e.Handled = True
                ' Digits fall through with the event left unhandled, so the box types them over
                ' the one-character selection.
                Case "0"c To "9"c
                Case Else
                    e.KeyChar = "0"c
                    e.Handled = True
            End Select
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Also handles the AM/PM part. A digit from 6 to 9 cannot be the tens digit of a minute, so
    ''' the tens digit is set to 0 and the selection moves to the ones digit, where the key then
    ''' lands. For example, typing 7 at position 3 of "10:45" gives "10:07".
    ''' </summary>
    Private Sub OnMinuteKeyPress(ByRef e As System.Windows.Forms.KeyPressEventArgs)
        Try
            Select Case e.KeyChar
                Case "6"c, "7"c, "8"c, "9"c
                    ' The Mid statement writes the changed string back through the box's Text
                    ' property.
                    Mid(_TextBox.Text, 4, 1) = "0"
                    _TextBox.SelectionStart = 4
                    _TextBox.SelectionLength = 1
            End Select
            OnTimeKeyPress(e)
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Assigning NullableTime to itself parses the text and writes it again in the current format
    ''' once the box and its parent are both shown.
    ''' </summary>
    Protected Sub OnParentVisibleChanged() Handles _TextBox.VisibleChanged
        Try
            If _TextBox.Visible AndAlso _TextBox.Parent IsNot Nothing AndAlso _TextBox.Parent.Visible Then

                NullableTime = NullableTime
            End If
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for typed characters. An empty box gets the default time, and a bare caret is
    ''' widened to one character so that each key overwrites exactly one position.
    ''' </summary>
    Protected Sub OnKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _TextBox.KeyPress
        Try
            If String.IsNullOrEmpty(_TextBox.Text) Then _TextBox.Text = DefaultValue
            If _TextBox.SelectionLength = 0 Then
                SelectOneChar()

            End If
            Dim sNewText As String = _TextBox.Text
            ' Mid positions start at 1, hence SelectionStart + 1. With "09:45" and the caret at 3,
            ' typing 2 tests "09:25". If that still matches, the key is left to the box unchanged.
            Mid(sNewText, _TextBox.SelectionStart + 1, 1) = e.KeyChar
            Dim Match As Match = TimeRegex().Match(sNewText)
            If IsMatch(Match) Then
                Exit Sub
            End If

            ' When the plain overwrite would not match, the part under the caret chooses the hour
            ' rules or the minute rules.
            Select Case PartName()
                Case TimePart.Hour
                    OnHourKeyPress(e)
                Case TimePart.AMPM, TimePart.Minute
                    OnMinuteKeyPress(e)
                Case Else
                    ' Outside any part, for example when the text does not match, the key is
                    ' discarded.
                    e.Handled = True
                    e.KeyChar = vbNullChar
            End Select
        Catch ex As Exception
            ErrMsg(ex)
        End Try

    End Sub

    <DefaultValue("")> _
    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <RefreshProperties(RefreshProperties.All)> _
    Public Property RawText As String
        Get
            Try
                If String.IsNullOrEmpty(_TextBox.Text) Then Return ""
                ' Always returns 24-hour "HH:mm", whatever the display mode, which gives a form
                ' that does not depend on the mode.
                Return NullableTime.Value.ToString("HH:mm")
            Catch ex As Exception
                ErrMsg(ex)
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            Try
                If String.IsNullOrEmpty(value) Then
                    _TextBox.Text = ""
                    Exit Property
                End If
                ' The input may start with "0." or "1.". A day of 1 adds 24 to the hour given to
                ' TimeSerial, so "1.02:30" passes 26 hours and 30 minutes. Only the clock time is
                ' shown.
                Dim objRegEx As New Regex("^((?<Day>[01])\.)?(?<Hour>([0-1]\d|2[0-3])):(?<Minute>[0-5]\d)$", RegexOptions.IgnoreCase Or RegexOptions.ExplicitCapture)

                Dim Match As Match = objRegEx.Match(value)
                If Match IsNot Nothing AndAlso Match.Success Then
                    Me.NullableTime = TimeSerial(If(Match.Groups("Day").Value = "1", 24, 0) + CInt(Match.Groups(TimePart.Hour.ToString).Value), _
                                                 CInt(Match.Groups(TimePart.Minute.ToString).Value), _
                                                 0)
                Else
                    ' A string that does not fit this pattern clears the box.
                    _TextBox.Text = ""
                End If

            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property


    ''' <summary>
    ''' Parses the assigned text with the current Format and writes it back in that same format.
    ''' Text that does not parse, such as a 12-hour string while Hr24 is set, is ignored and the box
    ''' stays as it was.
    ''' </summary>
    <RefreshProperties(RefreshProperties.All)> _
    <BindableAttribute(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Text As String
        Get
            Return _TextBox.Text
        End Get
        Set(ByVal value As String)
            ' This Static flag belongs to each instance and blocks re-entry into the setter while
            ' it runs. Every exit path clears it.
            Static IsUpdating As Boolean
            Try
                If IsUpdating Then Exit Property
                IsUpdating = True
                If value Is Nothing Then value = ""
                If String.IsNullOrEmpty(value) Then
                    _TextBox.Text = ""
                    IsUpdating = False
                    Exit Property
                End If
                Dim dValue As Date
                If Not Date.TryParseExact(value, Format, FormatProvider, System.Globalization.DateTimeStyles.AllowWhiteSpaces, dValue) Then
                    IsUpdating = False
                    Exit Property
                End If

                value = dValue.ToString(Format, FormatProvider)

                Dim bIgnore As Boolean = _IgnoreTextChange
                _IgnoreTextChange = True
                ' The selection is saved before the write and restored afterwards, so the caret
                ' stays on the part being edited. A failed restore is ignored.
                Dim iStart As Integer = _TextBox.SelectionStart
                Dim iLength As Integer = _TextBox.SelectionLength
                _TextBox.Text = value
                ' If the box text and the native window text disagree after the write, the window
                ' text is set directly from the box text.
                If _TextBox.Text <> value OrElse WindowText <> _TextBox.Text Then WindowText = _TextBox.Text
                _IgnoreTextChange = bIgnore
                Try
                    _TextBox.SelectionStart = iStart
                    _TextBox.SelectionLength = iLength
                Catch ex As Exception

                End Try

            Catch ex As Exception
                ErrMsg(ex)
            End Try
            IsUpdating = False
        End Set
    End Property

    Private Sub OnEditMouseDownUp() Handles _TextBox.MouseUp, _TextBox.MouseDown

        ' With FixLast set to False, a caret at the end steps back one character instead of
        ' wrapping to the start, so a click near the end selects the last character.
        SelectOneChar(False)

    End Sub


    ''' <summary>
    ''' Steps the part under the caret by Increament, and an empty box just gets the default time.
    ''' Hours add 24 + Increament hours, and minutes add 1440 + Increament × step. The extra whole
    ''' day keeps a negative step above the minimum date, and the day is dropped again because
    ''' NullableTime keeps only the time. Failures inside a step are swallowed without calling
    ''' ErrMsg.
    ''' </summary>
    Public Overridable Sub UpDown(ByVal Increament As Integer)


        Try
            Dim tpPartName As TimePart = PartName()
            Dim iMinutesToNextFive As Integer
            If _TextBox.Text = "" Then
                HasValue = True
                Exit Sub
            End If
            Try
                Select Case tpPartName
                    Case TimePart.Minute
                        Dim nt = NullableTime
                        If Not nt.HasValue Then nt = DateTime.MinValue
                        ' Minutes move to the next multiple of five. At 10:43 the step is 2, so Up
                        ' gives 10:45. At 10:45 the step is 5, so Down gives 10:40.
                        iMinutesToNextFive = 5 - (nt.Value.Minute Mod 5)
                        NullableTime = NullableTime.Value.AddMinutes(1440 + (Increament * iMinutesToNextFive))
                    Case TimePart.Hour
                        NullableTime = NullableTime.Value.AddHours(24 + Increament)
                    Case TimePart.AMPM
                        If _TextBox.Text.Contains("PM") Then
                            ' The AM/PM part flips by sending a made-up A or P key through the
                            ' shared filter.
                            OnTimeKeyPress(New System.Windows.Forms.KeyPressEventArgs("A"c))
                        Else
                            OnTimeKeyPress(New System.Windows.Forms.KeyPressEventArgs("P"c))
                        End If
                End Select
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    Private Sub OnEditMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _TextBox.MouseWheel
        ' Each wheel event moves one step in the wheel's direction, whatever the size of the
        ' delta.
        UpDown(Math.Sign(e.Delta))
    End Sub

    Protected Sub OnKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _TextBox.KeyUp
        Try
            ' Left is skipped because OnKeyDown has already placed the caret for it.
            If e.KeyCode = Keys.Left Then Exit Sub
            SelectOneChar(True)
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps a one-character selection so that typing overwrites. A caret at the end or at position
    ''' 5 or beyond either wraps to 0 (when FixLast is set) or steps back one. Any other caret moves
    ''' forward past a colon or space, so a caret at 2 in "09:45" moves to 3. Moving right with the
    ''' keys past the minutes therefore wraps to the hour.
    ''' </summary>
    Protected Overridable Sub SelectOneChar(Optional ByVal FixLast As Boolean = True)
        Try
            If _TextBox.TextLength = 0 Then Exit Sub
            If _TextBox.SelectionStart = _TextBox.TextLength OrElse _TextBox.SelectionStart >= 5 Then
                If FixLast Then
                    _TextBox.SelectionStart = 0
                Else
                    _TextBox.SelectionStart -= 1
                End If
            Else
                Dim sTest As String = _TextBox.Text
                While Array.IndexOf(": ".ToCharArray, sTest.Chars(_TextBox.SelectionStart)) <> -1
                    _TextBox.SelectionStart += 1
                    Application.DoEvents()
                End While
            End If
            _TextBox.SelectionLength = 1
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Up and Down step the part under the caret and are consumed. Left places the caret one digit
    ''' back, skipping the colon (3 becomes 1 and 4 becomes 3), and leaves the key to the box. Every
    ''' path ends by snapping the selection back to one character.
    ''' </summary>
    Protected Sub OnKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _TextBox.KeyDown
        Try
            Select Case e.KeyData
                Case Keys.Down
                    UpDown(-1)
                    e.Handled = True
                Case Keys.Up
                    UpDown(1)
                    e.Handled = True
                Case Keys.Left
                    Select Case _TextBox.SelectionStart
                        Case 0
                        Case 1
                            _TextBox.SelectionStart = 0
                        Case 2, 3
                            _TextBox.SelectionStart = 1
                        Case Is > 3
                            _TextBox.SelectionStart = 3
                        Case Else
                    End Select
                    e.Handled = False
                Case Keys.Delete
                    ' Delete empties the whole box, which clears the value. Empty text passes the
                    ' TextChanged check.
                    _TextBox.ResetText()
                    e.Handled = True
                    e.SuppressKeyPress = True
                Case Keys.Back
                    ' Backspace deletes no characters. Instead it resets the part before the caret
                    ' to that part's default.
                    e.Handled = True
                    e.SuppressKeyPress = True
                    If String.IsNullOrEmpty(_TextBox.Text) Then Exit Select
                    Dim objMatch As Match = TimeRegex.Match(_TextBox.Text)
                    If objMatch Is Nothing Then Exit Select
                    If Not objMatch.Success Then Exit Select
                    ' A caret at the start wraps to the end and then steps back one place. With
                    ' "09:45" and the caret at 3, the caret moves to 2, which PartName reads as
                    ' Hour, so the hour is reset.
                    If _TextBox.SelectionStart = 0 Then _TextBox.SelectionStart = _TextBox.TextLength
                    If _TextBox.SelectionStart > 0 Then _TextBox.SelectionStart -= 1
                    Dim tpPtName As TimePart = PartName()
                    Dim sDefault As String = ""
                    Select Case tpPtName
                        Case TimePart.Hour
                            If Hr24 Then
                                ' A 12-hour hour has no 00, so the reset hour there is 01.
                                sDefault = "00"
                            Else
                                sDefault = "01"
                            End If
                        Case TimePart.AMPM
                            sDefault = "AM"
                        Case Else
                            sDefault = "00"
                    End Select

                    If sDefault <> "" Then PartValue(tpPtName, _TextBox.Text) = sDefault
                Case Else
            End Select
            SelectOneChar(True)
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads and writes the box's native window text through the Win32 GetWindowText and
    ''' SetWindowText calls. The Text setter uses it to keep the native text in step.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Protected Property WindowText() As String
        Get
            Try
                ' Outside Windows there is no User32.dll, and the text box's own text is the window text.
                If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return _TextBox.Text
                ' The 255-character buffer limits how much text is read, and the padding spaces
                ' are trimmed off.
                Dim sText As String = Space(255)
                GetWindowText(_TextBox.Handle, sText, 255)
                Return sText.Trim
            Catch ex As Exception
                ErrMsg(ex)
                Return ""
            End Try

        End Get
        Set(ByVal Value As String)
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Property
            SetWindowText(_TextBox.Handle, Value)
        End Set
    End Property

    ''' <summary>
    ''' Formats in the current mode with en-US designators: 13:05 gives "01:05 PM" in 12-hour mode
    ''' and "13:05" in 24-hour mode.
    ''' </summary>
    Public Function ToText(ByVal vDate As DateTime) As String
        Try
            Return vDate.ToString(Format, FormatProvider)
        Catch ex As Exception
            ErrMsg(ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Tries 24-hour "HH:mm" first and then the current Format, keeping only the time of day on the
    ''' TimeSerial base date. Empty input, or text that neither format accepts, goes to ErrMsg and
    ''' returns Nothing, which is the default DateTime, 00:00.
    ''' </summary>
    Public Function Convert(ByVal sDate As String) As DateTime
        Try
            If String.IsNullOrEmpty(sDate) Then Throw New InvalidOperationException("Date string is empty")
            Dim dDate As Date
            Try
                dDate = DateTime.ParseExact(sDate, "HH:mm", FormatProvider, System.Globalization.DateTimeStyles.AllowWhiteSpaces)
            Catch ex As Exception
                dDate = DateTime.ParseExact(sDate, Format, FormatProvider, System.Globalization.DateTimeStyles.AllowWhiteSpaces)
            End Try
            Return TimeSerial(dDate.Hour, dDate.Minute, dDate.Second)
        Catch ex As Exception
            ErrMsg(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Drops the date and any fraction of a second, keeping hours, minutes and seconds.
    ''' </summary>
    Public Shared Function TimeOnly(ByVal vDate As Date) As Date
        Return TimeSerial(vDate.Hour, vDate.Minute, vDate.Second)
    End Function

    <Editor(GetType(SimpleEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <TypeConverter(GetType(TimeConverter))> _
    <RefreshProperties(RefreshProperties.All)> _
    <Category("_Value")> _
    <DefaultValue(GetType(Nullable(Of DateTime)), "Nothing")> _
    Public Overridable Property NullableTime As Nullable(Of DateTime)
        Get
            Try
                If String.IsNullOrEmpty(_TextBox.Text) Then Return Nothing
                Return Convert(_TextBox.Text)
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            Try
                If value.HasValue Then
                    Text = ToText(value.Value)
                    Exit Property
                End If
                _TextBox.Text = ""
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property


    <RefreshProperties(RefreshProperties.All)> _
    <DefaultValue(GetType(Nullable(Of DateTime)), "0001/01/01 00:00")> _
    <Browsable(True)> _
    <TypeConverter(GetType(DateAndTimeConverter))> _
    <Category("_Value")> _
    <Editor(GetType(SimpleEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property NullableDateAndTime As Nullable(Of DateTime)
        Get
            Try
                If String.IsNullOrEmpty(_TextBox.Text) Then Return Nothing
                Dim tTime = NullableTime.Value
                If tTime < _WorkingDayEndTime Then
                    Return WorkingDayDate.AddTicks(tTime.Ticks).AddDays(1)
                Else
                    Return WorkingDayDate.AddTicks(tTime.Ticks)
                End If
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            Try
                If Not value.HasValue Then
                    _TextBox.Text = ""
                    Exit Property
                End If
                ' A value on the base day 1/1/0001 carries only a time, so the working day is left
                ' unchanged. A real date sets the working day, going back one day when the time
                ' falls before the end time.
                If value.Value.Date >= #1/2/0001# Then

                    If TimeOnly(value.Value) < _WorkingDayEndTime Then
                        WorkingDayDate = value.Value.Date.AddDays(-1)
                    Else
                        WorkingDayDate = value.Value.Date
                    End If
                End If


                NullableTime = TimeOnly(value.Value)
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property

    <Category("_Value")> _
    <DefaultValue(False)> _
    Public Property IncludeDateInValueSet As Boolean

    <Category("_Value")> _
    <TypeConverter(GetType(DateAndTimeConverter))> _
    <RefreshProperties(RefreshProperties.All)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <BindableAttribute(True)> _
    <Browsable(False)> _
    <Editor(GetType(SimpleEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Overridable Property Value() As Object
        Get
            Try
                If String.IsNullOrEmpty(_TextBox.Text) Then Return DBNull.Value
                Return NullableDateAndTime.Value
            Catch ex As Exception
                ErrMsg(ex)
                Return DBNull.Value
            End Try
        End Get
        Set(ByVal value As Object)
            Try
                Dim objCVR As New TimeConverter
                objCVR.IncludeDateInValueSet = IncludeDateInValueSet
                Dim dValue = objCVR.ConvertFrom(value)
                If IncludeDateInValueSet Then
                    NullableDateAndTime = CType(dValue, Nullable(Of DateTime))
                Else
                    NullableTime = CType(dValue, Nullable(Of DateTime))
                End If

            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property

    <Category("_Value")> _
    <DefaultValue(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property HasValue() As Boolean
        Get
            Return Not String.IsNullOrEmpty(_TextBox.Text)
        End Get
        Set(ByVal Value As Boolean)
            Try
                If Value Then
                    _TextBox.Text = DefaultValue
                Else
                    _TextBox.Text = ""
                End If
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property


    <Editor(GetType(SimpleEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <TypeConverter(GetType(TimeConverter))> _
    <DefaultValue(GetType(Date), "0001/01/01 00:00")> _
    <RefreshProperties(RefreshProperties.All)> _
    <Category("_Value")> _
    Public Property WorkingDayEndTime As Date = Nothing

    <EditorAttribute(GetType(SimpleEditor), GetType(UITypeEditor))> _
    <TypeConverter(GetType(DateConverter))> _
    <DefaultValue(GetType(Date), "0001/01/01")> _
    <RefreshProperties(RefreshProperties.All)> _
    <Category("_Value")> _
    Public Property WorkingDayDate As Date
        Get
            Try
                If _WorkingDayDateControl Is Nothing Then Return _WorkingDayDate
                Return Me.WorkingDayDate(_WorkingDayDateControl)
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As Date)
            Me.WorkingDayDate(_WorkingDayDateControl) = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes a date on any control through the properties named by
    ''' DateControlHasValueProperty and DateControlValueProperty. The defaults, Checked and Value,
    ''' match DateTimePicker. A control that reports no value, or a value that is not a date, reads
    ''' as Nothing, which is the minimum date. A control without the value property raises an error
    ''' that ErrMsg reports.
    ''' </summary>
    Private Property WorkingDayDate(ByVal ctl As Control) As Date
        Get
            Dim PropInfoHasValue As Reflection.PropertyInfo
            Dim p As Reflection.PropertyInfo
            Dim objValue As Object
            Try
                PropInfoHasValue = ctl.GetType.GetProperty(DateControlHasValueProperty)
                If PropInfoHasValue IsNot Nothing Then
                    If Not CType(PropInfoHasValue.GetValue(ctl, Nothing), Boolean) Then Return Nothing
                End If


                p = ctl.GetType.GetProperty(DateControlValueProperty)
                If p Is Nothing Then Throw New InvalidOperationException
                objValue = p.GetValue(ctl, Nothing)
                If IsDate(objValue) Then Return CDate(objValue).Date
                Return Nothing
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As Date)
            Try
                ' Without a linked control the date is kept in _WorkingDayDate, which the getter
                ' then returns. With one, the cache follows the control's TextChanged event.
                If ctl Is Nothing Then _WorkingDayDate = Value : Exit Property
                Dim p As Reflection.PropertyInfo
                Dim PropInfoHasValue As Reflection.PropertyInfo
                p = ctl.GetType.GetProperty(DateControlValueProperty)
                If p Is Nothing Then Throw New InvalidOperationException
                PropInfoHasValue = ctl.GetType.GetProperty(DateControlHasValueProperty)
                ' The control is marked as holding a value before the date is written, and the
                ' mark is removed if the write fails.
                If PropInfoHasValue IsNot Nothing Then PropInfoHasValue.SetValue(ctl, True, Nothing)

                Try
                    p.SetValue(ctl, Value.Date, Nothing)
                Catch ex As Exception
                    If PropInfoHasValue IsNot Nothing Then PropInfoHasValue.SetValue(ctl, False, Nothing)
                End Try

            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property

    <RefreshProperties(RefreshProperties.All)> _
    <Category("_Value")> _
    <DefaultValue(GetType(Control), "Nothing")> _
    <EditorAttribute(GetType(UITypeEditor), GetType(Object))> _
    Public Property WorkingDayDateControl As Control
        Get
            Return _WorkingDayDateControl
        End Get
        Set(ByVal Value As Control)
            ' Assigning the WithEvents field moves the TextChanged handler from the old control to
            ' the new one.
            _WorkingDayDateControl = Value
        End Set
    End Property

    <Category("_Value")> _
    <DefaultValue("Checked")> _
    Public Property DateControlHasValueProperty As String = "Checked"

    <Category("_Value")> _
    <DefaultValue("Value")> _
    Public Property DateControlValueProperty As String = "Value"

    Public Sub OnDateControlValueChanged() Handles _WorkingDayDateControl.TextChanged
        ' When the control reports no value, the stored date becomes the minimum date.
        _WorkingDayDate = WorkingDayDate(_WorkingDayDateControl)
    End Sub

End Class
