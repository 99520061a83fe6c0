' Turns an object into XML text with XmlSerializer and returns it only if the same serializer can
' read the text back; Nothing, any failure or a failed read-back gives an empty string.
Imports System.Linq
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Text

Public Module Module1

    Function Serialize(Value As Object) As String
        Try
            If Value Is Nothing Then Return ""
            Dim serializer As XmlSerializer = New XmlSerializer(Value.GetType)
            Dim ms As New MemoryStream
            serializer.Serialize(ms, Value)
            Dim xmlText As String = System.Text.Encoding.UTF8.GetString(ms.ToArray())

            ' Adds an encoding attribute only when the declaration has exactly this form; any
            ' other declaration is left unchanged.
            xmlText = xmlText.Replace("<?xml version=""1.0""?>", "<?xml version=""1.0"" encoding=""utf-8""?>")

            ms = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(xmlText))
            Try

                ' Round-trip check: text that cannot be read back with the same serializer yields
                ' an empty string.
                serializer.Deserialize(ms)
            Catch ex As Exception
                Return ""
            End Try
            Return xmlText
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Module
