' Page that lists attachment files for the session's default year, bound to GridView1 only when
' BtnPrint is clicked, since Page_Load does nothing. The click builds a LIKE pattern from the
' year, GetDataSql supplies the query text, and the result binds straight to the grid. The query
' joins RelActEntrustDtl to fileDetail, adds a word number looked up in actMain, and sorts by word
' number, then fidDNo.
Imports System.Text

Public Class FrmFileList
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Protected Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim wsParams As New MyDBTools.DBBaseTool.ParameterCollection
        ' actKeys starts with the year and a colon, so a Default_Year of 112 gives the pattern
        ' "112:%", matching every key of that year.
        wsParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcmYear", Session("Default_Year") & ":%", SqlDbType.VarChar))
        GridView1.DataSource = MyDBTools.DBSQLTool.GetDBTable(GetDataSql(), wsParams) : GridView1.DataBind()
    End Sub

    Private Function GetDataSql() As String

        Dim sb As New StringBuilder

        With sb
            .Append("")
            .Append("  Select " & vbCrLf)
            .Append("  acmWordNum,DS.fimPK, DS.fidDNo, DS.fidName, DS.fidExtension " & vbCrLf)
            .Append("  From " & vbCrLf)
            .Append("  (" & vbCrLf)
            .Append("   Select " & vbCrLf)
            ' The word number falls back from acmTopWordNum to acmSourWordNum to acmWordNum, taken
            ' from one actMain row whose "year:no:" prefix begins ED.ActKeys.
            .Append("       (Select Top 1 IsNull(IsNull(acmTopWordNum, acmSourWordNum), acmWordNum) as acmWordNum" & vbCrLf)
            .Append("               From actMain Where ED.ActKeys Like  LtriM(acmYear) +':'+ ltrim(acmNo) +':%' ) As acmWordNum" & vbCrLf)
            .Append("       ,FD.fimPK, FD.fidDNo, FD.fidName, FD.fidExtension " & vbCrLf)
            .Append("   FROM RelActEntrustDtl ED" & vbCrLf)
            .Append("       Left Join fileDetail FD ON ED.attachFilesCode= FD.fimpk" & vbCrLf)
            ' Rows with an empty attachment code or no matching fileDetail row are dropped.
            .Append("   WHERE  1=1 AND actKeys Like @parAcmYear And IsNull(ED.attachFilesCode,'')<>'' and isnull(FD.fimpk, '') <>''" & vbCrLf)
            .Append("   ) DS " & vbCrLf)
            .Append("   Order By acmWordNum, fidDNo" & vbCrLf)
        End With
        Return sb.ToString

    End Function

End Class
