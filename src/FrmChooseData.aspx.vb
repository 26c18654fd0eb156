' Reads the default year from session state and binds the rows returned for that year to GridView1
' on every page load, postbacks included.
Imports System.Data
Imports MyWebTools
Imports Sys.FileUploadManager.DataAccessLayer.TableModel
Imports Sys.FileUploadManager.DataAccessLayer.FileMultiUploadDac

Public Class FrmChooseData
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' 年度
    ''' </summary>
    Private intDefPrjYear As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' An implicit Integer conversion: a missing session entry becomes 0, and a non-numeric
        ' value throws.
        intDefPrjYear = Session("Default_Year")

        Dim dtMain As DataTable = DB.BeltaLor.DAT.DAL.ficSubsidyData.GetSelectDT(intDefPrjYear, 0)
        GridView1.DataSource = dtMain : GridView1.DataBind()

    End Sub

End Class
