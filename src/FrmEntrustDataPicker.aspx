<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FrmEntrustDataPicker.aspx.vb" Inherits="UI.BeltaLor.Web.FrmEntrustDataPicker" %>
<!DOCTYPE html>
<html>
<head>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>案件選擇</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="True">
        </asp:GridView>
    </form>
</body>
</html>
