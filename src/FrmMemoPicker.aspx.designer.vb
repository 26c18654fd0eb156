Option Strict On
Option Explicit On


Partial Public Class FrmMemoPicker

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''DDLRptName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLRptName As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TBAcmMemo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBAcmMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''BtnList 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnList As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnAdd 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnAdd As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''GridView1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''btnRemoveAll 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnRemoveAll As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnRemove 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnRemove As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSelect 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnSelect As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSelectAll 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnSelectAll As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnOK 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnOK As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''GridView2 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents GridView2 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''TBMemoKeys 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBMemoKeys As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''TBSessionID 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前，請將欄位宣告從 Designer 檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBSessionID As Global.System.Web.UI.HtmlControls.HtmlInputText
End Class
