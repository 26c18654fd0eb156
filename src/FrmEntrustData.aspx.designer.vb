Option Strict On
Option Explicit On


Partial Public Class FrmEntrustData

    '''<summary>
    '''form1 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Table1 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents Table1 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''BtnAdd 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents BtnAdd As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnEdit 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents BtnEdit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnSave 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents BtnSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnCancel 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents BtnCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnDelete 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents BtnDelete As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TBFindSql 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBFindSql As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''TBOrderTxt 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBOrderTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''TBModFlag 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBModFlag As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''btnSetAcmWordNumPayName 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents btnSetAcmWordNumPayName As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSetAcmWordNum 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents btnSetAcmWordNum As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''LBMsg 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents LBMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LBGrpSetMsg 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents LBGrpSetMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label1 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LBAcmWordNum 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents LBAcmWordNum As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TabRpt6 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TabRpt6 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''TBMemoKeys 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBMemoKeys As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''TBPrjCaseNo 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBPrjCaseNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TBPayName 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBPayName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CBAccPass 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBAccPass As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TBacmMemo 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBacmMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnCopy 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents btnCopy As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnOpenMemo 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents btnOpenMemo As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''TBV2Money 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBV2Money As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CBNoV2MoneyFlag 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBNoV2MoneyFlag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TBContractDate 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBContractDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button2 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents Button2 As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''CBNoContractDateFlag 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBNoContractDateFlag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TBContractBDate 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBContractBDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button1 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents Button1 As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''CBNoContractBDateFlag 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBNoContractBDateFlag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TBContractEDate 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBContractEDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button3 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents Button3 As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''CBNoContractEDateFlag 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBNoContractEDateFlag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBgov_y 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBgov_y As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBgov_n 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBgov_n As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBauth_a 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBauth_a As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBauth_s 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBauth_s As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBauth_o 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBauth_o As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBreport_y 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBreport_y As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBreport_n 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBreport_n As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBjudge_y 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBjudge_y As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBjudge_n 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBjudge_n As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBproc_s 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBproc_s As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBproc_p 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBproc_p As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBproc_o 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBproc_o As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TBproc_o 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBproc_o As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CBcheck_y 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBcheck_y As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBcheck_n 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents CBcheck_n As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TBmemo1 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents TBmemo1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''FileUploadManagerX1 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents FileUploadManagerX1 As Global.Sys.FileUploadManager.ServerControl.FileUploadManagerX

    '''<summary>
    '''FileUploadedList1 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents FileUploadedList1 As Global.Sys.FileUploadManager.ServerControl.FileUploadedList

    '''<summary>
    '''Table2 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents Table2 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''GridView1 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''UCContractDate 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents UCContractDate As Global.ComponentArt.Web.UI.Calendar

    '''<summary>
    '''UCContractBDate 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents UCContractBDate As Global.ComponentArt.Web.UI.Calendar

    '''<summary>
    '''UCContractEDate 控制項
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具搬到程式碼後置檔。
    '''</remarks>
    Protected WithEvents UCContractEDate As Global.ComponentArt.Web.UI.Calendar
End Class
