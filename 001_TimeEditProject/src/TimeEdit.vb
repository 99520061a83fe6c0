' Implements a TextBox that holds one time of day as fixed-position text: "HH:mm" in 24-hour mode,
' or "hh:mm tt" with en-US AM/PM in 12-hour mode. Every text write goes through the Text override,
' which parses and reformats it. OnTextChanged puts back the last valid text when the time regex
' rejects a new one, so the box is either empty or a valid time. Key, mouse and wheel handlers
' keep one character selected, and PartName maps it to the hour, minute or AM/PM part for fix-ups
' and UpDown steps. NullableDateAndTime and Value add a working-day date, read by reflection from
' an optional date control or from a cache.
Imports System.Text
Imports System.Windows.Forms.Design
Imports System.Drawing.Design
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Reflection
''' <summary>
''' A very basic Masked TextBox for Time.
''' </summary>
''' <remarks>
''' This control is ment to Accept only Time.
''' HH:mm [AM|PM] i.e. (02:00 AM) for 12 Hour Format.
''' HH:mm         i.e. (00:00)   for 24 Hour Format.
''' </remarks>
<Designer(GetType(TimeEditDesigner)), _
DefaultBindingProperty("Value"), _
ToolboxItem(True)> _
Public Class TimeEdit
    Inherits TextBox

    ''' <summary>
    ''' Writes the native edit window's text directly; only WindowText calls it, and only on Windows
    ''' NT platforms.
    ''' </summary>
    Private Declare Auto Function SetWindowText Lib "User32.dll" (ByVal hWnd As IntPtr, ByVal text As String) As Integer

    ''' <summary>
    ''' Copies the native window text into the passed string buffer, which WindowText pre-fills with
    ''' 255 spaces before the call.
    ''' </summary>
    Private Declare Auto Function GetWindowText Lib "User32.dll" (ByVal hWnd As IntPtr, ByVal lpString As String, ByVal cch As Integer) As Integer
#Region "Working Day Time and date"


    ''' <summary>
    ''' Selects 24-hour mode; it decides the regex, Format, DefaultValue and whether an AM/PM part
    ''' exists. Change it through Hr24 so the current time is carried over to the new layout.
    ''' </summary>
    Private _Hr24 As Boolean
    ''' <summary>
    ''' Compared with the time-of-day values built by Convert and TimeOnly, which lie on 0001/01/01,
    ''' so with its default date only its time part matters.
    ''' </summary>
    Private _WorkingDayEndTime As DateTime
    ''' <summary>
    ''' Specifies the last hour of the working day.
    ''' The working Day date variable is enteriged once the Entered time is less than WorkingDayEndTime
    ''' </summary>
    ''' <value>Default Value is 00:00</value>
    ''' <returns>Time as DateTime</returns>
    ''' <remarks>this Value is used to compute date and time only.</remarks>
    <EditorAttribute(GetType(SimpleEditor), GetType(UITypeEditor)), _
    CategoryAttribute("_Value"), _
    DefaultValueAttribute(GetType(DateTime), "0001/01/01 00:00"), _
    RefreshProperties(RefreshProperties.All), _
    TypeConverterAttribute(GetType(TimeConverter))> _
    Public Property WorkingDayEndTime() As DateTime
        Get
            Return _WorkingDayEndTime
        End Get
        Set(ByVal value As DateTime)
            _WorkingDayEndTime = value
        End Set
    End Property

    ''' <summary>
    ''' Cached working date, returned when no date control is attached and refreshed from the
    ''' control each time the control's text changes.
    ''' </summary>
    Private _WorkingDayDate As DateTime
    ''' <summary>
    ''' current Working Day date.
    ''' </summary>
    ''' <value>Default Value is 0001/01/01</value>
    ''' <returns>days as DateTime. </returns>
    ''' <remarks>this Value is used to compute date and time only.</remarks>
    <EditorAttribute(GetType(SimpleEditor), GetType(UITypeEditor)), _
    CategoryAttribute("_Value"), _
    DefaultValueAttribute(GetType(DateTime), "0001/01/01"), _
    RefreshProperties(RefreshProperties.All), _
    TypeConverterAttribute(GetType(DateConverter))> _
    Public ReadOnly Property WorkingDayDate() As DateTime
        Get
            ' With a date control attached the date is read live from it; otherwise the cached
            ' field is returned. Any failure yields Nothing, which for DateTime is
            ' DateTime.MinValue.
            Try
                If _WorkingDayDateControl Is Nothing Then
                    Return _WorkingDayDate
                Else
                    Return Me.WorkingDayDate(_WorkingDayDateControl)
                End If
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try

        End Get
    End Property
    ''' <summary>
    ''' Declared WithEvents so OnDateControlValueChanged follows whichever control is assigned;
    ''' reassigning the field moves the handler to the new control.
    ''' </summary>
    Private WithEvents _WorkingDayDateControl As Control

    ''' <summary>
    ''' Gets or sets the current working DateTime value.
    ''' </summary>
    ''' <value>Control Value Property must be directly or indirectly convertible to DateTime</value>
    ''' <returns>ctl.Value as DateTime</returns>
    ''' <remarks>this Value is used to compute date only.</remarks>
    Friend Property WorkingDayDate(ByVal ctl As Control) As DateTime
        Get
            ' Reads the date by reflection, so any control fits that has a property named by
            ' DateControlValueProperty; with the defaults "Checked" and "Value" a DateTimePicker
            ' with a check box matches. An unchecked control, a non-date value or a missing
            ' property all give DateTime.MinValue.
            Try
                Dim validator As PropertyInfo = ctl.GetType().GetProperty(DateControlHasValueProperty)

                ' assume valid if we don't have a value validator property
                If validator IsNot Nothing Then
                    ' The Boolean property acts as a has-value flag: while it is False the control
                    ' counts as empty even if its value property holds a date.
                    If Not CType(validator.GetValue(ctl, Nothing), Boolean) Then
                        Return Nothing
                    End If
                End If

                Dim prop As PropertyInfo = ctl.GetType().GetProperty(DateControlValueProperty)
                If prop Is Nothing Then
                    Throw New InvalidOperationException()
                End If

                Dim value As [Object] = prop.GetValue(ctl, Nothing)

                ' Only the date part is kept; the time comes from this control's own text.
                If IsDate(value) Then
                    Return CDate(value).Date
                End If

                Return Nothing
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try

        End Get
        Set(ByVal value As DateTime)
            ' Writes value.Date into the control. The has-value flag is raised first; if the value
            ' property rejects the date, the flag is lowered again so the control reads back as
            ' empty rather than keeping an older date.
            Try

                ' Without a date control the date is kept in the cache that WorkingDayDate returns.
                If (ctl Is Nothing) Then _WorkingDayDate = value : Return


                Dim prop As PropertyInfo = ctl.GetType().GetProperty(DateControlValueProperty)
                If prop Is Nothing Then
                    Throw New InvalidOperationException()
                End If
                Dim validator As PropertyInfo = ctl.GetType().GetProperty(DateControlHasValueProperty)

                If validator IsNot Nothing Then
                    validator.SetValue(ctl, True, Nothing)
                End If

                Try
                    prop.SetValue(ctl, value.Date, Nothing)

                Catch

                    If validator IsNot Nothing Then
                        validator.SetValue(ctl, False, Nothing)
                    End If

                End Try
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the square Control used to accept date.
    ''' </summary>
    ''' <value>Control Editor uses Value Property as Control[inderName] assignd by DateControlHasValueProperty and DateControlValueProperty</value>
    ''' <returns>Control</returns>
    ''' <remarks>attention this Control Value must be convertible to DateTime.</remarks>
    <EditorAttribute(GetType(UITypeEditor), _
    GetType(Object)), _
    CategoryAttribute("_Value"), _
    DefaultValueAttribute(GetType(Control), "Nothing"), _
    RefreshProperties(RefreshProperties.All)> _
    Public Property WorkingDayDateControl() As Control
        Get
            Return _WorkingDayDateControl
        End Get
        Set(ByVal value As Control)
            _WorkingDayDateControl = value
        End Set
    End Property
    ''' <summary>
    ''' Keeps _WorkingDayDate in step with the date control, so the cache still holds the last date
    ''' seen if the control is later detached.
    ''' </summary>
    Public Sub OnDateControlValueChanged() Handles _WorkingDayDateControl.TextChanged
        _WorkingDayDate = Me.WorkingDayDate(_WorkingDayDateControl)
    End Sub
    ''' <summary>Gets/Sets the name of date Control Valid property.
    ''' State checks use this boolean Value to take or not the Control state into account when accepting date. 
    ''' </summary>
    ''' <value>Double check that the given Text represents a valid Control property</value>
    ''' <returns>Name as String of a boolean Property of date Control</returns>
    ''' <remarks>Default value is Checked.</remarks>
    <CategoryAttribute("_Value"), _
    DefaultValueAttribute("Checked")> _
    Public Property DateControlHasValueProperty() As String

    ''' <summary>Gets/Sets the name of date Control Value property.
    ''' Used to Accept or Set the Control date Value. </summary>
    ''' <value>Double check that the given Text represents a valid Control property</value>
    ''' <returns>Name as String of the Property to hold a DateTime value</returns>
    ''' <remarks>Default value is Value.</remarks>
    <CategoryAttribute("_Value"), _
    DefaultValueAttribute("Value")> _
        Public Property DateControlValueProperty() As String

