<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FrmSubsidyData.aspx.vb" Inherits="UI.BeltaLor.Web.FrmSubsidyData" %>
<%@ Register TagPrefix="FUM" Namespace="Sys.FileUploadManager.ServerControl" Assembly="Stubs" %>
<!DOCTYPE html>
<html>
<head>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>補助資料</title>
</head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <table id="Table1" runat="server">
            <tr>
                <td>
                    <asp:Button ID="BtnAdd" runat="server" Text="新增" />
                    <asp:Button ID="BtnEdit" runat="server" Text="修改" />
                    <asp:Button ID="BtnSave" runat="server" Text="儲存" />
                    <asp:Button ID="BtnCancel" runat="server" Text="取消" />
                    <asp:Button ID="BtnDelete" runat="server" Text="刪除" />
                    <input type="hidden" id="TBFindSql" runat="server" />
                    <input type="hidden" id="TBOrderTxt" runat="server" />
                    <input type="hidden" id="TBModFlag" runat="server" />
                    <asp:Button ID="btnSetAcmWordNumPayName" runat="server" Text="套用同動支編號且同廠商" />
                    <asp:Button ID="btnSetAcmWordNum" runat="server" Text="套用同動支編號" />
                </td>
            </tr>
            <tr>
                <td>
                    <asp:Label ID="LBMsg" runat="server" ForeColor="Red"></asp:Label>
                    <asp:Label ID="LBGrpSetMsg" runat="server" ForeColor="Red"></asp:Label>
                </td>
            </tr>
        </table>
        <table id="Table9" runat="server">
            <tr>
                <td>
                    <asp:Label ID="Label1" runat="server" Text="動支編號："></asp:Label>
                    <asp:Label ID="LBAcmWordNum" runat="server"></asp:Label>
                </td>
            </tr>
        </table>
        <table id="TabRpt7" runat="server" border="1" cellspacing="0" cellpadding="3">
            <tr>
                <td>註記</td>
                <td>
                    <input type="text" id="TBMemoKeys" runat="server" size="40" />
                    <input type="button" id="btnOpenMemo" runat="server" value="選擇註記" onclick="fnOpenMemo();" />
                    <script type="text/javascript">
                        function fnOpenMemo() {
                            var strKeys = document.getElementById('<%= TBMemoKeys.ClientID %>').value;
                            window.open('FrmMemoPicker.aspx?rptflag=7&memokeys=' + encodeURIComponent(strKeys), 'MemoPicker', 'width=900,height=650,scrollbars=yes,resizable=yes');
                        }
                        function fnGetInfo(s) {
                            var strVal = s + '';
                            var intPos = strVal.indexOf('\u2502');
                            var objKeys = document.getElementById('<%= TBMemoKeys.ClientID %>');
                            objKeys.value = intPos >= 0 ? strVal.substring(0, intPos) : strVal;
                            objKeys.title = intPos >= 0 ? strVal.substring(intPos + 1) : '';
                        }
                        function fnAddMemoKey(k) {
                            var objKeys = document.getElementById('<%= TBMemoKeys.ClientID %>');
                            var aryKeys = objKeys.value == '' ? [] : objKeys.value.split(',');
                            for (var i = 0; i < aryKeys.length; i++) { if (aryKeys[i] == k) return; }
                            aryKeys.push(k);
                            objKeys.value = aryKeys.join(',');
                        }
                        function fnCopyMemo() {
                            document.getElementById('<%= TBmemo1.ClientID %>').value = document.getElementById('<%= TBacmMemo.ClientID %>').value;
                        }
                    </script>
                </td>
            </tr>
            <tr>
                <td>案號</td>
                <td><asp:TextBox ID="TBPrjCaseNo" runat="server" ReadOnly="true"></asp:TextBox></td>
            </tr>
            <tr>
                <td>廠商名稱</td>
                <td>
                    <asp:TextBox ID="TBOulName" runat="server" Width="300px"></asp:TextBox>
                    <asp:CheckBox ID="CBAccPass" runat="server" Text="會計審核" />
                </td>
            </tr>
            <tr>
                <td>摘要</td>
                <td>
                    <asp:TextBox ID="TBacmMemo" runat="server" Width="400px"></asp:TextBox>
                    <input type="button" id="btnCopy" runat="server" value="複製至備註" onclick="fnCopyMemo();" />
                </td>
            </tr>
            <tr>
                <td id="td1" runat="server">計畫執行情形</td>
                <td>
                    <asp:CheckBox ID="CBfinish_y" runat="server" Text="已完成" />
                    <asp:CheckBox ID="CBfinish_n" runat="server" Text="未完成" />
                </td>
            </tr>
            <tr>
                <td>是否納入受補助單位預算</td>
                <td>
                    <asp:CheckBox ID="CBbgt_y" runat="server" Text="是" />
                    <asp:CheckBox ID="CBbgt_n" runat="server" Text="否" />
                </td>
            </tr>
            <tr>
                <td>計畫未完成原因</td>
                <td><asp:TextBox ID="TBunfinishmemo" runat="server" Width="500px"></asp:TextBox></td>
            </tr>
            <tr>
                <td>是否派員就地抽查</td>
                <td>
                    <asp:CheckBox ID="CBcheck_y" runat="server" Text="是" />
                    <asp:CheckBox ID="CBcheck_n" runat="server" Text="否" />
                </td>
            </tr>
            <tr>
                <td>備註</td>
                <td><asp:TextBox ID="TBmemo1" runat="server" Width="500px"></asp:TextBox></td>
            </tr>
            <tr>
                <td id="td2" runat="server">協力事件</td>
                <td><asp:CheckBox ID="CBsubsidykind" runat="server" Text="依法院命令、法官或檢察官指示或同級機關之協力事件" /></td>
            </tr>
            <tr>
                <td>附件</td>
                <td>
                    <FUM:FileUploadManagerX ID="FileUploadManagerX1" runat="server" />
                    <FUM:FileUploadedList ID="FileUploadedList1" runat="server" />
                </td>
            </tr>
        </table>
        <table id="Table2" runat="server">
            <tr>
                <td>
                    <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="False">
                        <Columns>
                            <asp:TemplateField HeaderText="套用">
                                <ItemTemplate>
                                    <a href="#" onclick="fnAddMemoKey('<%# Eval("memoYear") %>:<%# Eval("memoNo") %>'); return false;">套用</a>
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:BoundField DataField="memoAliasNo" HeaderText="註" DataFormatString="註{0}" />
                            <asp:BoundField DataField="memo" HeaderText="註記內容" />
                        </Columns>
                    </asp:GridView>
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
