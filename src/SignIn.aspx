<%-- Stand-in for the system's sign-in: sets the session values the pages read (year, user, user number, work unit). --%>
<%@ Page Language="vb" AutoEventWireup="true" %>
<script runat="server">
    Dim strMsg As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strUserName As String = Trim(Request("user") & "")
        If strUserName = "" Then Exit Sub
        Dim intYear As Integer = Val(Request("year") & "")
        If intYear = 0 Then intYear = 112
        Session("Default_Year") = intYear
        Session("Login_UserName") = strUserName
        Session("Default_UserName") = strUserName
        Session("Default_UserSysNo") = Trim(Request("userno") & "")
        Session("Default_WorkUnitNo") = Trim(Request("unit") & "")
        Dim strUrl As String = Trim(Request("ReturnUrl") & "")
        Dim strPath As String = strUrl.Split("?"c)(0)
        If strUrl <> "" AndAlso strPath.IndexOf(":") < 0 AndAlso Not strUrl.StartsWith("//") AndAlso Not strUrl.StartsWith("\") AndAlso Not strUrl.StartsWith("/\") Then
            Response.Redirect(strUrl)
        End If
        strMsg = "已登入"
    End Sub
</script>
<!DOCTYPE html>
<html>
<head>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>登入</title>
</head>
<body>
    <form method="post" action="">
        <table>
            <tr><td>年度</td><td><input type="text" name="year" value="112" /></td></tr>
            <tr><td>使用者</td><td><input type="text" name="user" /></td></tr>
            <tr><td>使用者編號</td><td><input type="text" name="userno" /></td></tr>
            <tr><td>單位代碼</td><td><input type="text" name="unit" /></td></tr>
        </table>
        <input type="submit" value="登入" />
        <div><%= strMsg %></div>
    </form>
</body>
</html>