#End Region
#Region "Time Part selection and setting in default by sender or requestor demand"
    ''' <summary>specify the index of each part search bin.</summary>
    ''' <param name="vPartName">TimePart Enumeration as requested part</param>
    ''' <param name="sText">String to look into</param>
    ''' <returns>String</returns>
    Private Property PartValue(ByVal vPartName As TimePart, ByVal sText As String) As String
        Get
            ' Relies on the fixed layout both formats share: hour at 0-1, colon at 2, minute at
            ' 3-4, and in 12-hour mode a space at 5 and AM/PM at 6-7. For "02:45 PM" the parts are
            ' "02", "45" and "PM"; a text too short for the part throws and yields "".
            Try

                If String.IsNullOrEmpty(sText) OrElse vPartName = TimePart.None Then Return ""
                Select Case vPartName

                    Case TimePart.Hour
                        Return sText.Substring(0, 2)

                    Case TimePart.Minute
                        Return sText.Substring(3, 2)

                    Case TimePart.AMPM

                        If _Hr24 Then Return ""
                        Return sText.Substring(6, 2)



                    Case Else
                        Return ""

                End Select
            Catch ex As Exception
                ErrMsg(ex)
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            ' Only a two-character value for a real part is written; anything else leaves the text
            ' unchanged. Mid$ positions are 1-based, so 1, 4 and 7 match indexes 0, 3 and 6 used
            ' by the getter.
            Try

                If vPartName <> TimePart.None Then
                    If String.IsNullOrEmpty(value) Then Exit Property
                    If value.Length <> 2 Then Exit Property
                Else
                    Exit Property
                End If
                If String.IsNullOrEmpty(sText) Then Me.Value = DefaultValue
                Select Case vPartName


                    Case TimePart.Hour
                        Mid$(sText, 1, 2) = value

                    Case TimePart.Minute
                        Mid$(sText, 4, 2) = value

                    Case TimePart.AMPM

                        ' Writing an AM/PM part first turns 24-hour mode off through Hr24.
                        If _Hr24 Then Hr24 = False
                        Mid$(sText, 7, 2) = value
                    Case Else

                End Select
                ' sText is a copy, so the changed text is written back to the control.
                Text = sText
            Catch ex As Exception
                ErrMsg(ex)
            End Try

        End Set
    End Property
#End Region
#Region "RegexPattern"

    ''' <summary>
    ''' Builds a new Regex on each call for the current mode; PartName calls it twice and uses the
    ''' group numbering of both, which is the same because the pattern is.
    ''' </summary>
    Private Function TimeRegex() As Regex
        Return TimeRegex(_Hr24)
    End Function

    Private Function TimeRegex(ByVal vH24 As Boolean) As Regex
        Try
            ' ExplicitCapture keeps only the named groups, so group 0 is the whole match followed
            ' by Hour, Minute and AMPM in that order, which PartName depends on.
            Dim RegexOptions As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.ExplicitCapture

            Select Case vH24
                Case True
                    ' Hours 00-23 and minutes 00-59: "23:59" matches, "24:00" does not.
                    Return New Regex("^(?<Hour>([0-1]\d|2[0-3])):(?<Minute>[0-5]\d)$", RegexOptions)

                Case Else
                    ' Hours 01-12, exactly one space, then AM or PM; IgnoreCase also lets "am"
                    ' match.
                    Return New Regex("^(?<Hour>(0[1-9]|1[0-2])):(?<Minute>[0-5]\d) (?<AMPM>(A|P)M)$", RegexOptions)
            End Select
        Catch ex As Exception
            ErrMsg(ex)
            Return Nothing
        End Try
    End Function

