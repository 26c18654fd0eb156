<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="FrmEntrustData.aspx.vb" Inherits="UI.BeltaLor.Web.FrmEntrustData" %>
<%@ Register TagPrefix="FUM" Namespace="Sys.FileUploadManager.ServerControl" Assembly="Stubs" %>
<%@ Register TagPrefix="ComponentArt" Namespace="ComponentArt.Web.UI" Assembly="Stubs" %>
<!DOCTYPE html>
<html>
<head>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>委託辦理資料</title>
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
        <asp:Label ID="Label1" runat="server" Text="動支編號："></asp:Label>
        <asp:Label ID="LBAcmWordNum" runat="server"></asp:Label>
        <table id="TabRpt6" runat="server" border="1" cellspacing="0" cellpadding="3">
            <tr>
                <td>註記</td>
                <td>
                    <input type="text" id="TBMemoKeys" runat="server" size="40" />
                    <input type="button" id="btnOpenMemo" runat="server" value="選擇註記" onclick="fnOpenMemo();" />
                    <script type="text/javascript">
                        function fnOpenMemo() {
                            var strKeys = document.getElementById('<%= TBMemoKeys.ClientID %>').value;
                            window.open('FrmMemoPicker.aspx?rptflag=6&memokeys=' + encodeURIComponent(strKeys), 'MemoPicker', 'width=900,height=650,scrollbars=yes,resizable=yes');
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
                <td>受款人</td>
                <td>
                    <asp:TextBox ID="TBPayName" runat="server" Width="300px"></asp:TextBox>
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
                <td>合約金額</td>
                <td>
                    <asp:TextBox ID="TBV2Money" runat="server"></asp:TextBox>
                    <asp:CheckBox ID="CBNoV2MoneyFlag" runat="server" Text="無合約金額" />
                </td>
            </tr>
            <tr>
                <td>訂約日期</td>
                <td>
                    <asp:TextBox ID="TBContractDate" runat="server"></asp:TextBox>
                    <input type="button" id="Button2" runat="server" value="日曆" />
                    <asp:CheckBox ID="CBNoContractDateFlag" runat="server" Text="無訂約日期" />
                </td>
            </tr>
            <tr>
                <td>完成預定日期</td>
                <td>
                    <asp:TextBox ID="TBContractBDate" runat="server"></asp:TextBox>
                    <input type="button" id="Button1" runat="server" value="日曆" />
                    <asp:CheckBox ID="CBNoContractBDateFlag" runat="server" Text="無預定日期" />
                </td>
            </tr>
            <tr>
                <td>完成實際日期</td>
                <td>
                    <asp:TextBox ID="TBContractEDate" runat="server"></asp:TextBox>
                    <input type="button" id="Button3" runat="server" value="日曆" />
                    <asp:CheckBox ID="CBNoContractEDateFlag" runat="server" Text="無實際日期" />
                </td>
            </tr>
            <tr>
                <td>按政府採購法辦理</td>
                <td>
                    <asp:CheckBox ID="CBgov_y" runat="server" Text="是" />
                    <asp:CheckBox ID="CBgov_n" runat="server" Text="否" />
                </td>
            </tr>
            <tr>
                <td>委託辦理事項類別</td>
                <td>
                    <asp:CheckBox ID="CBauth_a" runat="server" Text="本案部分" />
                    <asp:CheckBox ID="CBauth_s" runat="server" Text="經常性" />
                    <asp:CheckBox ID="CBauth_o" runat="server" Text="其他" />
                </td>
            </tr>
            <tr>
                <td>報告</td>
                <td>
                    <asp:CheckBox ID="CBreport_y" runat="server" Text="有" />
                    <asp:CheckBox ID="CBreport_n" runat="server" Text="無" />
                </td>
            </tr>
            <tr>
                <td>評審(會同開標、評選、驗收)</td>
                <td>
                    <asp:CheckBox ID="CBjudge_y" runat="server" Text="有" />
                    <asp:CheckBox ID="CBjudge_n" runat="server" Text="無" />
                </td>
            </tr>
            <tr>
                <td>委託事項(報告)處理</td>
                <td>
                    <asp:CheckBox ID="CBproc_s" runat="server" Text="專案管理計畫書" />
                    <asp:CheckBox ID="CBproc_p" runat="server" Text="個案計畫書" />
                    <asp:CheckBox ID="CBproc_o" runat="server" Text="其他委託事項" />
                    <asp:TextBox ID="TBproc_o" runat="server"></asp:TextBox>
                </td>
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
        <ComponentArt:Calendar ID="UCContractDate" runat="server" />
        <ComponentArt:Calendar ID="UCContractBDate" runat="server" />
        <ComponentArt:Calendar ID="UCContractEDate" runat="server" />
    </form>
</body>
</html>
