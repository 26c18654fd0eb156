Option Strict Off
Option Explicit On

Imports System.Web.UI
Imports MyDBTools.DBBaseTool
Imports System.Web.UI.WebControls
Imports MyAutoDataCollection.CollectByAttributes
Imports MyWebTools


''' <summary>
''' Shows memo records for the session year in a paged, sortable grid, and lets the user add, edit,
''' delete and search them in the subsidy memo tables when the report flag is "07" and in the
''' entrust memo tables otherwise. Button and grid handlers record the current mode in
''' ViewState("strWorkStatus") and call BindGrid1Data, which only sets the grid's data source and
''' raises BindFlag. Page_PreRender then binds the grid once, picks a valid selected row and,
''' depending on the mode, loads that record into the form through SetUCData. Saving collects the
''' form controls into an empty table through GetCollectData, stamps the audit fields and hands the
''' table to AutoUpdateDataToDBSrv as an Insert, Modify or Delete. The query value mod=2 shows an
''' extra section and enables Edit and Delete for every row.
''' </summary>
Public Class FrmMemoData
    Inherits System.Web.UI.Page

    Private strDefTableName As String
    ''' <summary>
    ''' Two-character report flag, padded on the left with "0": "7" becomes "07", "12" stays "12",
    ''' and a missing value gives "0". The value "07" selects the subsidy tables, and every other
    ''' value selects the entrust tables.
    ''' </summary>
    Private strDefRptFlag As String
    Private objNVCParams As Collections.Specialized.NameValueCollection
    Private intDefYear As Integer
    ''' <summary>
    ''' Set by BindGrid1Data and cleared by Page_PreRender, so the grid is bound at most once, after
    ''' every Load and click handler has run.
    ''' </summary>
    Private BindFlag As Boolean '資料表是否要進行DataBind 的旗號
    ''' <summary>
    ''' Year and code of a newly added record. While the year is nonzero, PreRender moves to that
    ''' record and then resets the year to 0.
    ''' </summary>
    Private intAddRptYear As Integer
    Private strAddRptCode As String
    Private strDefUserName As String
    ''' <summary>
    ''' Public so the page markup can use it as an inline style. It is emptied only when mod=2.
    ''' </summary>
    Public strShowFlag1 As String = "display:none"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' The session is checked first, before the user name and year are read from it below.
        Call DB.LSBAct.DAT.BasicData.CheckSession(Me, Session("Default_UserName"), 1)

        ' CInt of a missing session value gives 0.
        intDefYear = CInt(Session("Default_Year"))
        strDefUserName = Session("Default_UserName")

        objNVCParams = CDCFun.GetPageParams()
        ' For example, rptflag=7 gives "07". The trailing & "" turns a missing parameter into an
        ' empty string before Right pads it.
        strDefRptFlag = Right("0" & objNVCParams("rptflag") & "", 2)
        strDefTableName = (objNVCParams("TableName") & "")

        ' & "" makes a missing parameter compare as an empty string. The same mod=2 test in
        ' ShowGridSelectData unlocks the Edit and Delete buttons.
        If objNVCParams("mod") & "" = "2" Then '調整寄託註  
            strShowFlag1 = ""
        Else
            strShowFlag1 = "display:none"
        End If

        ' Runs on the first request only. Control state set here is kept across postbacks.
        If Not IsPostBack Then
            If objNVCParams("ShowBtn") & "" = "y" Then
                ObjCtrlTool.SetCtrlVisible("btnReturn", True)
            Else
                ObjCtrlTool.SetCtrlVisible("btnReturn", False)
            End If


            ObjCtrlTool.SetCtrlVal("DDLRptName", strDefRptFlag)
            ' The report dropdown is fixed to the flag from the query string, so the flag cannot
            ' be changed on this page.
            ObjCtrlTool.SetCtrlEnabled("DDLRptName", False)

            ' The postback happens only if the user accepts both confirm dialogs. Returning false
            ' cancels the click in the browser.
            BtnDelete.Attributes.Add("onclick", "if(confirm('是否確定刪除本筆資料?')) return confirm('確定要永久刪除本筆資料?'); else return false;")
            BtnSearch.Attributes.Add("onclick", "fnCallSearchDialog();")

            ' This only queues the data. BtnSaveStatus puts the page in browse mode, and the real
            ' DataBind and row loading happen in PreRender.
            BindGrid1Data()
            BtnSaveStatus()
        End If
    End Sub

    ''' <summary>
    ''' Acts on the mode left by the click handlers. "search" rebinds and shows the first matching
    ''' row. Both "add" and "edit" keep the grid highlight but leave the form alone, so typed input
    ''' survives. Every other mode ("", "save", "cancel", "Delete", "Print") reloads the selected
    ''' row into the form, or clears the form when the grid is empty, and then resets the mode.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        '資料繫結放於 PreRender Event 是因為載入時另一個 Ascx 元件還未執行該元件的 Page_Load
        '收集必須先做繫結，才能取得要收集的控制項
        '因此先在PreRender 事件中將 DataGrid1 Bind，
        '再由各 AscxData 元件取得DataGrid 中必要資料作後續資料收集及顯示。

        If BindFlag Then
            ' A second handler that rebinds may call BindGrid1Data again later in the request. The
            ' flag reset means the next request starts unbound.
            DataGrid1.DataBind()
            BindFlag = False
        End If

        Select Case ViewState("strWorkStatus")
            Case "search"
                BindGrid1Data()
                ViewState("strWorkStatus") = ""
                DataGrid1.DataBind()

                ' Without rows, SelectedIndex cannot address an item, so the clamp and the "V"
                ' mark are skipped.
                If DataGrid1.Items.Count > 0 Then
                    CheckGrid1IndexValide()
                    DataGrid1.Items(DataGrid1.SelectedIndex).Cells(0).Text = "V"
                    ' The year comes from the label's text and the alias number from its ToolTip.
                    ' GetCurrentData then queries that record again and fills the form with it.
                    GetCurrentData(CInt(ObjCtrlTool.GetCtrlVal(DataGrid1.Items(DataGrid1.SelectedIndex), "LBdgMemoYear")), ObjCtrlTool.GetCtrlToolTip(DataGrid1.Items(DataGrid1.SelectedIndex), "LBdgMemoAliasNo"))
                End If

            Case Else
                If ViewState("strWorkStatus") <> "add" AndAlso ViewState("strWorkStatus") <> "edit" Then
                    If DataGrid1.Items.Count > 0 Then
                        CheckGrid1IndexValide()
                        DataGrid1.Items(DataGrid1.SelectedIndex).Cells(0).Text = "V"

                        ' The add path is taken only when an added record's year was recorded.
                        ' Otherwise the grid's own selection decides which record is shown.
                        If intAddRptYear <> 0 Then '執行新增後的資料處理
                            MoveToCurrentData(intAddRptYear, CInt(strAddRptCode))
                            intAddRptYear = 0
                        Else
                            GetCurrentData(CInt(ObjCtrlTool.GetCtrlVal(DataGrid1.Items(DataGrid1.SelectedIndex), "LBdgMemoYear")), ObjCtrlTool.GetCtrlToolTip(DataGrid1.Items(DataGrid1.SelectedIndex), "LBdgMemoAliasNo"))
                        End If
                    Else
                        '因為 PreRender 會在 Page_Load 之後執行，原則上，只要 Page_Load 已執行 BtnSaveStatus，這裡就不必再執行。
                        TxtClear()
                    End If
                    ' The mode is cleared so that the next postback starts in browse mode.
                    ViewState("strWorkStatus") = ""
                Else
                    ' In add or edit mode only the highlight is refreshed. Reloading the row here
                    ' would overwrite what the user is typing.
                    If DataGrid1.Items.Count > 0 Then
                        CheckGrid1IndexValide()
                        DataGrid1.Items(DataGrid1.SelectedIndex).Cells(0).Text = "V"
                    End If
                End If
        End Select

        If ViewState("strWorkStatus") <> "add" AndAlso ViewState("strWorkStatus") <> "edit" Then
            CheckBtnFun()
        End If
    End Sub


    ''' <summary>
    ''' Clamps SelectedIndex into 0 to Count-1. For example, a page with three rows and index 2
    ''' selected keeps two rows after a delete, so the index becomes 1. An index of -1, left by
    ''' ClearGrid1Index, becomes 0, which selects the first row.
    ''' </summary>
    Private Sub CheckGrid1IndexValide()
        '檢查刪除後，DataGrid的Index是否還正確，若無資料時為-1，若最後一筆資料被被刪除，則Index = Count-1
        If DataGrid1.SelectedIndex > DataGrid1.Items.Count - 1 Then
            DataGrid1.SelectedIndex = DataGrid1.Items.Count - 1
        ElseIf DataGrid1.SelectedIndex < 0 Then
            DataGrid1.SelectedIndex = 0
        End If
    End Sub

    Private Sub CheckBtnFun()

    End Sub

    ''' <summary>
    ''' Fetches rows through LoadGrid1Data and shows only the first one. An empty result leaves the
    ''' form unchanged. The table is disposed after its row has been copied into the controls.
    ''' </summary>
    Private Sub GetCurrentData(Optional ByVal parRptYear As Integer = Nothing, Optional ByVal parRptCode As String = Nothing, Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing, Optional ByRef parSqlCm As SqlClient.SqlCommand = Nothing, Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlClient.SqlTransaction = Nothing)
        Dim Tmp_DT As DataTable

        Tmp_DT = LoadGrid1Data(parRptYear, parRptCode, parSelectTxt, parWhereTxt, parOrderTxt, parSqlCm, parSqlCn, parSqlTrans)

        With Tmp_DT
            If .Rows.Count > 0 Then
                ShowGridSelectData(.Rows(0))
            End If
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Loads the whole filtered and sorted list, then scans it for the row whose memoYear and
    ''' memoNo match. The row's position becomes a page and a row within that page, and the grid is
    ''' bound at once rather than deferred to PreRender. Rows with a year or number of 0 or less are
    ''' never matched.
    ''' </summary>
    Private Sub MoveToCurrentData(Optional ByVal parMemoYear As Integer = Nothing, Optional ByVal parMemoNo As Integer = Nothing, Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing, Optional ByRef parSqlCm As SqlClient.SqlCommand = Nothing, Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlClient.SqlTransaction = Nothing)
        '該Sub採全部資料集取得後逐一檢查尋找，因此效率遠不如單筆資料取得，應該再另行改善。


        Dim Tmp_DT As DataTable
        Dim x As Integer

        Tmp_DT = LoadGrid1Data(0, 0, parSelectTxt, parWhereTxt, parOrderTxt, parSqlCm, parSqlCn, parSqlTrans)

        With Tmp_DT
            If .Rows.Count > 0 Then
                For x = 0 To .Rows.Count - 1
                    ' Option Strict Off makes these comparisons late-bound on the column values.
                    ' And evaluates both sides.
                    If .Rows(x)("memoYear") > 0 And .Rows(x)("memoNo") > 0 Then
                        If .Rows(x)("memoYear") = parMemoYear And .Rows(x)("memoNo") = parMemoNo Then
                            DataGrid1.DataSource = Tmp_DT
                            ' For example, with PageSize 10 a match at x=23 selects row 3 on page
                            ' index 2.
                            DataGrid1.SelectedIndex = x Mod DataGrid1.PageSize
                            DataGrid1.CurrentPageIndex = x \ DataGrid1.PageSize
                            DataGrid1.DataBind()
                            ShowGridSelectData(.Rows(x))
                            Exit For
                        End If
                    End If

                    ' This is reached only when the last row did not match, because a match leaves
                    ' the loop first. An empty table shows no message.
                    If x = .Rows.Count - 1 Then
                        ToolsFun.WebMsgFun.Show("找不到該筆資料。")
                    End If
                Next x
            End If
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Fills the form from the row, then sets edit and delete rights. With mod=2 both are always
    ''' allowed. Otherwise each needs its own flag column to be "1" and the row's creator to equal
    ''' the session user.
    ''' </summary>
    Private Sub ShowGridSelectData(ByVal parRow As DataRow)
        SetUCData(parRow)
        '控制刪除 / 尋改按鈕
        If objNVCParams("mod") & "" = "2" Then '調整寄託註  
            BtnDelete.Enabled = True
        ElseIf parRow("memoDelFlag").ToString = "1" AndAlso parRow("memoCreateUser").ToString = strDefUserName Then
            BtnDelete.Enabled = True
        Else
            BtnDelete.Enabled = False
        End If
        If objNVCParams("mod") & "" = "2" Then '調整寄託註  
            BtnEdit.Enabled = True
        ElseIf parRow("memoEditFlag").ToString = "1" AndAlso parRow("memoCreateUser").ToString = strDefUserName Then
            BtnEdit.Enabled = True
        Else
            BtnEdit.Enabled = False
        End If
    End Sub

    Private Sub ShowGridSelectData(ByRef parDT As DataTable)
        SetUCData(parDT)
    End Sub


    ''' <summary>
    ''' A Nothing table is replaced by the result of GetEmptyDT. Because the parameter is ByRef, the
    ''' caller's variable also receives the replacement. A table with no rows clears the form;
    ''' otherwise only the first row is mapped onto the controls.
    ''' </summary>
    Public Sub SetUCData(ByRef parDT As DataTable)
        If parDT Is Nothing Then
            parDT = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetEmptyDT()
        End If
        If parDT.Rows.Count = 0 Then
            TxtClear()
        Else
            SingleData.SetDataToCtrl(Me, parDT.Rows(0))
        End If
    End Sub

    Public Sub SetUCData(ByRef parRow As DataRow)
        If parRow Is Nothing Then
            TxtClear()
        Else
            SingleData.SetDataToCtrl(Me, parRow)
        End If
    End Sub

    ''' <summary>
    ''' Puts the page in input mode, where only Save and Cancel are usable and the memo text is
    ''' editable. It records the grid position so that SelectedIndexChanged can restore it.
    ''' </summary>
    Private Sub BtnAddStatus()
        BtnAdd.Enabled = False
        BtnEdit.Enabled = False
        BtnDelete.Enabled = False
        BtnSave.Enabled = True
        BtnCancel.Enabled = True
        BtnSearch.Enabled = False
        BtnPrint.Enabled = False

        DDLRptName.Enabled = False
        ctl_Memo.Enabled = True

        GetCurrentIndex()
    End Sub

    ''' <summary>
    ''' The opposite of BtnAddStatus. Edit and Delete are enabled here, but PreRender may disable
    ''' them again for the selected row through ShowGridSelectData.
    ''' </summary>
    Private Sub BtnSaveStatus()
        BtnAdd.Enabled = True
        BtnEdit.Enabled = True
        BtnDelete.Enabled = True
        BtnSave.Enabled = False
        BtnCancel.Enabled = False
        BtnSearch.Enabled = True
        BtnPrint.Enabled = True

        DDLRptName.Enabled = False
        ctl_Memo.Enabled = False
    End Sub

    ''' <summary>
    ''' With parReSetFlag the form is prepared for a new record: the year is set to the session
    ''' year, the next number comes from GetDbTableYearInc for the table that matches the flag, and
    ''' sharing is checked. Without it every field is blanked. The alias and the memo text are
    ''' cleared in both cases.
    ''' </summary>
    Private Sub TxtClear(Optional ByVal parReSetFlag As Boolean = False)
        If parReSetFlag Then
            If strDefRptFlag = "07" Then
                ctl_MemoNo.Text = ToolsFun.MsDbFun.GetDbTableYearInc("ficSubsidyMemo", "memoYear", intDefYear, "memoNo", 1, False)
            Else
                ctl_MemoNo.Text = ToolsFun.MsDbFun.GetDbTableYearInc("ficEntrustMemo", "memoYear", intDefYear, "memoNo", 1, False)
            End If
            ctl_MemoYear.Text = intDefYear
            ctl_memoShareFlag.Checked = True
            ctl_memoEditFlag.Checked = False
            ctl_memoDelFlag.Checked = False
        Else
            ctl_MemoYear.Text = ""
            ctl_MemoNo.Text = ""
            ctl_memoShareFlag.Checked = False
            ctl_memoEditFlag.Checked = False
            ctl_memoDelFlag.Checked = False
        End If
        ctl_MemoAlisaNo.Text = ""
        ctl_Memo.Text = ""


    End Sub

    ''' <summary>
    ''' The mode must be "add" before DisableGrid1LinkBtn runs, because that method reads the mode
    ''' to decide the state of the row links.
    ''' </summary>
    Private Sub BtnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAdd.Click
        ViewState("strWorkStatus") = "add"
        TxtClear(True)
        GetCurrentIndex()
        DisableGrid1LinkBtn()
        BtnAddStatus()
    End Sub

    ''' <summary>
    ''' DisableGrid1LinkBtn runs before the mode becomes "edit", so it acts on the previous mode.
    ''' Editing needs a selected row inside the current page.
    ''' </summary>
    Private Sub BtnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnEdit.Click
        DisableGrid1LinkBtn()
        If DataGrid1.Items.Count > 0 Then
            If DataGrid1.SelectedIndex < 0 Or DataGrid1.SelectedIndex > DataGrid1.Items.Count - 1 Then
                ToolsFun.WebMsgFun.Show("請點選一筆資料。")
                Exit Sub
            End If
            ViewState("strWorkStatus") = "edit"
            BtnAddStatus()

        Else
            ToolsFun.WebMsgFun.Show("請點選一筆資料。")
        End If
    End Sub

    ''' <summary>
    ''' "cancel" falls into PreRender's Case Else, which reloads the selected row and discards the
    ''' typed changes.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ViewState("strWorkStatus") = "cancel"
        DisableGrid1LinkBtn()
        BindGrid1Data()
        BtnSaveStatus()
    End Sub

    ''' <summary>
    ''' CheckAllInputData returns "OK" or a message to show. The mode that was set by Add or Edit
    ''' decides between insert and update. "save" then makes PreRender reload the selected row.
    ''' </summary>
    Private Sub BtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        DisableGrid1LinkBtn()
        Dim StrCheckResult As String = CheckAllInputData()

        If StrCheckResult = "OK" Then
            If ViewState("strWorkStatus") = "edit" Then '執行更新動作
                UpdateEditData()
            ElseIf ViewState("strWorkStatus") = "add" Then '執行新增動作
                UpdateAddData()
            End If

            ViewState("strWorkStatus") = "save"

            BindGrid1Data()
            BtnSaveStatus()
        Else
            ToolsFun.WebMsgFun.Show(StrCheckResult)
        End If
    End Sub

    ''' <summary>
    ''' UpdateDeleteData identifies the record from the values in the form controls, not from the
    ''' grid. If the page held only one row and is not the first page, the grid steps back one page.
    ''' For example, with 21 rows and PageSize 10, deleting the only row on page index 2 leaves
    ''' index 2 empty, so the grid moves to page index 1.
    ''' </summary>
    Private Sub BtnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnDelete.Click

        If DataGrid1.Items.Count > 0 Then
            ViewState("strWorkStatus") = "Delete"
            UpdateDeleteData()

            If DataGrid1.CurrentPageIndex <> 0 And DataGrid1.Items.Count = 1 Then
                DataGrid1.CurrentPageIndex -= 1
            End If
            BindGrid1Data()
            ' An empty mode sends PreRender to Case Else, which clamps the selection and shows the
            ' record now selected.
            ViewState("strWorkStatus") = ""
        Else
            ToolsFun.WebMsgFun.Show("無資料可刪除。")
        End If
    End Sub

    ''' <summary>
    ''' ClearGrid1Index sets the selection to -1. PreRender's "search" branch then clamps it to 0,
    ''' which selects the first row of page 0.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSearch.Click
        ViewState("strWorkStatus") = "search"
        ClearGrid1Index()
    End Sub

    Private Sub BtnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        ' PreRender handles "Print" like any other non-input mode: it reloads the selected row and
        ' clears the mode.
        ViewState("strWorkStatus") = "Print"
    End Sub

    ''' <summary>
    ''' Always uses the session year. It takes the filter and sort text from TBFindSql and
    ''' TBOrderTxt after passing them through XSSHtmlEncodeV1. It only sets the data source; the
    ''' DataBind call happens in PreRender.
    ''' </summary>
    Private Sub BindGrid1Data(Optional ByVal parMemoYear As Integer = Nothing, Optional ByVal parMemoNo As Integer = Nothing, Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing, Optional ByRef parSqlCm As SqlClient.SqlCommand = Nothing, Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlClient.SqlTransaction = Nothing)
        DataGrid1.DataSource = LoadGrid1Data(intDefYear, parMemoNo, parSelectTxt, InformationSecurityDefense.Defense_XSS.XSSHtmlEncodeV1(TBFindSql.Value, 0), InformationSecurityDefense.Defense_XSS.XSSHtmlEncodeV1(TBOrderTxt.Value, 0))
        BindFlag = True
    End Sub

    Private Function LoadGrid1Data(Optional ByVal parMemoYear As Integer = Nothing, Optional ByVal parMemoNo As Integer = Nothing, Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing, Optional ByRef parSqlCm As SqlClient.SqlCommand = Nothing, Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlClient.SqlTransaction = Nothing) As DataTable
        '排序只接受 DataGrid1 欄位的排序運算式加 ASC/DESC；尋找內容以參數傳入
        If Not DataGrid1.Columns.Cast(Of DataGridColumn).Any(Function(c) c.SortExpression <> "" AndAlso (parOrderTxt = c.SortExpression & " ASC" OrElse parOrderTxt = c.SortExpression & " DESC")) Then parOrderTxt = ""
        Dim pars As New MyDBTools.DBBaseTool.ParameterCollection
        ' The search text goes into the @parFindMemo parameter wrapped in "%" for a substring
        ' LIKE; for example "abc" becomes "%abc%". Only the fixed clause text is appended to the
        ' query.
        If parWhereTxt & "" <> "" Then
            pars.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parFindMemo", "%" & parWhereTxt & "%", SqlDbType.NVarChar))
            parWhereTxt = " And memo Like @parFindMemo "
        End If
        If (parOrderTxt & "" = "") Then
            parOrderTxt = " memoNo Desc " '預設為以登記編號進行遞減排序
        End If
        ' Both tables are queried with the session year, the same filter and the same order.
        If strDefRptFlag = "07" Then
            Return DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetSelectDT(intDefYear, parMemoNo, parSelectTxt, parWhereTxt, parOrderTxt, pars, parSqlCm, parSqlCn, parSqlTrans)
        Else
            Return DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetSelectDT(intDefYear, parMemoNo, parSelectTxt, parWhereTxt, parOrderTxt, pars, parSqlCm, parSqlCn, parSqlTrans)
        End If


    End Function

    Private Sub DataGrid1_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid1.ItemCreated
        If e.Item.ItemType = ListItemType.Pager Then
            ' The pager row's first cell is stretched across five columns.
            CType(e.Item.Controls(0), TableCell).Attributes.Add("colspan", 5)
        End If
    End Sub

    Protected Sub DataGrid1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles DataGrid1.ItemDataBound
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Then
        End If
    End Sub

    Protected Sub DataGrid1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DataGrid1.SelectedIndexChanged
        '由於 Gridview 的Bind Data 只在 PreRender 執行，若於 PreRender 前再做變更(例如：SelectedIndexChanged)，要注意於該TextChanged 所關連的事件中所執行的內容必須完全與 PreRender 的內容相同。

        If ViewState("strWorkStatus") = "add" OrElse ViewState("strWorkStatus") = "edit" OrElse ViewState("strWorkStatus") = "search" Then
            DataGrid1.SelectedIndex = ViewState("intRecNo")
        End If
    End Sub

    Protected Sub DataGrid1_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles DataGrid1.PageIndexChanged
        '若直接使用預設事件，要注意一個問題，即換頁時，SelectedIndex並不會改變，
        '因此當執行完 DataGrid1.CurrentPageIndex = e.NewPageIndex 後，原有的作法，
        'DataGrid1.SelectedIndex = e.NewPageIndex * DataGrid1.PageSize 必須改寫，否則會以目前所選定的列數為新頁的資料列數，而造成換頁後以該選定的列數，
        '對新頁的資料集設定為 Slected，而產生不必要的錯誤，同時也影響後續針對該資料列數
        '所做的相關動作如單一細單資料呼叫，這就是為什麼在換頁時，主檔資料雖無改變，但
        '其細部資料卻是會改變的主因。
        If ViewState("strWorkStatus") <> "add" AndAlso ViewState("strWorkStatus") <> "edit" AndAlso ViewState("strWorkStatus") <> "search" Then
            DataGrid1.CurrentPageIndex = e.NewPageIndex
            BindGrid1Data()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the sort direction when the clicked column appears in the current order, and
    ''' otherwise sorts ascending. For example, "memoNo ASC" becomes "memoNo DESC" with ▼, a second
    ''' click returns to ASC with ▲, and a click on another column gives ASC. The arrows are removed
    ''' from every header before the clicked column gets its own.
    ''' </summary>
    Private Sub DataGrid1_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles DataGrid1.SortCommand
        Dim iIndex As Integer
        Dim parOrderTxt As String
        Dim strSymbol As String
        If TBOrderTxt.Value = "" Then
            parOrderTxt = e.SortExpression & " ASC"
            strSymbol = "▲"
        ElseIf TBOrderTxt.Value.IndexOf(e.SortExpression) >= 0 Then
            If TBOrderTxt.Value.IndexOf("ASC") > 0 Then
                parOrderTxt = e.SortExpression & " DESC"
                strSymbol = "▼"
            Else
                parOrderTxt = e.SortExpression & " ASC"
                strSymbol = "▲"
            End If
        Else
            parOrderTxt = e.SortExpression & " ASC"
            strSymbol = "▲"
        End If

        For iIndex = 0 To DataGrid1.Columns.Count - 1
            DataGrid1.Columns(iIndex).HeaderText = Replace(DataGrid1.Columns(iIndex).HeaderText, "▼", "")
            DataGrid1.Columns(iIndex).HeaderText = Replace(DataGrid1.Columns(iIndex).HeaderText, "▲", "")
            If DataGrid1.Columns(iIndex).SortExpression = e.SortExpression Then
                DataGrid1.Columns(iIndex).HeaderText = DataGrid1.Columns(iIndex).HeaderText & strSymbol
            End If
        Next

        ' Storing the order in TBOrderTxt keeps it for later rebinds from paging, saving or
        ' deleting.
        TBOrderTxt.Value = parOrderTxt
        BindGrid1Data()
    End Sub

    ''' <summary>
    ''' The saved row index is what DataGrid1_SelectedIndexChanged restores while the page is in
    ''' input or search mode.
    ''' </summary>
    Private Sub GetCurrentIndex()
        ViewState("intPageNo") = DataGrid1.CurrentPageIndex
        ViewState("intRecNo") = DataGrid1.SelectedIndex
    End Sub

    ''' <summary>
    ''' Page 0 with no selection. In search mode, PreRender then selects the first row.
    ''' </summary>
    Private Sub ClearGrid1Index()
        DataGrid1.CurrentPageIndex = 0
        DataGrid1.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Touches only the rows of the current page. It requires the first cell of each row to hold a
    ''' LinkButton as its first control; otherwise CType throws. The links are enabled in add, edit
    ''' and search modes and disabled in every other mode.
    ''' </summary>
    Private Sub DisableGrid1LinkBtn()
        Dim I As Integer
        With DataGrid1
            For I = 0 To .Items.Count - 1
                If ViewState("strWorkStatus") = "add" OrElse ViewState("strWorkStatus") = "edit" OrElse ViewState("strWorkStatus") = "search" Then
                    CType(.Items(I).Cells(0).Controls(0), LinkButton).Enabled = True
                Else
                    CType(.Items(I).Cells(0).Controls(0), LinkButton).Enabled = False
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Starts from the empty table of the flag's memo table and lets SingleData.CollectData fill it
    ''' from this page's controls. The update methods then change the rows before sending them.
    ''' </summary>
    Public Function GetCollectData() As DataTable
        '自動收集元件內需要資料的控制項

        Dim dtMain As DataTable
        If strDefRptFlag = "7" OrElse strDefRptFlag = "07" Then
            dtMain = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetEmptyDT()
        Else
            dtMain = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetEmptyDT()
        End If

        SingleData.CollectData(Me, dtMain)
        Return dtMain
    End Function

    ''' <summary>
    ''' Fills the table supplied by the caller instead of creating one, and returns the same table.
    ''' </summary>
    Public Function GetCollectData(ByRef parEmptyDT As DataTable) As DataTable
        '自動收集元件內需要資料的控制項

        SingleData.CollectData(Me, parEmptyDT)
        Return parEmptyDT
    End Function

    ''' <summary>
    ''' StrBadInput starts as Nothing, which VB compares as equal to "", so the result is "OK".
    ''' BtnSave_Click shows any other returned string as an error.
    ''' </summary>
    Private Function CheckAllInputData()
        Dim StrBadInput As String

        '由於日期欄位已使用 My_DatePick 元件進行日期欄位的格式化，不再需要於此檢查。

        If StrBadInput = "" Then StrBadInput = "OK"
        Return StrBadInput
    End Function

    ''' <summary>
    ''' Errors are caught and shown, so BtnDelete_Click still goes on to adjust the page and rebind.
    ''' </summary>
    Private Sub UpdateDeleteData()
        Try
            Dim dtMain As DataTable = GetCollectData()
            If strDefRptFlag = "07" Then
                DB.BeltaLor.DAT.DAL.ficSubsidyMemo.AutoUpdateDataToDBSrv(dtMain, MyAutoUpdateDBData.EnumClass.SqlDMLType.Delete)
            Else
                DB.BeltaLor.DAT.DAL.ficEntrustMemo.AutoUpdateDataToDBSrv(dtMain, MyAutoUpdateDBData.EnumClass.SqlDMLType.Delete)
            End If

            MyWebTools.WebMsgBox.Show("資料刪除成功。")
        Catch ex As Exception
            MyWebTools.WebMsgBox.Show("資料刪除失敗。" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stamps the modifier and the time as a "yyyy/MM/dd HH:mm:ss" string. It also resets sharing
    ''' to "1" and the edit and delete flags to "0". As a result, after an edit, ShowGridSelectData
    ''' enables those buttons only when mod=2.
    ''' </summary>
    Private Sub UpdateEditData()
        Dim dtMain As DataTable
        Try
            dtMain = GetCollectData()

            For Each oRow As DataRow In dtMain.Rows
                oRow("memoModifyUser") = strDefUserName
                oRow("memoModifyDTime") = Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss")
                oRow("memoShareFlag") = "1"
                oRow("memoDelFlag") = "0"
                oRow("memoEditFlag") = "0"
            Next
            If strDefRptFlag = "07" Then
                DB.BeltaLor.DAT.DAL.ficSubsidyMemo.AutoUpdateDataToDBSrv(dtMain, MyAutoUpdateDBData.EnumClass.SqlDMLType.Modify)
            Else
                DB.BeltaLor.DAT.DAL.ficEntrustMemo.AutoUpdateDataToDBSrv(dtMain, MyAutoUpdateDBData.EnumClass.SqlDMLType.Modify)
            End If

            MyWebTools.WebMsgBox.Show("更新成功!")
        Catch ex As Exception
            MyWebTools.WebMsgBox.Show(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' The creation and modification stamps receive the same time string. New records start shared,
    ''' with the edit and delete flags set to "0".
    ''' </summary>
    Private Sub UpdateAddData()
        Dim dtMain As DataTable
        Try
            dtMain = GetCollectData()

            For Each oRow As DataRow In dtMain.Rows
                oRow("memoCreateUser") = strDefUserName
                oRow("memoCreateDTime") = Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss")
                oRow("memoModifyUser") = strDefUserName
                oRow("memoModifyDTime") = oRow("memoCreateDTime")
                oRow("memoShareFlag") = "1"
                oRow("memoDelFlag") = "0"
                oRow("memoEditFlag") = "0"
            Next

            If strDefRptFlag = "07" Then
                DB.BeltaLor.DAT.DAL.ficSubsidyMemo.AutoUpdateDataToDBSrv(dtMain, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert)
            Else
                DB.BeltaLor.DAT.DAL.ficEntrustMemo.AutoUpdateDataToDBSrv(dtMain, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert)
            End If

            MyWebTools.WebMsgBox.Show("更新成功!")
        Catch ex As Exception
            MyWebTools.WebMsgBox.Show(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Jumps to a record by alias number. "註" is removed and Val reads the leading number, so "註12"
    ''' gives 12 and text that is not numeric gives 0. The matching memoNo is looked up, and
    ''' MoveToCurrentData then finds its page and row. When no record matches, intNo stays 0, no row
    ''' can match, and the not-found message is shown.
    ''' </summary>
    Protected Sub TBSearchSql_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TBSearchSql.TextChanged
        If TBSearchSql.Text <> "" Then
            Dim intNo As Integer = 0
            Dim Tmp_DT As DataTable
            If strDefRptFlag = "07" Then
                Tmp_DT = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetSelectDT(intDefYear, 0, , " And memoAliasNo=" & Val(TBSearchSql.Text.Replace("註", "") & ""), )
            Else
                Tmp_DT = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetSelectDT(intDefYear, 0, , " And memoAliasNo=" & Val(TBSearchSql.Text.Replace("註", "") & ""), )
            End If
            If Tmp_DT.Rows.Count > 0 Then
                intNo = Val(Tmp_DT.Rows(0)("memoNo") & "")
            End If

            ' Uses the same filter and order as the grid, so the computed page and row match what
            ' the grid displays.
            MoveToCurrentData(intDefYear, intNo, , TBFindSql.Value, TBOrderTxt.Value)
        End If
        ' The box is reset to its placeholder text after every change, including an empty one.
        TBSearchSql.Text = "尋找編號"
    End Sub

    Protected Sub btnReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReturn.Click
        ' Returns only the last character of the flag, so "07" is passed back as "7".
        Response.Redirect("FrmMemoPicker.aspx?rptflag=" & Right(DDLRptName.SelectedValue, 1))
    End Sub
End Class
