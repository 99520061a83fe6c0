' Converts between loosely typed time entries and Date values: ConvertTo renders "HH:mm" text, and
' ConvertFrom accepts numbers, dates, TimeSpans and free-form strings. String input is uppercased,
' then reshaped by a chain of regex rewrites into "hh:mm" with an optional AM/PM marker before it
' is parsed. IncludeDateInValueSet decides whether ConvertFrom returns the full parsed Date or
' only its hour and minute. Failures are logged through ErrMsg and return Nothing.
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Public Class TimeConverter
    Inherits TypeConverter

    Public Const DefaultValueFromat As String = "0001/01/01 HH:mm"

    ''' <summary>
    ''' Only String is reported as a source type, although ConvertFrom itself also handles numbers,
    ''' dates and TimeSpans.
    ''' </summary>
    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As System.Type) As Boolean
        Try

            If sourceType Is GetType(String) Then
                Return True
            Else

                Return False
            End If
        Catch ex As Exception
            ErrMsg(ex)
            Return False
        End Try
    End Function

    Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        Try
            If destinationType Is GetType(String) Then
                If Not IsDate(value) Then
                    ' A non-empty value that is not a date is logged as text before the empty
                    ' string is returned.
                    If Not value Is Nothing AndAlso value.ToString <> "" Then
                        ErrMsg(value.ToString)
                    End If
                    Return ""
                End If
                Return CDate(value).ToString("HH:mm")
            Else

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End If

        Catch ex As Exception
            ErrMsg(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' When False, ConvertFrom drops the date and seconds so only hour and minute are kept.
    ''' </summary>
    Public Property IncludeDateInValueSet() As Boolean
        Get
            Return _IncludeDateInValueSet
        End Get
        Set(ByVal value As Boolean)
            _IncludeDateInValueSet = value
        End Set
    End Property
    Dim _IncludeDateInValueSet As Boolean

    Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object

        Try

            Dim Result As Date?

            ' IsNumeric is also true for numeric strings, so "930" or "9.5" takes this branch
            ' before the string parsing below.
            If IsNumeric(value) Then
                Dim dbl As Double
                dbl = CDbl(value)
                If dbl >= 100 Then
                    ' From 100 up, the last two digits are minutes: 930 becomes 9 + 30/60 = 9.5
                    ' hours, so 09:30.
                    dbl = Int(dbl / 100) + (dbl Mod 100) / 60
                End If
                ' New Date is 0001/01/01 00:00, and values under 100 count as plain hours: 9.5
                ' gives 09:30, and 25 gives 01:00 on the next day.
                Result = (New Date).AddHours(dbl)

            ElseIf IsDate(value) Then
                Result = CDate(value)

            ElseIf TypeOf value Is TimeSpan Then
                Dim ts = CType(value, TimeSpan)
                ' The TimeSpan's ticks count from 0001/01/01, so its length becomes a time of day
                ' on that date.
                Result = New Date(ts.Ticks)

            ElseIf value Is Nothing OrElse TypeOf value Is DBNull Then
                Result = Nothing

            ElseIf TypeOf value Is String Then
                Dim txt As String = CStr(value).Trim.ToUpper

                If String.IsNullOrEmpty(txt) Then
                    Result = Nothing
                    ' Blank text returns the empty string itself and skips the
                    ' IncludeDateInValueSet step.
                    Return txt
                End If

                ' A trailing "A" or "P" is completed to AM or PM, so "9P" becomes "9PM".
                If txt.EndsWith("P") OrElse txt.EndsWith("A") Then
                    txt = txt.Trim.ToUpper & "M"
                End If


                ' An hour alone, with or without a marker, gets ":00"; "9PM" becomes "9:00 PM".
                txt = Regex.Replace(txt, "^\s*(?<h>\d{1,2})\D*?(?<AMPM>[^:\s\d]*)?\s*$", "$1:00 $2")
                ' A one-digit hour gets a leading zero; "9:00 PM" becomes "09:00 PM", which fits
                ' the "hh:mm tt" pattern below.
                txt = Regex.Replace(txt, "^\s*(?<h>\d)\D*(?<m>\d{1,2})\s*(?<AMPM>[^:\s\d]*)?\s*$", "0$1:$2 $3")
                ' A lone minute digit is padded; "10H5PM" becomes "10:05 PM".
                txt = Regex.Replace(txt, "^\s*(?<h>\d{1,2})\D*(?<m>\d)\s*(?<AMPM>[^:\s\d]*)?\s*$", "$1:0$2 $3")
                ' Any non-digit separator becomes a colon; "10H30" becomes "10:30".
                txt = Regex.Replace(txt, "^\s*(?<h>\d{1,2})\D*(?<m>\d{1,2})\s*(?<AMPM>[^:\s\d]*)?\s*$", "$1:$2 $3")
                txt = txt.Trim

                ' A trailing digit means no AM/PM marker, so general date parsing reads the text
                ' as a time.
                If IsNumeric(Right(txt, 1)) Then
                    Result = CDate(txt)
                Else

                    Dim EN_US_Culture As New System.Globalization.CultureInfo("en-US")

                    Dim d As Date
                    ' English AM/PM markers are tried first, then the current culture's markers;
                    ' "09:00 PM" gives 21:00.
                    If Date.TryParseExact(txt, "hh:mm tt", EN_US_Culture.DateTimeFormat, Globalization.DateTimeStyles.AllowWhiteSpaces, d) Then
                        Result = d

                    ElseIf Date.TryParseExact(txt, "hh:mm tt", Globalization.CultureInfo.CurrentCulture.DateTimeFormat, Globalization.DateTimeStyles.AllowWhiteSpaces, d) Then
                        Result = d
                    Else

                        Result = Nothing
                    End If

                End If

            Else
                ' Types not matched above go to the base TypeConverter.
                Return MyBase.ConvertFrom(context, culture, value)

            End If

            If Not Result.HasValue Then
                Return Nothing

            ElseIf Me.IncludeDateInValueSet Then
                Return Result.Value
            Else
                ' TimeSerial keeps the date part at 0001/01/01, so only hour and minute survive.
                Return TimeSerial(Result.Value.Hour, Result.Value.Minute, 0)
            End If


        Catch ex As Exception
            ErrMsg(ex)
            Return Nothing
        End Try


    End Function

End Class