#End Region

#Region "Public Properties & Methods"

#Region "Format"

    <DefaultValueAttribute(False), _
    RefreshPropertiesAttribute(RefreshProperties.All)> _
        Public Property Hr24() As Boolean
        Get
            Return _Hr24
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Reads the time under the old format before switching and writes it back under
                ' the new one, so "02:00 PM" becomes "14:00" when 24-hour mode is turned on;
                ' setting the current value does nothing.
                If _Hr24 <> Value Then
                    Dim oldNullableTime As Nullable(Of Date) = NullableTime
                    _Hr24 = Value
                    NullableTime = oldNullableTime

                End If
            Catch ex As Exception
                ErrMsg(ex)
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Hidden from the Properties window and from designer serialization; the constructor sets the
    ''' base value to left-to-right.
    ''' </summary>
    <Browsable(False), _
   DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get
            Return MyBase.RightToLeft
        End Get
        Set(ByVal Value As System.Windows.Forms.RightToLeft)

            MyBase.RightToLeft = Value
        End Set
    End Property

#End Region

#End Region


    ''' <summary>
    ''' These defaults equal the DefaultValue attributes on the matching properties, so the designer
    ''' leaves them out of generated code.
    ''' </summary>
    Public Sub New()
        Me.WorkingDayEndTime = New DateTime
        Me._WorkingDayDate = New DateTime
        Me.DateControlHasValueProperty = "Checked"
        Me.DateControlValueProperty = "Value"
        PartNameConverter = New EnumConverter(GetType(TimePart))

        ' en-US formatting supplies the "AM"/"PM" designators and ":" separator the 12-hour regex
        ' expects, whatever the user's culture.
        Dim culture As CultureInfo = New CultureInfo("en-US")


        FormatProvider = culture.DateTimeFormat

        ' False converts to RightToLeft.No.
        MyBase.RightToLeft = False

    End Sub
