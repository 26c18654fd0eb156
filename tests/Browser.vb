Imports System.Net
Imports System.Text
Imports HtmlAgilityPack

Namespace Tests

    ''' <summary>
    ''' Drives the site as a browser does: GET a page, fill its form, post it back with the clicked
    ''' button or a __doPostBack target, keeping the session cookie.
    ''' </summary>
    Public Class Browser

        Public Shared ReadOnly strBaseUrl As String = IIf(Environment.GetEnvironmentVariable("WEB_URL") & "" = "", "http://127.0.0.1:8080/", Environment.GetEnvironmentVariable("WEB_URL") & "")
        ''' <summary>
        ''' Every request this instance sends uses this one container, so a cookie set by any
        ''' response goes with every later request.
        ''' </summary>
        Private ReadOnly objCookies As New CookieContainer
        ''' <summary>
        ''' The name/value pairs the next Click or PostBack posts. ReadForm rebuilds this list after
        ''' each response, so SetText and Tick only affect the next post. It is a list rather than a
        ''' dictionary so that several ticked boxes can share one name.
        ''' </summary>
        Private objFields As New List(Of KeyValuePair(Of String, String))
        ''' <summary>
        ''' The one file (field name, file name, bytes) for the next post. Send clears it after
        ''' every response, and a second AttachFile replaces the first.
        ''' </summary>
        Private objFile As Tuple(Of String, String, Byte())
        ''' <summary>
        ''' Html, Doc, Url and StatusCode all describe the last response Send read; Click and
        ''' PostBack post back to Url.
        ''' </summary>
        Public Html As String
        Public Doc As HtmlDocument
        Public Url As String
        Public StatusCode As Integer

        ''' <summary>Signs in through the sign-in stand-in.</summary>
        Public Function SignIn(Optional ByVal parYear As Integer = 112, Optional ByVal parUser As String = "tester", Optional ByVal parUserNo As Integer = 1) As Browser
            ' Uri.EscapeDataString keeps a user name with spaces or "&" from splitting the query,
            ' e.g. "a b" is sent as "a%20b"; the unit is always D01.
            Return Open("SignIn.aspx?year=" & parYear & "&user=" & Uri.EscapeDataString(parUser) & "&userno=" & parUserNo & "&unit=D01")
        End Function

        Public Function Open(ByVal parPath As String) As Browser
            Return Send(New Uri(New Uri(strBaseUrl), parPath).ToString, Nothing, Nothing)
        End Function

        Public Function SetText(ByVal parID As String, ByVal parValue As String) As Browser
            ' Forms post by the name attribute, which can differ from the id, so the value is
            ' stored under the control's name and replaces any earlier value for it.
            SetField(FieldName(parID), parValue)
            Return Me
        End Function

        Public Function Tick(ByVal parID As String, Optional ByVal parOn As Boolean = True) As Browser
            Dim strName As String = FieldName(parID)
            ' All earlier values for the name are removed first, so an unticked box is simply
            ' absent from the post. A ticked box always posts "on", whatever its value attribute.
            objFields.RemoveAll(Function(f) f.Key = strName)
            If parOn Then objFields.Add(New KeyValuePair(Of String, String)(strName, "on"))
            Return Me
        End Function

        Public Function AttachFile(ByVal parID As String, ByVal parFileName As String, ByVal parBytes As Byte()) As Browser
            ' Send sees this file and switches the next post to multipart/form-data.
            objFile = Tuple.Create(FieldName(parID), parFileName, parBytes)
            Return Me
        End Function

        ''' <summary>Posts the form with the submit button parID.</summary>
        Public Function Click(ByVal parID As String) As Browser
            Dim objButton As HtmlNode = Node(parID)
            Check.IsTrue(objButton IsNot Nothing, "no button " & parID & " on " & Url)
            Check.IsTrue(objButton.Attributes("disabled") Is Nothing, "button " & parID & " is disabled")
            ' A copy, so the button's pair goes into this post only; ReadForm skips submit inputs,
            ' so only the clicked button is posted.
            Dim objPost As New List(Of KeyValuePair(Of String, String))(objFields)
            ' HtmlAgilityPack attribute values keep their entities as written, so the caption is
            ' decoded before posting, e.g. "A&amp;B" posts "A&B".
            objPost.Add(New KeyValuePair(Of String, String)(objButton.GetAttributeValue("name", ""), HtmlEntity.DeEntitize(objButton.GetAttributeValue("value", ""))))
            Return Send(Url, objPost, objFile)
        End Function

        ''' <summary>Posts the form as __doPostBack(target, argument) does; the target is a control ID or UniqueID.</summary>
        Public Function PostBack(ByVal parTarget As String, Optional ByVal parArgument As String = "") As Browser
            ' Drops the __EVENTTARGET and __EVENTARGUMENT hidden fields ReadForm copied from the
            ' page, so each is posted exactly once.
            Dim objPost As New List(Of KeyValuePair(Of String, String))(objFields.Where(Function(f) f.Key <> "__EVENTTARGET" AndAlso f.Key <> "__EVENTARGUMENT"))
            ' A target that matches no element id or name is posted as given, which is how a
            ' UniqueID from a link works. Otherwise the element's name is posted, or its id when
            ' it has no name, since FieldName falls back to the id.
            objPost.Add(New KeyValuePair(Of String, String)("__EVENTTARGET", If(Node(parTarget) Is Nothing, parTarget, FieldName(parTarget))))
            objPost.Add(New KeyValuePair(Of String, String)("__EVENTARGUMENT", parArgument))
            Return Send(Url, objPost, objFile)
        End Function

        ''' <summary>Follows a link that posts back (javascript:__doPostBack('target','argument')).</summary>
        Public Function ClickLink(ByVal parLink As HtmlNode) As Browser
            ' The href is decoded first because quotes may be written as entities. For
            ' "javascript:__doPostBack('ctl00$gv','Page$2')" the target is "ctl00$gv" and the
            ' argument "Page$2".
            Dim objMatch = RegularExpressions.Regex.Match(HtmlEntity.DeEntitize(parLink.GetAttributeValue("href", "")), "__doPostBack\('([^']*)','([^']*)'\)")
            Check.IsTrue(objMatch.Success, "not a postback link: " & parLink.OuterHtml)
            Return PostBack(objMatch.Groups(1).Value, objMatch.Groups(2).Value)
        End Function

        ''' <summary>The postback links inside the element parID, in page order.</summary>
        Public Function Links(ByVal parID As String) As List(Of HtmlNode)
            ' ".//" limits the search to descendants of parID; HtmlAgilityPack's SelectNodes gives
            ' Nothing, not an empty collection, when nothing matches.
            Dim objNodes = Node(parID).SelectNodes(".//a[contains(@href,'__doPostBack')]")
            Return IIf(objNodes Is Nothing, New List(Of HtmlNode), objNodes.ToList)
        End Function

        ''' <summary>The texts of the alerts the page shows when it loads.</summary>
        Public Function Alerts() As String
            Dim strAll As String = ""
            ' Finds every alert('...') in the raw HTML, accepting backslash escapes inside the
            ' quotes; Regex.Unescape turns "\n" back into a line break. Each alert's text is
            ' followed by a line feed, and a page with no alerts gives "".
            For Each objMatch As RegularExpressions.Match In RegularExpressions.Regex.Matches(Html, "alert\('((?:[^'\\]|\\.)*)'\)")
                strAll &= RegularExpressions.Regex.Unescape(objMatch.Groups(1).Value) & vbLf
            Next
            Return strAll
        End Function

        Public Function Node(ByVal parID As String) As HtmlNode
            ' Looks for an id first, then a name, so hidden fields such as __VIEWSTATE that only
            ' have a name can be found as well. The first match in document order wins.
            Dim objNode As HtmlNode = Doc.DocumentNode.SelectSingleNode("//*[@id='" & parID & "']")
            If objNode Is Nothing Then objNode = Doc.DocumentNode.SelectSingleNode("//*[@name='" & parID & "']")
            Return objNode
        End Function

        ''' <summary>What a control shows: a field's value, a box's tick ("True"/"False"), or an element's text.</summary>
        Public Function Value(ByVal parID As String) As String
            Dim objNode As HtmlNode = Node(parID)
            If objNode Is Nothing Then Return ""
            ' A checkbox gives Boolean.ToString of whether its checked attribute is present, so
            ' the result is "True" or "False".
            If objNode.Name = "input" AndAlso objNode.GetAttributeValue("type", "") = "checkbox" Then Return (objNode.Attributes("checked") IsNot Nothing).ToString
            If objNode.Name = "input" Then Return HtmlEntity.DeEntitize(objNode.GetAttributeValue("value", ""))
            ' Any other element gives its trimmed inner text; for a select this is the text of all
            ' its options, not the selected value.
            Return HtmlEntity.DeEntitize(objNode.InnerText).Trim
        End Function

        Public Function Enabled(ByVal parID As String) As Boolean
            Dim objNode As HtmlNode = Node(parID)
            ' A missing element also counts as not enabled.
            Return objNode IsNot Nothing AndAlso objNode.Attributes("disabled") Is Nothing
        End Function

        Public Function Text() As String
            Return HtmlEntity.DeEntitize(Doc.DocumentNode.InnerText)
        End Function

        Private Function FieldName(ByVal parID As String) As String
            Dim objNode As HtmlNode = Node(parID)
            Check.IsTrue(objNode IsNot Nothing, "no control " & parID & " on " & Url)
            ' The control's name, or parID itself when the element has no name attribute.
            Return objNode.GetAttributeValue("name", parID)
        End Function

        Private Sub SetField(ByVal parName As String, ByVal parValue As String)
            ' Replaces every earlier pair with this name, so the field is posted once.
            objFields.RemoveAll(Function(f) f.Key = parName)
            objFields.Add(New KeyValuePair(Of String, String)(parName, parValue))
        End Sub

        Private Function Send(ByVal parUrl As String, ByVal parPost As List(Of KeyValuePair(Of String, String)), ByVal parFile As Tuple(Of String, String, Byte())) As Browser
            ' WebRequest.Create returns a WebRequest and the narrowing to HttpWebRequest is
            ' implicit. The timeout of 300000 ms allows five minutes for slow pages.
            Dim objRequest As HttpWebRequest = WebRequest.Create(parUrl)
            objRequest.CookieContainer = objCookies
            objRequest.Timeout = 300000
            If parPost IsNot Nothing Then
                objRequest.Method = "POST"
                Dim aryBody As Byte()
                If parFile Is Nothing Then
                    objRequest.ContentType = "application/x-www-form-urlencoded"
                    ' Each key and value is escaped separately and the pairs are joined with "&",
                    ' e.g. ("a b", "1&2") becomes "a%20b=1%262".
                    aryBody = Encoding.UTF8.GetBytes(String.Join("&", parPost.Select(Function(f) Uri.EscapeDataString(f.Key) & "=" & Uri.EscapeDataString(f.Value))))
                Else
                    ' A new random boundary for each request, so it is very unlikely to occur
                    ' inside a field value or the file bytes.
                    Dim strBoundary As String = "----tests" & Guid.NewGuid.ToString("N")
                    objRequest.ContentType = "multipart/form-data; boundary=" & strBoundary
                    Dim objBody As New IO.MemoryStream
                    ' Writes the plain fields first, then the file part, then the closing
                    ' "--boundary--" line; field values are written as UTF-8 without escaping.
                    For Each objField In parPost
                        WriteText(objBody, "--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & objField.Key & """" & vbCrLf & vbCrLf & objField.Value & vbCrLf)
                    Next
                    WriteText(objBody, "--" & strBoundary & vbCrLf & "Content-Disposition: form-data; name=""" & parFile.Item1 & """; filename=""" & parFile.Item2 & """" & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
                    objBody.Write(parFile.Item3, 0, parFile.Item3.Length)
                    WriteText(objBody, vbCrLf & "--" & strBoundary & "--" & vbCrLf)
                    aryBody = objBody.ToArray
                End If
                Using objStream = objRequest.GetRequestStream()
                    objStream.Write(aryBody, 0, aryBody.Length)
                End Using
            End If
            Dim objResponse As HttpWebResponse
            Try
                ' A WebException that carries a response, such as a 404 or 500, is kept as the
                ' page so tests can check StatusCode and the error HTML. A failure with no
                ' response still throws.
                objResponse = objRequest.GetResponse()
            Catch ex As WebException When ex.Response IsNot Nothing
                objResponse = ex.Response
            End Try
            ' The body is always decoded as UTF-8, whatever charset the response declares.
            Using objReader As New IO.StreamReader(objResponse.GetResponseStream(), Encoding.UTF8)
                Html = objReader.ReadToEnd()
            End Using
            StatusCode = objResponse.StatusCode
            ' ResponseUri is the address after any redirects HttpWebRequest followed, so later
            ' posts go to the page that was actually shown.
            Url = objResponse.ResponseUri.ToString
            objFile = Nothing
            Doc = New HtmlDocument
            Doc.LoadHtml(Html)
            ' The field list is rebuilt from the new page, which drops any values set before this
            ' request.
            ReadForm()
            Return Me
        End Function

        Private Shared Sub WriteText(ByVal parStream As IO.Stream, ByVal parText As String)
            Dim aryBytes As Byte() = Encoding.UTF8.GetBytes(parText)
            parStream.Write(aryBytes, 0, aryBytes.Length)
        End Sub

        ''' <summary>Takes the values a browser would post: enabled fields, ticked boxes, selected options.</summary>
        Private Sub ReadForm()
            objFields = New List(Of KeyValuePair(Of String, String))
            Dim objNodes As HtmlNodeCollection = Doc.DocumentNode.SelectNodes("//input|//select|//textarea")
            If objNodes Is Nothing Then Exit Sub
            For Each objNode As HtmlNode In objNodes
                Dim strName As String = objNode.GetAttributeValue("name", "")
                ' As in a browser, fields with no name or with a disabled attribute are never
                ' posted.
                If strName = "" OrElse objNode.Attributes("disabled") IsNot Nothing Then Continue For
                Select Case objNode.Name
                    Case "select"
                        ' The first option marked selected, else the first option. Its value
                        ' attribute is posted, or its text when it has none, e.g.
                        ' <option>A</option> posts "A". A select with no options posts nothing.
                        Dim objOption As HtmlNode = objNode.SelectSingleNode(".//option[@selected]")
                        If objOption Is Nothing Then objOption = objNode.SelectSingleNode(".//option")
                        If objOption IsNot Nothing Then SetField(strName, HtmlEntity.DeEntitize(objOption.GetAttributeValue("value", objOption.InnerText)))
                    Case "textarea"
                        ' A browser drops the line break that follows <textarea>.
                        SetField(strName, RegularExpressions.Regex.Replace(HtmlEntity.DeEntitize(objNode.InnerText), "^\r?\n", ""))
                    Case Else
                        ' An input with no type counts as text. Buttons and file inputs are
                        ' skipped here: Click adds the pressed button and AttachFile adds the
                        ' file.
                        Select Case objNode.GetAttributeValue("type", "text").ToLower
                            Case "submit", "button", "image", "file", "reset"
                            Case "checkbox", "radio"
                                ' Add rather than SetField, so several ticked boxes with one name
                                ' are all posted. The value defaults to "on", as in a browser.
                                If objNode.Attributes("checked") IsNot Nothing Then objFields.Add(New KeyValuePair(Of String, String)(strName, objNode.GetAttributeValue("value", "on")))
                            Case Else
                                ' This also copies hidden fields such as __VIEWSTATE, which a
                                ' postback needs. SetField means a later field with the same name
                                ' replaces an earlier one.
                                SetField(strName, HtmlEntity.DeEntitize(objNode.GetAttributeValue("value", "")))
                        End Select
                End Select
            Next
        End Sub

    End Class

End Namespace
