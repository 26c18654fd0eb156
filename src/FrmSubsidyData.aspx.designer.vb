Partial Public Class FrmSubsidyData

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Table1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Table1 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''BtnAdd 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnAdd As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnEdit 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnEdit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnSave 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnCancel 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnDelete 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnDelete As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TBFindSql 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBFindSql As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''TBOrderTxt 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBOrderTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''TBModFlag 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBModFlag As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''btnSetAcmWordNumPayName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnSetAcmWordNumPayName As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSetAcmWordNum 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnSetAcmWordNum As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''LBMsg 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents LBMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LBGrpSetMsg 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents LBGrpSetMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Table9 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Table9 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''Label1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LBAcmWordNum 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents LBAcmWordNum As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TabRpt7 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TabRpt7 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''TBMemoKeys 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBMemoKeys As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''TBPrjCaseNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBPrjCaseNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TBOulName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBOulName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CBAccPass 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CBAccPass As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TBacmMemo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBacmMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnCopy 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnCopy As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnOpenMemo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnOpenMemo As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''td1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents td1 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''CBfinish_y 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CBfinish_y As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBfinish_n 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CBfinish_n As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBbgt_y 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CBbgt_y As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBbgt_n 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CBbgt_n As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TBunfinishmemo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBunfinishmemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CBcheck_y 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CBcheck_y As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CBcheck_n 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CBcheck_n As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TBmemo1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBmemo1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''td2 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents td2 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''CBsubsidykind 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CBsubsidykind As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''FileUploadManagerX1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents FileUploadManagerX1 As Global.Sys.FileUploadManager.ServerControl.FileUploadManagerX

    '''<summary>
    '''FileUploadedList1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents FileUploadedList1 As Global.Sys.FileUploadManager.ServerControl.FileUploadedList

    '''<summary>
    '''Table2 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Table2 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''GridView1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView
End Class
