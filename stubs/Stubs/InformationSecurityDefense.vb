' Stand-in for the InformationSecurityDefense library: strips HTML tags and scripts from text, leaves plain text (and SQL fragments) as is.
Namespace InformationSecurityDefense

    Public Class Defense_XSS

        Private Const strTagNames As String = "script|iframe|frame|frameset|object|embed|applet|style|link|meta|base|svg|math|img|image|video|audio|source|body|html|head|title|form|input|button|textarea|select|option|a|div|span|font|table|tr|td|th|ul|ol|li|br|hr|p|b|i|u|em|strong|marquee|xml|isindex"

        Public Shared Function XSSHtmlEncodeV1(ByVal parText As String, ByVal parMode As Integer) As String
            If parText Is Nothing Then Return ""
            Dim strText As String = Regex.Replace(parText, "<(script|style)\b[^>]*>.*?</\1\s*>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            strText = Regex.Replace(strText, "</?(" & strTagNames & ")(\s[^<>]*)?/?>", "", RegexOptions.IgnoreCase)
            Return strText
        End Function

    End Class

End Namespace
