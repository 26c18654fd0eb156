''' <summary>
''' Page that, on every load, postbacks included, reads Session "Default_Year" as the project year,
''' fetches ficSubsidyData rows for that year with a second argument of 0, and binds them to
''' GridView1.
''' </summary>
Public Class FrmEntrustDataPicker
    Inherits System.Web.UI.Page

#Region "變數宣告"

    Dim intDefPrjYear As Integer

#End Region

#Region "程式開始"

    '----------------------------------------------------------------
    '程式開始
    '----------------------------------------------------------------
    ''' <summary>
    ''' 程式開始
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        '設定功能選項用變數
        '設定現在年度
        intDefPrjYear = CType(Session.Item("Default_Year"), Integer)

        Dim dtSub As DataTable = DB.BeltaLor.DAT.DAL.ficSubsidyData.GetSelectDT(intDefPrjYear, 0)
        GridView1.DataSource = dtSub : GridView1.DataBind()

    End Sub

#End Region

End Class
