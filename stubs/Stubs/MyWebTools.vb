' Stand-in for the MyWebTools web library: URL parameters, page controls by ID, app settings, alert box.
Namespace MyWebTools

    Namespace UrlTool
        Public Class GetUrlParams

            Public Function GetUrlGetParams() As NameValueCollection
                Return New NameValueCollection(HttpContext.Current.Request.QueryString)
            End Function

            Public Function GetUrlParam(ByVal parName As String) As String
                Return HttpContext.Current.Request.QueryString(parName) & ""
            End Function

        End Class
    End Namespace

    Public Class ObjCtrlTool

        Private Shared Function CurrentPage() As Page
            If HttpContext.Current Is Nothing Then Return Nothing
            Return TryCast(HttpContext.Current.Handler, Page)
        End Function

        Public Shared Function FindCtrl(ByVal parContainer As Control, ByVal parID As String) As Control
            If parContainer Is Nothing OrElse parID & "" = "" Then Return Nothing
            Dim objFound As Control = parContainer.FindControl(parID)
            If objFound IsNot Nothing Then Return objFound
            For Each objChild As Control In parContainer.Controls
                If String.Equals(objChild.ID, parID, StringComparison.OrdinalIgnoreCase) Then Return objChild
                objFound = FindCtrl(objChild, parID)
                If objFound IsNot Nothing Then Return objFound
            Next
            Return Nothing
        End Function

        Public Shared Function GetCtrlVal(ByVal parID As String) As String
            Return GetCtrlVal(CurrentPage(), parID)
        End Function

        Public Shared Function GetCtrlVal(ByVal parContainer As Control, ByVal parID As String) As String
            Dim objCtrl As Control = FindCtrl(parContainer, parID)
            If objCtrl Is Nothing Then Return ""
            If TypeOf objCtrl Is CheckBox Then Return CType(objCtrl, CheckBox).Checked.ToString
            If TypeOf objCtrl Is HtmlInputCheckBox Then Return CType(objCtrl, HtmlInputCheckBox).Checked.ToString
            If TypeOf objCtrl Is ListControl Then Return CType(objCtrl, ListControl).SelectedValue & ""
            If TypeOf objCtrl Is HiddenField Then Return CType(objCtrl, HiddenField).Value & ""
            If TypeOf objCtrl Is ITextControl Then Return CType(objCtrl, ITextControl).Text & ""
            If TypeOf objCtrl Is HtmlInputControl Then Return CType(objCtrl, HtmlInputControl).Value & ""
            If TypeOf objCtrl Is HtmlTextArea Then Return CType(objCtrl, HtmlTextArea).Value & ""
            If TypeOf objCtrl Is HtmlSelect Then Return CType(objCtrl, HtmlSelect).Value & ""
            Return ""
        End Function

        Public Shared Sub SetCtrlVal(ByVal parID As String, ByVal parVal As Object)
            Dim objCtrl As Control = FindCtrl(CurrentPage(), parID)
            If objCtrl Is Nothing Then Return
            If TypeOf objCtrl Is CheckBox Then
                CType(objCtrl, CheckBox).Checked = ValToBool(parVal)
            ElseIf TypeOf objCtrl Is HtmlInputCheckBox Then
                CType(objCtrl, HtmlInputCheckBox).Checked = ValToBool(parVal)
            ElseIf TypeOf objCtrl Is ListControl Then
                SelectListVal(CType(objCtrl, ListControl), parVal & "")
            ElseIf TypeOf objCtrl Is HiddenField Then
                CType(objCtrl, HiddenField).Value = parVal & ""
            ElseIf TypeOf objCtrl Is ITextControl Then
                CType(objCtrl, ITextControl).Text = parVal & ""
            ElseIf TypeOf objCtrl Is HtmlInputControl Then
                CType(objCtrl, HtmlInputControl).Value = parVal & ""
            ElseIf TypeOf objCtrl Is HtmlTextArea Then
                CType(objCtrl, HtmlTextArea).Value = parVal & ""
            End If
        End Sub

        Public Shared Sub SetCtrlEnabled(ByVal parID As String, ByVal parEnabled As Boolean)
            Dim objCtrl As Control = FindCtrl(CurrentPage(), parID)
            If TypeOf objCtrl Is WebControl Then
                CType(objCtrl, WebControl).Enabled = parEnabled
            ElseIf TypeOf objCtrl Is HtmlControl Then
                CType(objCtrl, HtmlControl).Disabled = Not parEnabled
            End If
        End Sub

        Public Shared Sub SetCtrlVisible(ByVal parID As String, ByVal parVisible As Boolean)
            Dim objCtrl As Control = FindCtrl(CurrentPage(), parID)
            If objCtrl IsNot Nothing Then objCtrl.Visible = parVisible
        End Sub

        Public Shared Function GetCtrlToolTip(ByVal parID As String) As String
            Return GetCtrlToolTip(CurrentPage(), parID)
        End Function

        Public Shared Function GetCtrlToolTip(ByVal parContainer As Control, ByVal parID As String) As String
            Dim objCtrl As WebControl = TryCast(FindCtrl(parContainer, parID), WebControl)
            If objCtrl Is Nothing Then Return ""
            Return objCtrl.ToolTip & ""
        End Function

        Public Shared Sub SetCtrlToolTip(ByVal parID As String, ByVal parText As String)
            Dim objCtrl As WebControl = TryCast(FindCtrl(CurrentPage(), parID), WebControl)
            If objCtrl IsNot Nothing Then objCtrl.ToolTip = parText & ""
        End Sub

        ' True/False, "True"/"False", "1"/"0", numbers (non-zero is True); Nothing/DBNull False.
        Friend Shared Function ValToBool(ByVal parVal As Object) As Boolean
            If parVal Is Nothing OrElse IsDBNull(parVal) Then Return False
            If TypeOf parVal Is Boolean Then Return CBool(parVal)
            Dim strVal As String = Trim(parVal & "")
            If String.Equals(strVal, "True", StringComparison.OrdinalIgnoreCase) Then Return True
            If IsNumeric(strVal) Then Return Val(strVal) <> 0
            Return False
        End Function

        Friend Shared Sub SelectListVal(ByVal parList As ListControl, ByVal parVal As String)
            Dim objItem As ListItem = parList.Items.FindByValue(parVal)
            If objItem Is Nothing AndAlso parVal <> "" Then
                For Each objListItem As ListItem In parList.Items
                    If Val(objListItem.Value) = Val(parVal) Then
                        objItem = objListItem
                        Exit For
                    End If
                Next
            End If
            If objItem Is Nothing Then Return
            parList.ClearSelection()
            objItem.Selected = True
        End Sub

    End Class

    Public Class ConfigTool

        Public Shared Function GetAppSettingVal(ByVal parKey As String) As String
            Return ConfigurationManager.AppSettings(parKey) & ""
        End Function

    End Class

    Public Class WebMsgBox

        ' Each call adds one alert('...') to the page's startup scripts, in call order.
        Public Shared Sub Show(ByVal parMsg As String)
            If HttpContext.Current Is Nothing Then Return
            Dim objPage As Page = TryCast(HttpContext.Current.Handler, Page)
            If objPage Is Nothing Then Return
            Dim intNo As Integer = CInt(Val(HttpContext.Current.Items("MyWebTools.WebMsgBox.No") & "")) + 1
            HttpContext.Current.Items("MyWebTools.WebMsgBox.No") = intNo
            objPage.ClientScript.RegisterStartupScript(GetType(WebMsgBox), "WebMsgBox" & intNo, "alert('" & JsText(parMsg) & "');", True)
        End Sub

        Friend Shared Function JsText(ByVal parText As String) As String
            Dim strText As String = parText & ""
            strText = strText.Replace("\", "\\").Replace("'", "\'").Replace("""", "\""")
            strText = strText.Replace(vbCrLf, "\n").Replace(vbCr, "\n").Replace(vbLf, "\n")
            Return strText.Replace("</", "<\/")
        End Function

    End Class

End Namespace
