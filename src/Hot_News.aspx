<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Hot_News.aspx.vb" Inherits="UI.BeltaLor.Web.FrmPageProxy" %>
<!DOCTYPE html>
<html>
<head>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>最新消息</title>
</head>
<body>
    <form id="form1" runat="server">
        <h3>最新消息</h3>
    </form>
</body>
</html>
