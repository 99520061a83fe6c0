' Formats dates as "yyyy/MM/dd HH:mm" text when converting to String, returns an empty string for
' non-dates and leaves other target types to DateTimeConverter; any failure is logged through
' ErrMsg and yields Nothing.
Imports System.ComponentModel

Public Class DateAndTimeConverter
    Inherits DateTimeConverter

    Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

        Try


            If destinationType Is GetType(String) Then
                ' IsDate is also true for strings that parse as dates, so such text is reformatted
                ' here as well.
                If Not IsDate(value) Then
                    Return ""
                End If
                Return CDate(value).ToString("yyyy/MM/dd HH:mm")

            Else

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End If

        Catch ex As Exception
            ErrMsg(ex)
            Return Nothing
        End Try

    End Function

End Class
