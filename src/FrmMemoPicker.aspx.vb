Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System
Imports System.Web.UI.WebControls

Imports InformationSecurityDefense

Imports ToolsFun

Imports MyDBTools
Imports MyWebTools
Imports MyDBTools.DBBaseTool
Imports MyWebTools.ObjCtrlTool
Imports MyWebTools.MessageTool

Partial Public Class FrmMemoPicker
    Inherits System.Web.UI.Page

    '公用變數區------------------------------------------------------------------------------------------------------------
    Dim intDefYear As Integer
    ''' <summary>
    ''' Taken from the "rptflag" parameter; "7" or "07" sends every data call on this page to
    ''' ficSubsidyMemo, any other value to ficEntrustMemo.
    ''' </summary>
    Dim strDefRptFlag As String
    Dim strDefTableName As String
    '傳參數
    Dim objNVCParams As System.Collections.Specialized.NameValueCollection

    ''' <summary>
    ''' Runs on every request, so the fields read from the session and the request parameters are
    ''' refreshed before any button handler uses them. The grid tables themselves survive postbacks
    ''' only through ViewState.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' CInt turns a missing session entry (Nothing) into 0, so the queries then run with year
        ' 0.
        intDefYear = CInt(Session("Default_Year"))

        '以下取得GET/POST傳來的參數值
        objNVCParams = CDCFun.GetPageParams() '一定要，先取得輸入的heap字串

        ' Appending "" turns a missing parameter into an empty string, so the Split and the flag
        ' comparisons below never receive Nothing.
        strMemoKeys = objNVCParams("memokeys") & ""
        strDefRptFlag = objNVCParams("rptflag") & ""
        strDefTableName = objNVCParams("TableName") & ""

        ' Only on first load: the report dropdown is set to the passed flag and locked, and the
        ' preselected memos fill GridView2. Later postbacks work from ViewState instead.
        If IsPostBack = False Then
            SetCtrlVal("DDLRptName", strDefRptFlag)
            SetCtrlEnabled("DDLRptName", False)

            LoadSelectedData()

        End If
    End Sub


    Private BindFlag As Boolean
    Private strMemoKeys As String


    ''' <summary>
    ''' Passes the same rptflag on, so the entry page works on the same kind of memo table.
    ''' </summary>
    Protected Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAdd.Click

        Response.Redirect("FrmMemoData.aspx?ShowBtn=y&rptflag=" & strDefRptFlag)

    End Sub

    Private Sub LoadSelectedData()
        With Me
            Dim strWhere As String = ""
            Dim strKeys As String() = strMemoKeys.Split(","c)
            Dim strKeysArray As String = ""
            Dim pars As New DBBaseTool.ParameterCollection
            For i As Integer = 0 To UBound(strKeys)
                ' Adds a separator only between placeholders, never before the first one.
                If strKeysArray <> Nothing Then strKeysArray &= ", "
                strKeysArray &= "@parKey" & i
                pars.Add(DBSQLTool.GetSqlParameter("@parKey" & i, strKeys(i), SqlDbType.VarChar))
            Next
            ' LTrim strips leading blanks from the converted columns, so the composed key can
            ' equal the "year:no" form the caller passes in.
            strWhere &= " And LTrim(memoYear) + ':' + LTrim(memoNo) In (" & strKeysArray & ")"

            Dim dt As DataTable
            If strDefRptFlag = "7" OrElse strDefRptFlag = "07" Then
                dt = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetSelectDT(intDefYear, 0, Nothing, strWhere, Nothing, pars)
            Else
                dt = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetSelectDT(intDefYear, 0, Nothing, strWhere, Nothing, pars)
            End If
            ' Kept as objSelectDT so the move buttons can rebuild the right-hand list on later
            ' postbacks without querying again.
            ViewState("objSelectDT") = dt
            With GridView2
                .DataSource = dt
                .DataBind()
            End With

        End With

    End Sub

    ''' <summary>
    ''' Fills GridView1 with candidate memos. It applies an optional substring match on the memo
    ''' text and excludes every key now shown in GridView2, so a memo does not appear in both grids.
    ''' The result replaces objUnSelectDT.
    ''' </summary>
    Protected Sub BtnList_Click(sender As Object, e As EventArgs) Handles BtnList.Click
        With Me

            Dim dt As DataTable
            Dim sqlWhere As String = ""
            Dim pars As New DBBaseTool.ParameterCollection
            If TBAcmMemo.Text.Trim <> "" Then
                sqlWhere &= " And memo like @parMemo "
                ' The wildcards go into the parameter value, not the SQL text, so the typed text
                ' is still passed only as a parameter.
                pars.Add(DBSQLTool.GetSqlParameter("@parMemo", "%" & TBAcmMemo.Text.Trim & "%", SqlDbType.VarChar))
            End If

            Dim strSelected As String = ""
            Dim intSel As Integer = 0
            For Each R As GridViewRow In GridView2.Rows
                If strSelected <> Nothing Then strSelected &= ","
                strSelected &= "@parSel" & intSel
                pars.Add(DBSQLTool.GetSqlParameter("@parSel" & intSel, ObjCtrlTool.GetCtrlVal(R, "LBdgMemoYear") & ":" & ObjCtrlTool.GetCtrlVal(R, "LBdgMemoNo"), SqlDbType.VarChar))
                intSel += 1
            Next
            ' Added only when GridView2 has rows, since an empty In () list is not valid SQL.
            If strSelected <> Nothing Then sqlWhere &= " And Not LTrim(memoYear) + ':' + LTrim(memoNo) In (" & strSelected & ")"

            If strDefRptFlag = "7" OrElse strDefRptFlag = "07" Then
                dt = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetSelectDT(intDefYear, 0, Nothing, sqlWhere, Nothing, pars)
            Else
                dt = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetSelectDT(intDefYear, 0, Nothing, sqlWhere, Nothing, pars)
            End If

            ViewState("objUnSelectDT") = dt

            With GridView1
                .DataSource = dt
                .DataBind()
            End With

        End With
    End Sub

    ''' <summary>
    ''' Registers a startup script that hands the result to the client function fnGetInfo and then
    ''' closes the window. JavaScriptStringEncode escapes quotes so the value stays inside the
    ''' script literal. The "close" key is registered at most once per page.
    ''' </summary>
    Private Sub CloseWindow(ByVal parMemoKeys As String)
        Dim page As System.Web.UI.Page = CType(System.Web.HttpContext.Current.Handler, System.Web.UI.Page)
        Dim cs As System.Web.UI.ClientScriptManager = page.ClientScript
        Dim cstext As String = " fnGetInfo('" & HttpUtility.JavaScriptStringEncode(parMemoKeys) & "');window.close();"
        Dim clientScriptType As Type = page.GetType()
        If Not cs.IsStartupScriptRegistered(clientScriptType, "close") Then
            cs.RegisterStartupScript(clientScriptType, "close", cstext, True)
        End If

    End Sub


    ''' <summary>
    ''' Binds whatever table it is given; callers also store that table in ViewState themselves.
    ''' </summary>
    Private Sub BindGrid1(ByVal parDT As DataTable)

        With GridView1
            .DataSource = parDT
            .DataBind()
        End With

    End Sub

    ''' <summary>
    ''' Reads the table from ViewState, so callers must store objSelectDT before calling it.
    ''' </summary>
    Private Sub BindGrid2()

        With GridView2
            .DataSource = ViewState("objSelectDT")
            .DataBind()
        End With

    End Sub
    ''' <summary>
    ''' Builds the return value from GridView2 in row order. Rows (112,5,A1) and (112,8,A2) give
    ''' "112:5,112:8│A1、A2", and an empty grid gives just "│".
    ''' </summary>
    Protected Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        With Me
            ' This local shadows the field of the same name.
            Dim strMemoKeys As String = ""
            Dim strMemoAliasNos As String = ""
            Dim ReturnStr As String = ""
            For Each R As GridViewRow In GridView2.Rows
                If strMemoKeys <> Nothing Then strMemoKeys &= ","
                strMemoKeys &= ObjCtrlTool.GetCtrlVal(R, "LBdgMemoYear") & ":" & ObjCtrlTool.GetCtrlVal(R, "LBdgMemoNo")
                If strMemoAliasNos <> Nothing Then strMemoAliasNos &= "、"
                strMemoAliasNos &= ObjCtrlTool.GetCtrlVal(R, "LBdgMemoAliasNo")
            Next

            ReturnStr = strMemoKeys & "│" & strMemoAliasNos

            ObjCtrlTool.SetCtrlVal("TBMemoKeys", ReturnStr)

            CloseWindow(ReturnStr)

        End With
    End Sub

    ''' <summary>
    ''' Moves every selected row back to the candidate list. A table missing from ViewState is
    ''' replaced by an empty table of the matching kind, so ImportRow has columns to copy into.
    ''' </summary>
    Protected Sub btnRemoveAll_Click(sender As Object, e As EventArgs) Handles btnRemoveAll.Click
        Dim dtUnSelected As DataTable = CType(ViewState("objUnSelectDT"), DataTable)
        Dim dtSelected As DataTable = CType(ViewState("objSelectDT"), DataTable)

        If strDefRptFlag = "7" OrElse strDefRptFlag = "07" Then
            If dtUnSelected Is Nothing Then
                dtUnSelected = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetEmptyDTByStringType
            End If
            If dtSelected Is Nothing Then
                dtSelected = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetEmptyDTByStringType
            End If
        Else
            If dtUnSelected Is Nothing Then
                dtUnSelected = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetEmptyDTByStringType
            End If
            If dtSelected Is Nothing Then
                dtSelected = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetEmptyDTByStringType
            End If
        End If

        ' ImportRow copies each row, so dtSelected can be cleared only after the loop.
        For Each dr As DataRow In dtSelected.Rows
            dtUnSelected.ImportRow(dr)
        Next

        dtSelected.Clear()

        ' Commits the imports and removals, so the tables stored back hold only current rows.
        dtUnSelected.AcceptChanges()
        dtSelected.AcceptChanges()

        ViewState("objUnSelectDT") = dtUnSelected
        ViewState("objSelectDT") = dtSelected

        Call BindGrid1(dtUnSelected)
        Call BindGrid2()

    End Sub

    ''' <summary>
    ''' For each checked row in GridView2, it finds the matching row in dtSelected by year and
    ''' number, copies it into dtUnSelected and deletes it from dtSelected. Checked rows with no
    ''' match are skipped.
    ''' </summary>
    Protected Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        Dim dtUnSelected As DataTable = CType(ViewState("objUnSelectDT"), DataTable)
        Dim dtSelected As DataTable = CType(ViewState("objSelectDT"), DataTable)

        If strDefRptFlag = "7" OrElse strDefRptFlag = "07" Then
            If dtUnSelected Is Nothing Then
                dtUnSelected = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetEmptyDTByStringType
            End If
            If dtSelected Is Nothing Then
                dtSelected = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetEmptyDTByStringType
            End If
        Else
            If dtUnSelected Is Nothing Then
                dtUnSelected = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetEmptyDTByStringType
            End If
            If dtSelected Is Nothing Then
                dtSelected = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetEmptyDTByStringType
            End If
        End If

        Dim Chk As CheckBox
        Dim strRowFilter As String = ""
        Dim strMemoYear As String = ""
        Dim strMemoNo As String = ""
        Dim dr As DataRow

        For Each R As GridViewRow In GridView2.Rows
            Chk = ObjCtrlTool.FindCtrl(R, "CBdgSelect")
            If Chk IsNot Nothing Then
                If Chk.Checked Then
                    strMemoYear = ObjCtrlTool.GetCtrlVal(R, "LBdgMemoYear")
                    strMemoNo = ObjCtrlTool.GetCtrlVal(R, "LBdgMemoNo")

                    ' Values go into the filter unquoted: year 112, number 5 gives "memoYear=112
                    ' And memoNo=5".
                    strRowFilter = "memoYear=" & strMemoYear & " And memoNo=" & strMemoNo
                    dtSelected.DefaultView.RowFilter = strRowFilter
                    If dtSelected.DefaultView.Count > 0 Then
                        ' ToTable copies the filtered view; its first row is the match. The
                        ' original is then deleted through the view.
                        dr = dtSelected.DefaultView.ToTable.Rows(0)
                        dtUnSelected.ImportRow(dr)
                        dtSelected.DefaultView(0).Delete()
                    End If
                End If
            End If
        Next

        ' Binding a DataTable shows its DefaultView, so without this reset the grids would show
        ' only the last filtered match.
        dtUnSelected.DefaultView.RowFilter = ""
        dtSelected.DefaultView.RowFilter = ""

        ' Drops the rows marked Deleted for good before the tables go back into ViewState.
        dtUnSelected.AcceptChanges()
        dtSelected.AcceptChanges()

        ViewState("objUnSelectDT") = dtUnSelected
        ViewState("objSelectDT") = dtSelected

        Call BindGrid1(dtUnSelected)
        Call BindGrid2()

    End Sub

    ''' <summary>
    ''' Moves every candidate row to the selected list. The loop runs backwards so each Remove does
    ''' not shift rows it has yet to visit. Three rows are taken as indexes 2, 1 and 0, so they
    ''' arrive in reverse order.
    ''' </summary>
    Protected Sub btnSelectAll_Click(sender As Object, e As EventArgs) Handles btnSelectAll.Click
        Dim dtUnSelected As DataTable = CType(ViewState("objUnSelectDT"), DataTable)
        Dim dtSelected As DataTable = CType(ViewState("objSelectDT"), DataTable)

        If strDefRptFlag = "7" OrElse strDefRptFlag = "07" Then
            If dtUnSelected Is Nothing Then
                dtUnSelected = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetEmptyDTByStringType
            End If
            If dtSelected Is Nothing Then
                dtSelected = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetEmptyDTByStringType
            End If
        Else
            If dtUnSelected Is Nothing Then
                dtUnSelected = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetEmptyDTByStringType
            End If
            If dtSelected Is Nothing Then
                dtSelected = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetEmptyDTByStringType
            End If
        End If


        Dim dr As DataRow
        For i As Integer = dtUnSelected.Rows.Count - 1 To 0 Step -1
            dr = dtUnSelected.Rows(i)
            dtSelected.ImportRow(dr)
            dtUnSelected.Rows.Remove(dr)
        Next

        dtUnSelected.AcceptChanges()
        dtSelected.AcceptChanges()

        ViewState("objUnSelectDT") = dtUnSelected
        ViewState("objSelectDT") = dtSelected

        Call BindGrid1(dtUnSelected)
        Call BindGrid2()

    End Sub

    ''' <summary>
    ''' Mirrors btnRemove_Click in the other direction: each checked row in GridView1 is moved from
    ''' dtUnSelected into dtSelected.
    ''' </summary>
    Protected Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        Dim dtUnSelected As DataTable = CType(ViewState("objUnSelectDT"), DataTable)
        Dim dtSelected As DataTable = CType(ViewState("objSelectDT"), DataTable)

        If strDefRptFlag = "7" OrElse strDefRptFlag = "07" Then
            If dtUnSelected Is Nothing Then
                dtUnSelected = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetEmptyDTByStringType
            End If
            If dtSelected Is Nothing Then
                dtSelected = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetEmptyDTByStringType
            End If
        Else
            If dtUnSelected Is Nothing Then
                dtUnSelected = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetEmptyDTByStringType
            End If
            If dtSelected Is Nothing Then
                dtSelected = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetEmptyDTByStringType
            End If
        End If

        Dim Chk As CheckBox
        Dim strRowFilter As String = ""
        Dim strMemoYear As String = ""
        Dim strMemoNo As String = ""
        Dim dr As DataRow

        For Each R As GridViewRow In GridView1.Rows
            Chk = ObjCtrlTool.FindCtrl(R, "CBdgSelect")
            If Chk IsNot Nothing Then
                If Chk.Checked Then
                    strMemoYear = ObjCtrlTool.GetCtrlVal(R, "LBdgMemoYear")
                    strMemoNo = ObjCtrlTool.GetCtrlVal(R, "LBdgMemoNo")

                    strRowFilter = "memoYear=" & strMemoYear & " And memoNo=" & strMemoNo
                    dtUnSelected.DefaultView.RowFilter = strRowFilter
                    If dtUnSelected.DefaultView.Count > 0 Then
                        dr = dtUnSelected.DefaultView.ToTable.Rows(0)
                        dtSelected.ImportRow(dr)
                        dtUnSelected.DefaultView(0).Delete()
                    End If
                End If
            End If
        Next

        dtUnSelected.DefaultView.RowFilter = ""
        dtSelected.DefaultView.RowFilter = ""

        dtUnSelected.AcceptChanges()
        dtSelected.AcceptChanges()

        ViewState("objUnSelectDT") = dtUnSelected
        ViewState("objSelectDT") = dtSelected

        Call BindGrid1(dtUnSelected)
        Call BindGrid2()

    End Sub
End Class
