<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FrmMemoData.aspx.vb" Inherits="UI.BeltaLor.Web.FrmMemoData" %>
<!DOCTYPE html>
<html>
<head>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>註記資料維護</title>
    <script type="text/javascript">
        function fnCallSearchDialog() {
            var strText = window.prompt('請輸入要尋找的註記內容', '');
            document.getElementById('TBFindSql').value = (strText == null ? '' : strText);
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <table border="1" cellspacing="0" cellpadding="3">
            <tr>
                <td>類別</td>
                <td>
                    <asp:DropDownList ID="DDLRptName" runat="server">
                        <asp:ListItem Value="06" Text="委託辦理"></asp:ListItem>
                        <asp:ListItem Value="07" Text="補助"></asp:ListItem>
                    </asp:DropDownList>
                </td>
            </tr>
            <tr>
                <td>年度 / 序號</td>
                <td>
                    <asp:TextBox ID="ctl_MemoYear" runat="server" ColName="memoYear" ReadOnly="true" Width="60px"></asp:TextBox>
                    <asp:TextBox ID="ctl_MemoNo" runat="server" ColName="memoNo" ReadOnly="true" Width="60px"></asp:TextBox>
                </td>
            </tr>
            <tr>
                <td>建立者 / 時間</td>
                <td>
                    <asp:TextBox ID="ctl_memoCreateUser" runat="server" ColName="memoCreateUser" ReadOnly="true"></asp:TextBox>
                    <asp:TextBox ID="ctl_memoCreateDTime" runat="server" ColName="memoCreateDTime" ReadOnly="true"></asp:TextBox>
                </td>
            </tr>
            <tr>
                <td>編號(註)</td>
                <td><asp:TextBox ID="ctl_MemoAlisaNo" runat="server" ColName="memoAliasNo" Width="60px"></asp:TextBox></td>
            </tr>
            <tr style="<%= strShowFlag1 %>">
                <td>設定</td>
                <td>
                    <asp:CheckBox ID="ctl_memoShowFlag" runat="server" ColName="memoShowFlag" Text="快速清單顯示" />
                    <asp:CheckBox ID="ctl_memoShareFlag" runat="server" ColName="memoShareFlag" Text="共用" />
                    <asp:CheckBox ID="ctl_memoEditFlag" runat="server" ColName="memoEditFlag" Text="可修改" />
                    <asp:CheckBox ID="ctl_memoDelFlag" runat="server" ColName="memoDelFlag" Text="可刪除" />
                </td>
            </tr>
            <tr>
                <td>註記內容</td>
                <td><asp:TextBox ID="ctl_Memo" runat="server" ColName="memo" TextMode="MultiLine" Rows="4" Columns="60"></asp:TextBox></td>
            </tr>
        </table>
        <div>
            <asp:Button ID="BtnAdd" runat="server" Text="新增" />
            <asp:Button ID="BtnEdit" runat="server" Text="修改" />
            <asp:Button ID="BtnDelete" runat="server" Text="刪除" />
            <asp:Button ID="BtnSave" runat="server" Text="儲存" />
            <asp:Button ID="BtnCancel" runat="server" Text="取消" />
            <asp:Button ID="BtnSearch" runat="server" Text="搜尋" />
            <asp:Button ID="BtnPrint" runat="server" Text="列印" />
            <asp:TextBox ID="TBSearchSql" runat="server" AutoPostBack="True" Text="尋找編號" onfocus="this.select();" Width="80px"></asp:TextBox>
            <input type="hidden" id="TBFindSql" runat="server" />
            <input type="hidden" id="TBOrderTxt" runat="server" />
            <asp:Button ID="btnReturn" runat="server" Text="回註記選擇" />
        </div>
        <asp:DataGrid ID="DataGrid1" runat="server" AutoGenerateColumns="False" AllowPaging="True" PageSize="10" AllowSorting="True" CellPadding="3">
            <PagerStyle Mode="NumericPages" />
            <Columns>
                <asp:ButtonColumn CommandName="Select" ButtonType="LinkButton" Text="選"></asp:ButtonColumn>
                <asp:TemplateColumn HeaderText="年度" SortExpression="memoYear">
                    <ItemTemplate>
                        <asp:Label ID="LBdgMemoYear" runat="server" Text='<%# Eval("memoYear") %>'></asp:Label>
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="編號" SortExpression="memoAliasNo">
                    <ItemTemplate>
                        <asp:Label ID="LBdgMemoAliasNo" runat="server" Text='<%# "註" & Convert.ToString(Eval("memoAliasNo")) %>' ToolTip='<%# Eval("memoNo") %>'></asp:Label>
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="memo" HeaderText="註記內容" SortExpression="memo"></asp:BoundColumn>
                <asp:BoundColumn DataField="memoCreateUser" HeaderText="建立者" SortExpression="memoCreateUser"></asp:BoundColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