#Region "Working"
    ''' <summary>
    ''' Check if given text match the time pattern using System.Text.RegularExpretions.Regex.
    ''' </summary>
    ''' <remarks>HH:MM <AM|PM> format requirments are checked using Regex pattern ^(?<Hour>(0[1-9]|1[0-2])):(?<Minute>[0-5]\d) (?<AMPM>(A|P)M)$</remarks>
    ''' <param name="Match">Match of Regex.Match method</param>
    ''' <returns>Boolean</returns>
    Public Function IsMatch(ByVal Match As System.Text.RegularExpressions.Match) As Boolean
        ' When TimeRegex yields Nothing every candidate counts as valid; otherwise a null or
        ' failed match is invalid.
        Try
            If TimeRegex() Is Nothing Then Return True
            If Match Is Nothing Then Return False
            If Not Match.Success Then Return False
            Return True
        Catch ex As Exception
            ErrMsg(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Check if given text match the time pattern using System.Text.RegularExpretions.Regex.
    ''' </summary>
    ''' <remarks>
    ''' <AM|PM> format requirments are checked using Regex pattern HH:MM:
    ''' 12h ^(0[1-9]|1[0-2]):[0-5]\d %m%p$ 
    ''' 24h ^([0-1][0-9]|2[0-3]):[0-5]\d$
    ''' </remarks>
    ''' <param name="sText">String to check for valid time Format [H24="HH:mm", H12=HH:mm <"AM" | "PM">]</param>
    ''' <returns>Boolean</returns>
    Public Function IsMatch(ByVal sText As String) As Boolean
        ' Checks the whole string against the anchored pattern for the current mode; a null string
        ' throws inside Regex.Match and yields False.
        Try
            Dim Regex As System.Text.RegularExpressions.Regex = TimeRegex()
            If Regex Is Nothing Then Return True
            Dim Match As System.Text.RegularExpressions.Match = Regex.Match(sText)
            If Match Is Nothing Then Return False
            If Not Match.Success Then Return False
            Return Regex.IsMatch(sText)
        Catch ex As Exception
            ErrMsg(ex)
            Return False
        End Try
    End Function
    ''' <summary>Determine if  Selection.Start value is valid for corresponding  char in the ^(?[hour]([0-1]\d|...
    ''' </summary>
    ''' <returns>TimePart Enumeration type.</returns>
    ''' <remarks>Reflect a TimePart.ComponentValue Enumeration value Use a string to return the member name with ToString method.</remarks>
    Public Function PartName() As TimePart
        ' Scans the groups from last to first and returns the first whose start index is at or
        ' before the caret. In "02:45 PM" with the caret at 4, AMPM (index 6) is skipped and
        ' Minute (index 3) is returned; at 0 or 1 the Hour group at index 0 is found before group
        ' 0. Non-matching text gives None.
        Try
            If String.IsNullOrEmpty(MyBase.Text) Then Return TimePart.None
            Dim oSrc As String = MyBase.Text
            Dim Match As System.Text.RegularExpressions.Match = TimeRegex().Match(oSrc)

            If Match Is Nothing OrElse Not Match.Success Then Return TimePart.None

            Dim i As Integer

            For i = (Match.Groups.Count - 1) To 0 Step -1
                If Me.SelectionStart >= Match.Groups.Item(i).Index Then

                    ' The group names equal TimePart member names, so the EnumConverter turns
                    ' "Hour", "Minute" or "AMPM" into the enum value.
                    Return CType(PartNameConverter.ConvertFromString(TimeRegex().GroupNameFromNumber(i)), TimePart)

                End If
            Next

            Return TimePart.None
        Catch ex As Exception
            ErrMsg(ex)
            Return TimePart.None
        End Try

    End Function

    ''' <summary>Represents Preselected Maskformat Format [H24="HH:mm", H12=HH:mm <"AM" | "PM">]</summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Format() As String
        Get
            ' Used for parsing in the Text setter and for formatting in ToText and Convert; "hh"
            ' with "tt" gives 12-hour text such as "02:00 PM".
            Try
                If _Hr24 Then
                    Return "HH:mm"
                Else
                    Return "hh:mm tt"
                End If
            Catch ex As Exception
                ErrMsg(ex)
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Time shown when editing starts on an empty box: by a key press, an arrow or wheel step, or
    ''' HasValue = True.
    ''' </summary>
    Private ReadOnly Property DefaultValue() As String
        Get
            Try
                If _Hr24 Then
                    Return "01:00"
                Else

                    Return "01:00 AM"

                End If
            Catch ex As Exception
                ErrMsg(ex)
                Return ""
            End Try
        End Get
    End Property
#Region "Key Strokes Events (OnKeyPress,OnKeyDown,OnKeyUp,Edit_MouseWheel"

    ''' <summary>
    ''' Restore the previous text if the text contains an invalid time Value.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        ' Last text that passed the regex; a Static local keeps one copy per control instance
        ' between calls.
        Static _PrevTxt As String
        Try
            ' A non-empty text that fails the pattern is replaced by the last valid text; empty
            ' text is accepted and recorded. While the Text setter is running, its reentrancy
            ' guard turns this assignment into a no-op.
            If Not String.IsNullOrEmpty(MyBase.Text) AndAlso TimeRegex() IsNot Nothing AndAlso Not TimeRegex().IsMatch(MyBase.Text) Then

                Me.Text = _PrevTxt
            Else
                _PrevTxt = Me.Text
            End If

            MyBase.OnTextChanged(e)
        Catch ex As Exception
            ErrMsg(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Replace SelectionStart and SelectionLength accordingly on Hour keypress event.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnHourKeyPress(ByRef e As System.Windows.Forms.KeyPressEventArgs)
        ' Fixes an hour keystroke that would give an invalid hour. When the key cannot be the
        ' first digit, the hour becomes "0" plus its second character and the second digit is
        ' selected, so the key lands there: in 12-hour mode, pressing 5 on "11:30 AM" gives "01:30
        ' AM" and then "05:30 AM".
        Try
            Dim bResetText As Boolean = False
            Select Case Me.SelectionStart
                Case 0
                    Select Case e.KeyChar
                        Case "3", "4", "5", "6", "7", "8", "9"
                            bResetText = True
                        Case "2"
                            If _Hr24 = False Then
                                bResetText = True
                            Else
                                ' In 24-hour mode a leading 2 allows only 0-3 after it, so the
                                ' second digit is lowered first: "19:00" becomes "13:00" and the
                                ' typed 2 then gives "23:00".
                                If Text(1) > "3" Then
                                    Mid$(Text, 2, 1) = "3"
                                End If
                            End If
                        Case "1"

                            ' In 12-hour mode a leading 1 allows only 0-2 after it: "05:00 AM"
                            ' becomes "02:00 AM" before the 1 gives "12:00 AM".
                            If _Hr24 = False AndAlso Text(1) > "2" Then Mid$(Text, 2, 1) = "2"


                    End Select
                ' At the second digit, the first digit sets the limit: after 2, 24-hour mode fits
                ' only 0-3; after 1, 12-hour mode fits only 0-2; a first digit of 2 never fits in
                ' 12-hour mode. Any misfit zeroes the first digit so the key becomes the hour:
                ' 24-hour "20:00" plus 7 gives "07:00".
                Case 1
                    Select Case MyBase.Text(0)
                        Case Is > "2"
                            bResetText = True
                        Case Is = "2"

                            If Hr24 Then
                                Select Case e.KeyChar
                                    Case "4", "5", "6", "7", "8", "9"
                                        bResetText = True
                                    Case Else
                                End Select
                            Else
                                bResetText = True
                            End If
                        Case Is = "1"
                            If Not _Hr24 Then
                                Select Case e.KeyChar
                                    Case "3", "4", "5", "6", "7", "8", "9"
                                        bResetText = True
                                End Select
                            End If
                    End Select

            End Select
            If bResetText Then
                Text = "0" + Text.Substring(1)
                Me.SelectionStart = 1
                Me.SelectionLength = 1
            End If
            ' Passes the key on for AM/PM, colon and non-digit handling; digits stay unhandled so
            ' the TextBox types them over the selected character.
            OnTimeKeyPress(e)

        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Handles keys common to every part. The listed letters switch AM and PM in 12-hour mode, ":"
    ''' moves to the colon, and digits pass through; every non-digit key is marked handled so the
    ''' TextBox does not insert it. UpDown also calls this with a synthetic A or P key.
    ''' </summary>
    Private Sub OnTimeKeyPress(ByRef e As System.Windows.Forms.KeyPressEventArgs)

        Try
            Select Case e.KeyChar
                Case "P", "p", "L", "l", ChrW(1605)
                    ' Replace swaps every "A" in the text, and only the designator contains
                    ' letters, so "09:15 AM" becomes "09:15 PM".
                    If Not _Hr24 AndAlso MyBase.Text.Contains("A") Then Text = MyBase.Text.Replace("A", "P")
                    e.KeyChar = "0"
                    e.Handled = True
                    Exit Sub
                Case "A", "a", "W", "w", ChrW(1589)
                    If Not _Hr24 AndAlso MyBase.Text.Contains("P") Then Text = MyBase.Text.Replace("P", "A")
                    e.KeyChar = "0"
                    e.Handled = True
                    Exit Sub
                Case ":"
                    ' Index 2 is the colon; the SelectOneChar call from OnKeyUp then moves the
                    ' selection past it to the first minute digit.
                    Me.SelectionStart = 2
                    e.KeyChar = "0"
                    e.Handled = True
                Case "0" To "9"
                Case Else
                    e.KeyChar = "0"
                    e.Handled = True
            End Select
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A tens-of-minutes digit above 5 cannot fit, so the tens digit is set to 0 and the units
    ''' digit is selected for the key: in "10:30", typing 7 at index 3 gives "10:00" and then
    ''' "10:07".
    ''' </summary>
    Private Sub OnMinuteKeyPress(ByRef e As System.Windows.Forms.KeyPressEventArgs)
        Try
            Select Case e.KeyChar

                Case "6", "7", "8", "9"
                    Mid$(Text, 4, 1) = "0"
                    Me.SelectionStart = 4
                    Me.SelectionLength = 1
            End Select
            OnTimeKeyPress(e)
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Once the control and its parent are visible, the time is assigned to itself. This sends it
    ''' through the Text setter again, reformatting it for the current mode and bringing the native
    ''' window text in line.
    ''' </summary>
    Protected Overrides Sub OnParentVisibleChanged(ByVal e As System.EventArgs)
        Try

            MyBase.OnParentVisibleChanged(e)
            If Me.Visible AndAlso (Me.Parent IsNot Nothing) AndAlso Me.Parent.Visible Then
                NullableTime = NullableTime

            End If
        Catch ex As Exception
            ErrMsg(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Typing always overwrites one character. An empty box first gets DefaultValue, a caret with
    ''' no selection is widened to one character, and the key is tried in a copy of the text. If the
    ''' copy still matches, the TextBox types the key; otherwise a part-specific fix-up runs. In
    ''' 24-hour "10:30", typing 2 at index 0 gives the valid "20:30" and passes straight through.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            ' KeyPress subscribers see the key first.
            MyBase.OnKeyPress(e)
            If String.IsNullOrEmpty(MyBase.Text) Then
                Me.Text = DefaultValue
            End If
            If Me.SelectionLength = 0 Then SelectOneChar(True)

            Dim Src As String = Me.Text
            Mid$(Src, Me.SelectionStart + 1, 1) = e.KeyChar
            Dim Match As System.Text.RegularExpressions.Match = TimeRegex().Match(Src)
            If IsMatch(Match) Then Exit Sub
            Select Case PartName()
                Case TimePart.Hour
                    OnHourKeyPress(e)
                Case TimePart.Minute, TimePart.AMPM
                    OnMinuteKeyPress(e)

                ' A caret outside every time part drops the key.
                Case Else
                    e.Handled = True
                    e.KeyChar = Nothing

            End Select
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub
#End Region

    ''' <summary>Gets/Sets the TimeEdit.Text so that it represents a valid Converter specified format.</summary>
    ''' <value>Validate and Convert Value to the right Format for Entry as specified by Converter</value>
    ''' <returns>Converter string as Valid Time.</returns>
    <RefreshProperties(RefreshProperties.All), BrowsableAttribute(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue("")> _
    Public Property RawText() As String
        Get
            ' Always 24-hour "HH:mm" whatever the display mode: "02:00 PM" reads as "14:00".
            Try
                If String.IsNullOrEmpty(MyBase.Text) Then Return ""
                Return NullableTime.Value.ToString("HH:mm")
            Catch ex As Exception
                ErrMsg(ex)
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            Try
                If String.IsNullOrEmpty(value) Then
                    Text = ""
                Else
                    Dim m As Match

                    ' Accepts "HH:mm" with an optional "0." or "1." day prefix. Day 1 adds 24
                    ' hours, so "1.02:30" becomes TimeSerial(26, 30, 0), one day later; the
                    ' NullableTime setter formats only the time, so the text shows "02:30". Text
                    ' that does not fit clears the box.
                    Dim Regex As Regex = New Regex("^((?<Day>[01])\.)?(?<Hour>([0-1]\d|2[0-3])):(?<Minute>[0-5]\d)$", RegexOptions.IgnoreCase Or RegexOptions.ExplicitCapture)
                    m = Regex.Match(value)
                    If Not (m Is Nothing) Then


                        If m.Success Then

                            NullableTime = TimeSerial((If(m.Groups("Day").Value = "1", 24, 0) + CType(m.Groups(TimePart.Hour.ToString).Value, Integer)), CType(m.Groups(TimePart.Minute.ToString).Value, Integer), 0)

                        Else
                            Text = ""
                        End If



                    Else
                        Text = ""
                    End If

                End If
            Catch ex As Exception
                ErrMsg(ex)

            End Try
        End Set
    End Property
    ''' <summary>Gets/Sets the TimeEdit.Text so that it represents a valid Converter specified format.</summary>
    ''' <value>Validate and Convert Value to the right Format for Entry as specified by Converter</value>
    ''' <returns>Converter string as Valid Time.</returns>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), BindableAttribute(False), RefreshProperties(RefreshProperties.All)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            ' Makes the setter non-reentrant per instance: assignments made from OnTextChanged
            ' while the base text or window text is being written are ignored instead of looping.
            Static m_IsUpdating As Boolean
            Try

                If m_IsUpdating Then Exit Property
                m_IsUpdating = True

                If value Is Nothing Then value = ""
                If String.IsNullOrEmpty(value) Then
                    MyBase.Text = ""
                Else
                    Dim time As DateTime
                    Dim result As Boolean
                    ' Only text that parses exactly in the current Format is accepted; anything
                    ' else, such as "14:00" in 12-hour mode, returns without changing the
                    ' displayed text. AllowWhiteSpaces tolerates surrounding spaces.
                    result = DateTime.TryParseExact(value, Format, FormatProvider, Globalization.DateTimeStyles.AllowWhiteSpaces, time)
                    If Not result Then
                        m_IsUpdating = False
                        Return
                    End If
                    ' Reformatting gives the accepted text the exact Format layout that the
                    ' fixed-position editing code indexes into.
                    value = time.ToString(Format, FormatProvider)
                    Dim oldIgnoreTextChangeValue As Boolean = _IgnoreTextChange
                    _IgnoreTextChange = True
                    Dim oldSelectionStart As Integer = Me.SelectionStart
                    Dim oldSelectionLength As Integer = MyBase.SelectionLength
                    MyBase.Text = value
                    ' If the native window text differs from the stored text after the write, it
                    ' is pushed to the window directly.
                    If MyBase.Text <> value OrElse Me.WindowText <> MyBase.Text Then
                        Me.WindowText = MyBase.Text
                    End If
                    _IgnoreTextChange = oldIgnoreTextChangeValue

                    ' Assigning text moves the caret, so the previous selection is restored; a
                    ' selection out of range is ignored.
                    Try
                        Me.SelectionStart = oldSelectionStart
                        MyBase.SelectionLength = oldSelectionLength
                    Catch
                    End Try
                End If
            Catch ex As Exception
                ErrMsg(ex)
            End Try
            m_IsUpdating = False
        End Set
    End Property
    Private _IgnoreTextChange As Boolean

    ''' <summary>
    ''' Clicks snap the selection to one whole character; FixLast False steps back from the end
    ''' instead of wrapping to the start.
    ''' </summary>
    Private Sub OnEditMouseDownUp() Handles Me.MouseDown, Me.MouseUp
        SelectOneChar(False)
    End Sub

#Region "UpDown"

    ''' <summary>
    ''' Steps the part under the caret by Increament, usually +1 or -1, after filling an empty box
    ''' with DefaultValue. Minute and hour steps also add a full day (1440 minutes or 24 hours), so
    ''' stepping down from 00:00 never goes below DateTime.MinValue, the date NullableTime carries;
    ''' formatting then drops the extra day.
    ''' </summary>
    Public Overridable Sub UpDown(ByVal Increament As Integer)
        Try
            Dim vPName As TimePart = PartName()

            If Text = "" Then
                Me.HasValue = True
            Else
                Try
                    Dim oldtime As Nullable(Of DateTime)
                    Select Case (vPName)

                        Case TimePart.Minute

                            oldtime = NullableTime
                            If Not oldtime.HasValue Then oldtime = Date.MinValue
                            ' resetmin is the distance to the next multiple of five. From 10:07,
                            ' +1 adds 3 to give 10:10 and -1 subtracts 3 to give 10:04; on an
                            ' exact mark such as 10:00 the step is 5 either way.
                            Dim resetmin As Integer = 5 - oldtime.Value.Minute Mod 5

                            NullableTime = NullableTime.Value.AddMinutes(1440 + (Increament * resetmin))
                        Case TimePart.Hour

                            ' Hour steps wrap through midnight: 23:00 plus 1 shows as "00:00", or
                            ' "12:00 AM" in 12-hour mode.
                            NullableTime = NullableTime.Value.AddHours(24 + Increament)

                        Case TimePart.AMPM

                            ' Flips AM/PM by feeding a synthetic A or P key to OnTimeKeyPress,
                            ' which does the swap.
                            If Text.Contains("PM") Then

                                OnTimeKeyPress(New System.Windows.Forms.KeyPressEventArgs("A"))
                            Else

                                OnTimeKeyPress(New System.Windows.Forms.KeyPressEventArgs("P"))
                            End If

                    End Select
                Catch
                End Try
            End If

        Catch ex As Exception
            ErrMsg(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Each wheel event moves one step in the wheel's direction; Math.Sign drops the size of Delta.
    ''' </summary>
    Private Sub OnEditMouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseWheel
        UpDown(Math.Sign(e.Delta))

    End Sub
#End Region
#Region "KeyDown Events"

    ''' <summary>
    ''' After any key except Left, a single character is selected again so the next keystroke
    ''' overwrites exactly one digit.
    ''' </summary>
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode <> Keys.Left Then SelectOneChar(True)
            MyBase.OnKeyUp(e)
        Catch ex As Exception
            ErrMsg(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Keeps the selection one character wide on a digit. A caret at the end or at index 5 or
    ''' beyond wraps to 0 when FixLast is True, or steps back one otherwise; any other caret moves
    ''' forward past a colon or space. In "02:45 PM", index 2 becomes 3 and index 6 wraps to 0 with
    ''' FixLast True.
    ''' </summary>
    Protected Overridable Sub SelectOneChar(Optional ByVal FixLast As Boolean = True)
        Try
            If Me.TextLength = 0 Then Exit Sub
            If Me.SelectionStart = Me.TextLength OrElse Me.SelectionStart >= 5 Then
                If FixLast Then
                    Me.SelectionStart = 0
                Else
                    Me.SelectionStart -= 1
                End If
            Else
                Dim rawD As String = MyBase.Text
                While Array.IndexOf(": ".ToCharArray, rawD(Me.SelectionStart)) <> -1
                    Me.SelectionStart += 1
                    Application.DoEvents()
                End While
            End If
            MyBase.SelectionLength = 1
        Catch ex As Exception
            ErrMsg(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Handle Shortcut Key events.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Up and Down step the current part; Left moves back one digit and skips the colon (3 goes
        ' to 1); Delete empties the box; Back resets the part before the caret. SelectOneChar then
        ' selects one character again, and the base handler runs last for every key.
        Try
            Select Case e.KeyData
                Case Keys.Down
                    UpDown(-1)
                    e.Handled = True
                Case Keys.Up
                    UpDown(1)

                    e.Handled = True
                Case Keys.Left
                    Select Case Me.SelectionStart
                        Case 0
                        Case 1
                            Me.SelectionStart = 0
                        Case 2, 3
                            Me.SelectionStart = 1
                        Case Is > 3
                            Me.SelectionStart = 3
                    End Select
                    e.Handled = False
                Case Keys.Delete
                    ' ResetText empties the text, so the box shows no value until a key, an arrow
                    ' or HasValue fills in DefaultValue.
                    Me.ResetText()
                    e.Handled = True
                    e.SuppressKeyPress = True
                Case Keys.Back
                    e.Handled = True
                    e.SuppressKeyPress = True
                    If String.IsNullOrEmpty(MyBase.Text) Then

                    Else
                        Dim m As System.Text.RegularExpressions.Match = TimeRegex().Match(MyBase.Text)
                        If m IsNot Nothing AndAlso m.Success Then
                            ' Back moves the caret one position left, wrapping from 0 to the end,
                            ' then resets the whole part found there: hour to 00 (24-hour) or 01
                            ' (12-hour), minute to 00, AM/PM to AM. In "10:45" with the caret at
                            ' 4, the minute part gives "10:00".
                            If Me.SelectionStart = 0 Then Me.SelectionStart = Me.TextLength
                            If Me.SelectionStart > 0 Then Me.SelectionStart -= 1
                            Dim vPName As TimePart = PartName()
                            Dim _newVal As String = ""
                            Select Case vPName
                                Case TimePart.Hour
                                    If Hr24 Then
                                        _newVal = "00"
                                    Else
                                        _newVal = "01"
                                    End If

                                Case TimePart.AMPM
                                    _newVal = "AM"
                                Case Else
                                    _newVal = "00"
                            End Select
                            If _newVal <> "" Then PartValue(vPName, MyBase.Text) = _newVal

                        End If
                    End If

            End Select
            SelectOneChar(True)
        Catch ex As Exception
            ErrMsg(ex)
        End Try
        MyBase.OnKeyDown(e)

    End Sub
#End Region


#End Region

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), BrowsableAttribute(False)> _
    Protected Property WindowText() As String
        Get
            ' Reads the native window text into a buffer of 255 spaces and trims the unused
            ' padding; the Text setter compares the result with MyBase.Text.
            Try
                ' Outside Windows there is no User32.dll, and the control's own text is the window text.
                If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return MyBase.Text
                Dim tmpWindowText As String = Space(255)
                GetWindowText(Me.Handle, tmpWindowText, 255)
                Return tmpWindowText.Trim
            Catch ex As Exception
                ErrMsg(ex)
                Return ""
            End Try

        End Get
        Set(ByVal value As String)
            ' Writing sends the string straight to the native window, without the Text override's
            ' parsing.
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Property
            SetWindowText(Me.Handle, value)
        End Set
    End Property

    ''' <summary>
    ''' Re-declared only to give the designer a default of 0; reads and writes go straight to the
    ''' base property.
    ''' </summary>
    <DefaultValue(0)> _
     Public Overloads Property TabIndex() As Integer
        Get
            Return MyBase.TabIndex
        End Get
        Set(ByVal value As Integer)
            MyBase.TabIndex = value

        End Set
    End Property
    ''' <summary>
    ''' Maps regex group names to TimePart values for PartName; created in the constructor.
    ''' </summary>
    Public PartNameConverter As EnumConverter
    ''' <summary>
    ''' en-US date format info set in the constructor and used for every parse and format of the
    ''' text.
    ''' </summary>
    Private FormatProvider As DateTimeFormatInfo

    ''' <summary>
    ''' Convert a date to the set format for the component.
    ''' </summary>
    ''' <param name="vDate">Date value to be converted.</param>
    ''' <returns>String of converted date</returns>
    ''' <remarks>See also Format.</remarks>
    Public Function ToText(ByVal vDate As DateTime) As String
        ' Formats only the time fields of vDate in the current mode, so any date part is dropped:
        ' 14:05 on any day gives "02:05 PM" in 12-hour mode.
        Try

            Return vDate.ToString(Format, Me.FormatProvider)

        Catch ex As Exception
            ErrMsg(ex)
            Return ""
        End Try
    End Function
    ''' <summary>Convert a Valid Date String to DateTime accordingly.</summary>
    ''' <param name="sDate">Valid Date as string in one of the culture Format.</param>
    ''' <returns>Date</returns>
    Public Function Convert(ByVal sDate As String) As DateTime
        ' Tries "HH:mm" first and then the current Format, so 24-hour text such as RawText output
        ' parses in either mode. TimeSerial then places the result on 0001/01/01. Empty or
        ' unparsable input yields Nothing, which is DateTime.MinValue and reads as 00:00.
        Try
            If String.IsNullOrEmpty(sDate) Then Throw New InvalidOperationException("Date string is empty")
            Dim dDate As DateTime
            Try
                dDate = DateTime.ParseExact(sDate, "HH:mm", FormatProvider, Globalization.DateTimeStyles.AllowWhiteSpaces)
            Catch
                dDate = DateTime.ParseExact(sDate, Me.Format, FormatProvider, Globalization.DateTimeStyles.AllowWhiteSpaces)
            End Try

            Return TimeSerial(dDate.Hour, dDate.Minute, dDate.Second)
        Catch ex As Exception
            ErrMsg(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Convert a given DateTime value to time only.
    ''' </summary>
    ''' <param name="vDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TimeOnly(ByVal vDate As DateTime) As DateTime
        ' Drops the date by rebuilding the time with TimeSerial, so the result lies on the same
        ' 0001/01/01 as Convert's and the two compare directly.
        Return TimeSerial(vDate.Hour, vDate.Minute, vDate.Second)
    End Function


    ''' <summary>Gets or Sets the Nullable Time value using timeEdits. Format.</summary>
    ''' <value>Convert input to accepted time Format HH:mm or HH:mm <"AM" | "PM"> Depending on the Format. Use Converter public Method to help with input or output TimeString VO standard.</value>
    ''' <returns>Converter String for date Value. Refer to RawText Property and Datetime Formatting.</returns>
    <RefreshProperties(RefreshProperties.All), _
    DefaultValue(GetType(Nullable(Of Date)), "Nothing"), _
    TypeConverter(GetType(TimeConverter)), _
    EditorAttribute(GetType(SimpleEditor), GetType(UITypeEditor)), _
    CategoryAttribute("_Value")> _
    Public Overridable Property NullableTime() As Nullable(Of Date)
        Get
            ' Empty text is the null value; any other text is parsed back through Convert.
            Try
                If String.IsNullOrEmpty(Me.Text) Then
                    Return Nothing
                End If
                Return Convert(Me.Text)
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try
        End Get
        Set(ByVal value As Nullable(Of Date))
            Try
                ' Null clears the box; a value is formatted for the current mode and then goes
                ' through the Text setter's validation.
                If value.HasValue Then
                    Me.Text = ToText(value)
                Else
                    Me.Text = ""
                End If
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property
    ''' <summary>Change Nullable Time Value then set WorkingDayDate appropriately.
    ''' </summary>
    ''' <value>date to set date value for</value>
    ''' <returns>Date and Time</returns>
    ''' <remarks>Can be used as Editor's Value Property </remarks>
    <TypeConverter(GetType(DateAndTimeConverter)), _
    EditorAttribute(GetType(SimpleEditor), GetType(UITypeEditor)), _
    CategoryAttribute("_Value"), _
    BrowsableAttribute(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue(GetType(Nullable(Of Date)), "0001/01/01 00:00"), RefreshProperties(RefreshProperties.All)> _
    Public Property NullableDateAndTime() As Nullable(Of Date)
        Get
            ' Combines the working date with the time. The time lies on 0001/01/01, so its Ticks
            ' are exactly the time of day. A time before WorkingDayEndTime belongs to the next
            ' calendar day: with an end time of 04:00 and working date D, "02:30" reads as D+1
            ' 02:30 and "22:00" as D 22:00.
            Try
                If String.IsNullOrEmpty(Me.Text) Then
                    Return Nothing
                End If
                Dim _NullableTime As DateTime = NullableTime.Value
                If _NullableTime < _WorkingDayEndTime Then
                    Return WorkingDayDate.AddTicks(_NullableTime.Ticks).AddDays(1)

                End If
                Return WorkingDayDate.AddTicks(_NullableTime.Ticks)
            Catch ex As Exception
                ErrMsg(ex)
                Return Nothing
            End Try
        End Get
        Set(ByVal value As Nullable(Of Date))
            ' Reverses the getter. A value with a real date (day 2 of year 1 or later) also sets
            ' the working date, one day earlier when its time is before WorkingDayEndTime. D+1
            ' 02:30 with end time 04:00 stores working date D and text "02:30", and reads back
            ' unchanged. A value on the first day sets only the time.
            Try

                If Not value.HasValue Then
                    Me.Text = ""
                Else
                    With value.Value
                        If .Date >= #1/2/0001# Then

                            If TimeOnly(value.Value) < _WorkingDayEndTime Then
                                ' With no date control attached the date goes to the cached
                                ' working date.
                                Me.WorkingDayDate(_WorkingDayDateControl) = value.Value.Date.AddDays(-1)
                            Else
                                Me.WorkingDayDate(_WorkingDayDateControl) = value.Value.Date
                            End If
                        End If
                    End With
                    Me.NullableTime = TimeOnly(value.Value)
                End If
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property

    ''' <summary>Change Nullable Time Value then set WorkingDayDate appropriately.
    ''' </summary>
    ''' <value>date to set date value for</value>
    ''' <returns>Date and Time</returns>
    ''' <remarks>Can be used as Editor's Value Property </remarks>
    <TypeConverter(GetType(DateAndTimeConverter)), _
    EditorAttribute(GetType(SimpleEditor), GetType(UITypeEditor)), _
    CategoryAttribute("_Value"), _
    BrowsableAttribute(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    BindableAttribute(True), _
    RefreshProperties(RefreshProperties.All)> _
    Public Overridable Property Value() As [Object]
        Get
            ' Value used for data binding: DBNull for an empty box, otherwise the full date and
            ' time from NullableDateAndTime.
            Try
                If String.IsNullOrEmpty(Me.Text) Then
                    Return DBNull.Value
                End If

                Return NullableDateAndTime.Value
            Catch ex As Exception
                ErrMsg(ex)
                Return DBNull.Value
            End Try
        End Get
        Set(ByVal value As [Object])
            ' TimeConverter turns the bound object into a nullable date. IncludeDateInValueSet
            ' then decides whether its date also moves the working date or only the time is taken.
            Try

                Dim nullableDateAndTimeConverter As New TimeConverter()
                nullableDateAndTimeConverter.IncludeDateInValueSet = Me.IncludeDateInValueSet

                Dim newNullableDateAndTime As [Object] = nullableDateAndTimeConverter.ConvertFrom(value)

                If IncludeDateInValueSet Then


                    NullableDateAndTime = CType(newNullableDateAndTime, Nullable(Of DateTime))


                Else
                    NullableTime = CType(newNullableDateAndTime, Nullable(Of DateTime))

                End If
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property
    ''' <summary>include date in value set and Get functions.</summary>
    ''' <value>Include date in value set and Get ? True:False</value>
    ''' <returns>Boolean</returns>
    ''' <remarks>Default vaule is 'False'</remarks>
    <DefaultValue(False), CategoryAttribute("_Value")> _
     Public Property IncludeDateInValueSet() As Boolean

    ''' <summary>
    ''' True while the text is non-empty. Setting True writes DefaultValue straight to the base
    ''' text, replacing any current time; setting False clears the box through the Text setter.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), CategoryAttribute("_Value"), DefaultValue(False)> _
     Public Property HasValue() As Boolean

        Get
            Return Not String.IsNullOrEmpty(MyBase.Text)
        End Get
        Set(ByVal value As Boolean)
            Try
                If value Then
                    MyBase.Text = DefaultValue
                Else
                    Me.Text = ""
                End If
            Catch ex As Exception
                ErrMsg(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Re-declared only to give the designer a default location of 0,0; reads and writes go to the
    ''' base property.
    ''' </summary>
    <DefaultValue(GetType(Point), "0,0")> _
    Public Overloads Property Location() As Point
        Get
            Return MyBase.Location
        End Get
        Set(ByVal value As Point)
            MyBase.Location = value
        End Set
    End Property

    ''' <summary>
    ''' Re-declared only to give the designer an empty default name; reads and writes go to the base
    ''' property.
    ''' </summary>
    <DefaultValue("")> _
    Public Overloads Property Name() As String
        Get
            Return MyBase.Name
        End Get
        Set(ByVal value As String)
            MyBase.Name = value
        End Set
    End Property
#Region "Hides some properties"
#Region "hide some not relevant properties to edit"
    ''' <summary>
    ''' These DBNull fields shadow members by name to hide them from the designer and IntelliSense.
    ''' Those marked Obsolete("", True) turn any use into a compile error; those with a plain
    ''' Obsolete give a warning.
    ''' </summary>
    <Browsable(False), Obsolete(), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Shadows CutCopyMaskFormat As DBNull

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete(), Browsable(False)> _
    Public Shadows TextMaskFormat As DBNull
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete()> _
    Public Shadows ResetOnSpace As DBNull
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete("", True)> _
    Public Shadows Lines As DBNull
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete("", True)> _
    Public Shadows Multiline As DBNull

    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete("", True)> _
    Public Shadows AutoCompleteMode As DBNull
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete("", True)> _
    Public Shadows AutoCompleteSource As DBNull
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete("", True)> _
    Public Shadows AutoCompleteCustomSource As DBNull
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete("", True)> _
    Public Shadows WordWrap As DBNull
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete("", True)> _
    Public Shadows PasswordChar As DBNull
    <EditorBrowsable(EditorBrowsableState.Never), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete("", True)> _
    Public Shadows UseSystemPasswordChar As DBNull
#End Region
#End Region
End Class
