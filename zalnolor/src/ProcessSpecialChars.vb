''' <summary>
''' Turns text into XML-safe entity text before it is written as an attribute value: &amp;, &lt;,
''' &gt;, the double quote and every character above 127 become entity references. The XML writer
''' escapes the leading ampersand once more, and CorrectXml undoes exactly that, so the parsed
''' document holds the original text.
''' </summary>
Friend Module ProcessSpecialChars

    Friend Function ReplaceSpecialChars(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty
        Dim sb As New System.Text.StringBuilder(text.Length)
        For Each ch As Char In text
            Select Case ch
                Case "&"c
                    sb.Append("&#38;")
                Case "<"c
                    sb.Append("&lt;")
                Case ">"c
                    sb.Append("&gt;")
                Case """"c
                    sb.Append("&quot;")
                Case Else
                    If AscW(ch) > 127 Then
                        sb.Append("&#").Append(AscW(ch)).Append(";")
                    Else
                        sb.Append(ch)
                    End If
            End Select
        Next
        Return sb.ToString()
    End Function

End Module
