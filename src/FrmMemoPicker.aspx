<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FrmMemoPicker.aspx.vb" Inherits="UI.BeltaLor.Web.FrmMemoPicker" %>
<!DOCTYPE html>
<html>
<head>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>註記選擇</title>
    <script type="text/javascript">
        function fnGetInfo(s) {
            try {
                if (window.opener && !window.opener.closed && window.opener.fnGetInfo) window.opener.fnGetInfo(s);
            } catch (e) {
            }
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <div>
            類別
            <asp:DropDownList ID="DDLRptName" runat="server">
                <asp:ListItem Value="6" Text="委託辦理"></asp:ListItem>
                <asp:ListItem Value="7" Text="補助"></asp:ListItem>
            </asp:DropDownList>
            註記內容
            <asp:TextBox ID="TBAcmMemo" runat="server"></asp:TextBox>
            <asp:Button ID="BtnList" runat="server" Text="查詢" />
            <asp:Button ID="BtnAdd" runat="server" Text="註記維護" />
        </div>
        <table>
            <tr>
                <td valign="top">
                    未選取
                    <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="False">
                        <Columns>
                            <asp:TemplateField HeaderText="選">
                                <ItemTemplate>
                                    <asp:CheckBox ID="CBdgSelect" runat="server" />
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:TemplateField HeaderText="年度">
                                <ItemTemplate>
                                    <asp:Label ID="LBdgMemoYear" runat="server" Text='<%# Eval("memoYear") %>'></asp:Label>
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:TemplateField HeaderText="序號">
                                <ItemTemplate>
                                    <asp:Label ID="LBdgMemoNo" runat="server" Text='<%# Eval("memoNo") %>'></asp:Label>
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:TemplateField HeaderText="編號">
                                <ItemTemplate>
                                    <asp:Label ID="LBdgMemoAliasNo" runat="server" Text='<%# "註" & Convert.ToString(Eval("memoAliasNo")) %>'></asp:Label>
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:BoundField DataField="memo" HeaderText="註記內容" />
                        </Columns>
                    </asp:GridView>
                </td>
                <td valign="middle">
                    <asp:Button ID="btnRemoveAll" runat="server" Text="全部移除" /><br />
                    <asp:Button ID="btnRemove" runat="server" Text="移除" /><br />
                    <asp:Button ID="btnSelect" runat="server" Text="加入" /><br />
                    <asp:Button ID="btnSelectAll" runat="server" Text="全部加入" /><br />
                    <asp:Button ID="btnOK" runat="server" Text="確定" />
                </td>
                <td valign="top">
                    已選取
                    <asp:GridView ID="GridView2" runat="server" AutoGenerateColumns="False">
                        <Columns>
                            <asp:TemplateField HeaderText="選">
                                <ItemTemplate>
                                    <asp:CheckBox ID="CBdgSelect" runat="server" />
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:TemplateField HeaderText="年度">
                                <ItemTemplate>
                                    <asp:Label ID="LBdgMemoYear" runat="server" Text='<%# Eval("memoYear") %>'></asp:Label>
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:TemplateField HeaderText="序號">
                                <ItemTemplate>
                                    <asp:Label ID="LBdgMemoNo" runat="server" Text='<%# Eval("memoNo") %>'></asp:Label>
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:TemplateField HeaderText="編號">
                                <ItemTemplate>
                                    <asp:Label ID="LBdgMemoAliasNo" runat="server" Text='<%# "註" & Convert.ToString(Eval("memoAliasNo")) %>'></asp:Label>
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:BoundField DataField="memo" HeaderText="註記內容" />
                        </Columns>
                    </asp:GridView>
                </td>
            </tr>
        </table>
        <input type="text" id="TBMemoKeys" runat="server" style="display:none" />
        <input type="text" id="TBSessionID" runat="server" style="display:none" />
    </form>
</body>
</html>
