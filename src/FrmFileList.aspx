<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FrmFileList.aspx.vb" Inherits="UI.BeltaLor.Web.FrmFileList" %>
<!DOCTYPE html>
<html>
<head>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>附件清單</title>
</head>
<body>
    <form id="form1" runat="server">
        <table border="1" cellspacing="0" cellpadding="3">
            <tr>
                <td>類別</td>
                <td>
                    <asp:DropDownList ID="DDLRptName" runat="server">
                        <asp:ListItem Value="6" Text="委託辦理"></asp:ListItem>
                    </asp:DropDownList>
                </td>
                <td>日期</td>
                <td>
                    <asp:TextBox ID="TBBDate" runat="server" Width="80px"></asp:TextBox>
                    <asp:Label ID="Label2" runat="server" Text="~"></asp:Label>
                    <asp:TextBox ID="TBEDate" runat="server" Width="80px"></asp:TextBox>
                </td>
            </tr>
            <tr>
                <td>預算單位</td>
                <td>
                    <asp:DropDownList ID="DDLBgtDepName" runat="server">
                        <asp:ListItem Value="" Text=""></asp:ListItem>
                    </asp:DropDownList>
                </td>
                <td>執行單位</td>
                <td>
                    <asp:DropDownList ID="DDLWorkDepName" runat="server">
                        <asp:ListItem Value="" Text=""></asp:ListItem>
                    </asp:DropDownList>
                </td>
            </tr>
            <tr>
                <td>經辦人</td>
                <td><asp:TextBox ID="TBWorkUserName" runat="server"></asp:TextBox></td>
                <td>計畫</td>
                <td>
                    <asp:DropDownList ID="DDLPlanName" runat="server">
                        <asp:ListItem Value="" Text=""></asp:ListItem>
                    </asp:DropDownList>
                </td>
            </tr>
            <tr>
                <td>廠商</td>
                <td>
                    <asp:DropDownList ID="DDLOul" runat="server">
                        <asp:ListItem Value="" Text=""></asp:ListItem>
                    </asp:DropDownList>
                </td>
                <td>金額</td>
                <td><asp:TextBox ID="TBMoney" runat="server"></asp:TextBox></td>
            </tr>
            <tr>
                <td>受款人</td>
                <td><asp:TextBox ID="TBPayName" runat="server"></asp:TextBox></td>
                <td>動支編號</td>
                <td><asp:TextBox ID="TBAcmWordNum" runat="server"></asp:TextBox></td>
            </tr>
            <tr>
                <td>狀態</td>
                <td>
                    <asp:DropDownList ID="DDLStatus" runat="server">
                        <asp:ListItem Value="" Text=""></asp:ListItem>
                    </asp:DropDownList>
                </td>
                <td>審核狀態</td>
                <td>
                    <asp:DropDownList ID="DDLPassStatus" runat="server">
                        <asp:ListItem Value="" Text=""></asp:ListItem>
                    </asp:DropDownList>
                </td>
            </tr>
            <tr>
                <td>摘要</td>
                <td colspan="3"><asp:TextBox ID="TBAcmMemo" runat="server" Width="300px"></asp:TextBox></td>
            </tr>
        </table>
        <asp:Button ID="BtnPrint" runat="server" Text="查詢" />
        <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="True">
        </asp:GridView>
    </form>
</body>
</html>
