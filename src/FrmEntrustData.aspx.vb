Imports MyDBTools.DBBaseTool.ConnectionTool
Imports MyDBTools.DBBaseTool.CommandTool
Imports MyDBTools.DBBaseTool.TransactionTool
Imports MyDBTools.DBBaseTool.ParameterCollection

Imports MyDBTools.DBSQLTool

Imports ToolsFun.StrFun
Imports ToolsFun.FileFun
Imports ToolsFun.NumFun
Imports ToolsFun.WebDateFun

Imports MyWebTools
Imports MyWebTools.UrlTool
Imports MyWebTools.ObjCtrlTool
Imports MyWebTools.ConfigTool

Imports MyWebTools.WebMsgBox

Imports DB.BeltaLor

Partial Public Class FrmEntrustData
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Edits one set of contract-related settings (amount, contract dates, yes/no choices, remark,
    ''' attachments and picked memo keys) linked to the accounting entry named by the URL
    ''' parameters, and records an accounting approval flag for it. On first load, GetDataTable
    ''' reads the linked row and SetData copies it into the controls. On save, DataCollection,
    ''' RelActEntrustDtlCollection and RelEntrustMemoCollection turn the controls back into three
    ''' one-table DataTables, which CheckInputData validates and BtnSave_Click writes in one
    ''' transaction before AccPass records the approval. The TBPrjCaseNo box carries the case number
    ''' shared by all three collectors, and the CBAccPass tooltip carries the approval date and user
    ''' between requests. BtnAddStatus and BtnSaveStatus switch the form between edit and view mode,
    ''' and BatchUpateData copies the form's settings to every entry returned for the same
    ''' acmWordNum.
    ''' </summary>
    Dim intDefPrjYear As Integer
    ''' <summary>
    ''' Query parameters, re-read on every request in Page_Load; "mod" = "2" switches the page into
    ''' the mode where the approval box can be changed and payee and memo can be edited, and
    ''' acmWordNum, acmNo1, acpPayNo, acmPayName and acmmemo feed the header, defaults and batch
    ''' lookups.
    ''' </summary>
    Dim objNVCParams As Specialized.NameValueCollection
    Dim objGetParams As GetUrlParams
    Dim strDefLoginUserName As String
    Dim strDefWorkDepCode As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' User name, project year and work unit come from session values on every request, so
        ' every key built below (year:case) uses the session's default year, not a year taken from
        ' the URL.
        strDefLoginUserName = Session("Login_UserName")
        intDefPrjYear = Session("Default_Year")
        strDefWorkDepCode = Session("Default_WorkUnitNo")

        objNVCParams = CDCFun.GetPageParams()
        If Not IsPostBack = True Then
            Table2.Visible = False
            ' Each confirm script asks twice; the button posts back only if both dialogs are
            ' accepted, and returning false from the first cancels the click.
            BtnDelete.Attributes.Add("onclick", "if(confirm('是否確定刪除本筆資料的設定?')) return confirm('確定要永久刪除本筆資料的設定?'); else return false;")
            btnSetAcmWordNumPayName.Attributes.Add("onclick", "if(confirm('是否確定將本畫面資料套用同動支編號且同廠商名稱??')) return confirm('是否確定將本畫面資料套用同動支編號且同廠商名稱?'); else return false;")
            btnSetAcmWordNum.Attributes.Add("onclick", "if(confirm('是否確定將本畫面資料套用同動支編號?')) return confirm('是否確定將本畫面資料套用同動支編號?'); else return false;")
            ' Header label built as acmWordNum-acmNo1-acpPayNo; Val turns a missing or non-numeric
            ' part into 0, so acmWordNum "A12" with acmNo1 "3" and no acpPayNo shows "A12-3-0".
            LBAcmWordNum.Text = HttpUtility.HtmlEncode(objNVCParams("acmWordNum") & "") & "-" & Val(objNVCParams("acmNo1") & "") & "-" & Val(objNVCParams("acpPayNo") & "")
            ' Data must be loaded before BtnSaveStatus so the form opens in read-only view mode
            ' holding the stored values.
            LoadData()
            BtnSaveStatus()
        End If
    End Sub


    ''' <summary>
    ''' Runs after any click handler, so the button states set here reflect the mode and approval
    ''' state left by that handler.
    ''' </summary>
    Private Sub FrmEntrustData_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The approval checkbox value is read as the string "True"; anything else counts as not
        ' approved.
        Dim strAccPass As String = IIf(GetCtrlVal("CBAccPass") = "True", "1", "0")
        ' Outside mod 2, an approved record is locked by disabling add, edit and delete; in mod 2
        ' the buttons stay as the mode methods left them.
        If objNVCParams("mod") & "" <> "2" AndAlso strAccPass = "1" Then
            BtnAdd.Enabled = False
            BtnEdit.Enabled = False : BtnDelete.Enabled = False
            LBMsg.Text = "本筆資料已被會計審核，無法異動。"
        Else
            LBMsg.Text = ""
        End If

        ' A zero or empty case number means no settings row exists yet, so the shared-settings
        ' warning and batch buttons do not apply.
        Dim intPrjCaseNo As Integer = Val(GetCtrlVal("TBPrjCaseNo"))
        If intPrjCaseNo > 0 Then
            ' Counts relation rows pointing to this "year:case" key; more than one means other
            ' entries share the same settings row, so editing here changes them too.
            Dim intRelCaseNoCount As Integer = CDCFun.GetActPrjDataInRelTable("RelActEntrustDtl", intDefPrjYear & ":" & intPrjCaseNo)
            If intRelCaseNoCount > 1 Then LBGrpSetMsg.Text = "本筆資料設定內容有其他核銷資料套用，如果修改本資料，其他資料內容也會同時異動。<BR>如果要修改且不影響其他設定內容，請先刪除後再進行修改。"
            ' Batch-apply buttons work only in view mode (Save disabled), because BatchUpateData
            ' reads the values currently shown in the controls.
            If BtnSave.Enabled = False Then
                btnSetAcmWordNum.Enabled = True
                btnSetAcmWordNumPayName.Enabled = True
            Else
                btnSetAcmWordNum.Enabled = False
                btnSetAcmWordNumPayName.Enabled = False
            End If
        Else
            btnSetAcmWordNumPayName.Enabled = False
            btnSetAcmWordNum.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Fills the controls from the database, then falls back to the payee and memo passed in the
    ''' URL when the stored values are empty.
    ''' </summary>
    Private Sub LoadData()
        Dim dt As DataTable = GetDataTable()
        SetData(dt)
        With TBPayName
            ' A pink background marks a value prefilled from the URL rather than loaded from a
            ' stored row; the URL value is URL-decoded as UTF-8.
            If .Text = "" Then
                .BackColor = Drawing.Color.LightPink
                .Text = System.Web.HttpUtility.UrlDecode(objNVCParams("acmPayName") & "", System.Text.Encoding.UTF8)
            End If
        End With

        With TBacmMemo
            If .Text = "" Then
                .BackColor = Drawing.Color.LightPink
                .Text = System.Web.HttpUtility.UrlDecode(objNVCParams("acmmemo") & "", System.Text.Encoding.UTF8)
            End If
        End With
    End Sub


    ''' <summary>
    ''' Reads the relation rows for this entry using only the act key string that GetActKeys builds
    ''' from the URL parameters; SetData uses just the first row.
    ''' </summary>
    Private Function GetDataTable() As DataTable
        Dim CmSql As SqlClient.SqlCommand = Nothing
        Dim CnSql As SqlClient.SqlConnection = Nothing
        Dim TransSQL As SqlClient.SqlTransaction = Nothing
        Dim strActKeys As String = DB.BeltaLor.DAT.BeltaLor.GetActKeys(objNVCParams)
        GetDataTable = DB.BeltaLor.DAT.DAL.RelActEntrustDtl.GetSelectDT(strActKeys, Nothing, Nothing, Nothing, Nothing, CmSql, CnSql, TransSQL)
    End Function

    ''' <summary>
    ''' Builds a one-row ficEntrustData table from the controls for the default year; the return
    ''' type is undeclared, so callers receive an Object holding a DataTable.
    ''' </summary>
    Private Function DataCollection()
        Dim dt As DataTable = DB.BeltaLor.DAT.DAL.ficEntrustData.GetEmptyDT()
        Dim dr As DataRow
        dr = dt.NewRow()
        dr(DAT.DataModule.ficEntrustData.TableColName.prjYear) = intDefPrjYear
        Dim intPrjCaseNo As Integer = Val(GetCtrlVal("TBPrjCaseNo"))
        ' With no case number yet, the next number for the year is allocated and written back to
        ' TBPrjCaseNo, so RelActEntrustDtlCollection and RelEntrustMemoCollection, called after
        ' this, reuse the same number instead of allocating another.
        If intPrjCaseNo = 0 Then
            intPrjCaseNo = ToolsFun.MsDbFun.GetDbTableYearInc("ficEntrustData", "prjYear", intDefPrjYear, DAT.DataModule.ficEntrustData.TableColName.prjCaseNo, 1, False, Nothing, Nothing)
            SetCtrlVal("TBPrjCaseNo", intPrjCaseNo)
        End If
        dr(DAT.DataModule.ficEntrustData.TableColName.prjCaseNo) = intPrjCaseNo
        dr(DAT.DataModule.ficEntrustData.TableColName.PayName) = GetCtrlVal("TBPayName") & ""  '受款人
        dr(DAT.DataModule.ficEntrustData.TableColName.acmMemo) = GetCtrlVal("TBacmMemo") & ""

        ' The remaining columns are filled by the same routine BatchUpateData applies to rows
        ' loaded from the database, keeping both paths identical.
        DataSettingCollection(dr)

        dt.Rows.Add(dr)
        Return dt
    End Function

    ''' <summary>
    ''' Copies every editable control into the given row; used both on a new row and on existing
    ''' rows, where columns not touched here keep their stored values.
    ''' </summary>
    Private Sub DataSettingCollection(ByRef parDataRow As DataRow)
        With parDataRow
            .Item(DAT.DataModule.ficEntrustData.TableColName.PayName) = GetCtrlVal("TBPayName") & ""  '受款人
            .Item(DAT.DataModule.ficEntrustData.TableColName.acmMemo) = GetCtrlVal("TBacmMemo") & ""
            ' Thousands separators are removed before Val, so "1,234,567" is stored as 1234567 and
            ' empty text as 0.
            .Item(DAT.DataModule.ficEntrustData.TableColName.V2Money) = Val(Replace(GetCtrlVal("TBV2Money"), ",", "") & "")  '合約金額
            .Item(DAT.DataModule.ficEntrustData.TableColName.NoV2MoneyFlag) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBNoV2MoneyFlag") & "")  '無合約金額

            ' A date is written only when the converted text is non-empty; otherwise a new row
            ' keeps DBNull and an existing row keeps its stored date.
            Dim strWDate As String = ToolsFun.WebDateFun.StrToDate(GetCtrlVal("TBContractDate") & "", 0)  '訂約日期
            If strWDate <> Nothing Then .Item(DAT.DataModule.ficEntrustData.TableColName.ContractDate) = strWDate
            .Item(DAT.DataModule.ficEntrustData.TableColName.NoContractDateFlag) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBNoContractDateFlag") & "")  '無訂約日期

            strWDate = ToolsFun.WebDateFun.StrToDate(GetCtrlVal("TBContractBDate") & "", 0)  '預定完成
            If strWDate <> Nothing Then .Item(DAT.DataModule.ficEntrustData.TableColName.ContractBDate) = strWDate
            .Item(DAT.DataModule.ficEntrustData.TableColName.NoContractBDateFlag) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBNoContractBDateFlag") & "")  '無預定日期

            strWDate = ToolsFun.WebDateFun.StrToDate(GetCtrlVal("TBContractEDate") & "", 0)  '實際完成
            If strWDate <> Nothing Then .Item(DAT.DataModule.ficEntrustData.TableColName.ContractEDate) = strWDate
            .Item(DAT.DataModule.ficEntrustData.TableColName.NoContractEDateFlag) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBNoContractEDateFlag") & "")

            .Item(DAT.DataModule.ficEntrustData.TableColName.gov_y) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBgov_y") & "")  '按政府採購法辦理
            .Item(DAT.DataModule.ficEntrustData.TableColName.gov_n) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBgov_n") & "")  '否
            .Item(DAT.DataModule.ficEntrustData.TableColName.auth_a) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBauth_a") & "")  '本案部分
            .Item(DAT.DataModule.ficEntrustData.TableColName.auth_s) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBauth_s") & "")  '經常性
            .Item(DAT.DataModule.ficEntrustData.TableColName.auth_o) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBauth_o") & "")  '其他
            .Item(DAT.DataModule.ficEntrustData.TableColName.report_y) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBreport_y") & "")  '報告繳交情形
            .Item(DAT.DataModule.ficEntrustData.TableColName.report_n) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBreport_n") & "")  '無
            .Item(DAT.DataModule.ficEntrustData.TableColName.judge_y) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBjudge_y") & "")  '是否會同開標、評選、驗收
            .Item(DAT.DataModule.ficEntrustData.TableColName.judge_n) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBjudge_n") & "")  '無
            .Item(DAT.DataModule.ficEntrustData.TableColName.proc_s) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBproc_s") & "")  '專案管理計畫書
            .Item(DAT.DataModule.ficEntrustData.TableColName.proc_p) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBproc_p") & "")  '個案計畫書
            ' The free text in TBproc_o takes priority; only when it is blank is the checkbox's
            ' flag string stored. SetData reverses this by treating "V" as the checked box and any
            ' other non-empty value as the free text.
            Dim strProcObjVal = Trim(GetCtrlVal("TBproc_o") & "")
            If strProcObjVal = "" Then strProcObjVal = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBproc_o") & "")
            .Item(DAT.DataModule.ficEntrustData.TableColName.proc_o) = strProcObjVal
            .Item(DAT.DataModule.ficEntrustData.TableColName.check_y) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBcheck_y") & "")  '是否派員就地抽查
            .Item(DAT.DataModule.ficEntrustData.TableColName.check_n) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(GetCtrlVal("CBcheck_n") & "")  '無
            .Item(DAT.DataModule.ficEntrustData.TableColName.memo1) = GetCtrlVal("TBmemo1") & ""  '備註   

            ' The approval flag is stored as "1" or "0" from the checkbox.
            .Item(DAT.DataModule.ficEntrustData.TableColName.PassFlag) = IIf(GetCtrlVal("CBAccPass") & "" = "True", "1", "0")
            Dim strMyToolTip As String = GetCtrlToolTip("CBAccPass")
            ' The tooltip holds "date│user" as written by SetData; part 0 is converted to a date
            ' and stored only if non-empty, part 1 becomes PassUser. For "X│user1", PassUser is
            ' "user1".
            If strMyToolTip.IndexOf("│") >= 0 Then
                .Item(DAT.DataModule.ficEntrustData.TableColName.PassUser) = strMyToolTip.Split("│")(1)
                Dim strPassDate As String = strMyToolTip.Split("│")(0)
                strPassDate = ToolsFun.WebDateFun.StrToDate(strPassDate, 0) & ""
                If strPassDate <> Nothing Then .Item(DAT.DataModule.ficEntrustData.TableColName.PassDate) = strPassDate
            Else
                ' Without the separator the whole tooltip, possibly empty, is stored as PassUser.
                .Item(DAT.DataModule.ficEntrustData.TableColName.PassUser) = strMyToolTip
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the comma-separated memo key list in the hidden TBMemoKeys box from the memo
    ''' relation rows for this act and the case number currently in TBPrjCaseNo.
    ''' </summary>
    Private Sub LoadRelEntrustMemo()
        Dim dt As DataTable
        Dim intPrjCaseNo As Integer = Val(GetCtrlVal("TBPrjCaseNo"))
        Dim CmSql As SqlClient.SqlCommand = Nothing
        Dim CnSql As SqlClient.SqlConnection = Nothing
        Dim TransSQL As SqlClient.SqlTransaction = Nothing
        Dim strActKeys As String = DB.BeltaLor.DAT.BeltaLor.GetActKeys(objNVCParams)
        Dim strPrjCaseKeys As String = intDefPrjYear & ":" & intPrjCaseNo
        dt = DB.BeltaLor.DAT.DAL.RelEntrustMemo.GetSelectDT(strActKeys, strPrjCaseKeys,
                                                           Nothing, Nothing, Nothing, Nothing,
                                                           Nothing, CmSql, CnSql, TransSQL)
        ' A comma is prepended only once the string is non-empty, so keys "3" and "7" give "3,7"
        ' with no leading comma.
        Dim strKeys As String = ""
        For Each dr As DataRow In dt.Rows
            If strKeys <> Nothing Then strKeys &= ","
            strKeys &= dr("MemoKeys")
        Next
        SetCtrlVal("TBMemoKeys", strKeys)
    End Sub

    ''' <summary>
    ''' Turns the comma list in TBMemoKeys into memo relation rows, one per key, each tied to the
    ''' act keys and the "year:case" key.
    ''' </summary>
    Private Function RelEntrustMemoCollection() As DataTable
        Dim dt As DataTable = DB.BeltaLor.DAT.DAL.RelEntrustMemo.GetEmptyDT()
        Dim dr As DataRow
        Dim strMemoKeys As String = GetCtrlVal("TBMemoKeys")
        Dim aryMemoKeys() As String = strMemoKeys.Split(",")
        ' Empty entries are skipped, so "3,,7" gives two rows and an empty box gives an empty
        ' table.
        For intCou As Int32 = 0 To UBound(aryMemoKeys) Step 1
            If aryMemoKeys(intCou) <> "" Then
                dr = dt.NewRow()
                dr(DAT.DataModule.RelEntrustMemo.TableColName.ActKeys) = DB.BeltaLor.DAT.BeltaLor.GetActKeys(objNVCParams)
                dr(DAT.DataModule.RelEntrustMemo.TableColName.PrjCaseKeys) = intDefPrjYear & ":" & GetCtrlVal("TBPrjCaseNo")
                dr(DAT.DataModule.RelEntrustMemo.TableColName.MemoKeys) = aryMemoKeys(intCou)
                dt.Rows.Add(dr)
            End If
        Next
        Return dt
    End Function



    ''' <summary>
    ''' Copies the first row into the controls; with no rows every field is cleared instead.
    ''' </summary>
    Private Sub SetData(ByVal parDT As DataTable)

        If parDT.Rows.Count > 0 Then
            With parDT.Rows(0)

                ' Setting TBPrjCaseNo here lets LoadRelEntrustMemo, called at the end of this
                ' block, build its key from the loaded case number.
                SetCtrlVal("TBPrjCaseNo", .Item(DAT.DataModule.ficEntrustData.TableColName.prjCaseNo))
                SetCtrlVal("TBacmMemo", .Item(DAT.DataModule.ficEntrustData.TableColName.acmMemo))

                SetCtrlVal("TBPayName", .Item(DAT.DataModule.ficEntrustData.TableColName.PayName))
                SetCtrlVal("TBV2Money", Format(Val(.Item(DAT.DataModule.ficEntrustData.TableColName.V2Money) & ""), "#,0"))  '合約金額
                SetCtrlVal("CBNoV2MoneyFlag", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.NoV2MoneyFlag) & ""))  '無合約金額
                SetCtrlVal("TBContractDate", DB.Base.BIZ.BaseBiz.WDateToCDate(.Item(DAT.DataModule.ficEntrustData.TableColName.ContractDate) & ""))  '訂約日期
                SetCtrlVal("CBNoContractDateFlag", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.NoContractDateFlag) & ""))  '無訂約日期
                SetCtrlVal("TBContractBDate", DB.Base.BIZ.BaseBiz.WDateToCDate(.Item(DAT.DataModule.ficEntrustData.TableColName.ContractBDate) & ""))  '預定完成
                SetCtrlVal("CBNoContractBDateFlag", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.NoContractBDateFlag) & ""))  '無預定日期
                SetCtrlVal("TBContractEDate", DB.Base.BIZ.BaseBiz.WDateToCDate(.Item(DAT.DataModule.ficEntrustData.TableColName.ContractEDate) & ""))  '實際完成
                SetCtrlVal("CBNoContractEDateFlag", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.NoContractEDateFlag) & ""))

                SetCtrlVal("CBgov_y", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.gov_y) & ""))  '按政府採購法辦理
                SetCtrlVal("CBgov_n", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.gov_n) & ""))  '否
                SetCtrlVal("CBauth_a", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.auth_a) & ""))  '本案部分
                SetCtrlVal("CBauth_s", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.auth_s) & ""))  '經常性
                SetCtrlVal("CBauth_o", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.auth_o) & ""))  '其他
                SetCtrlVal("CBreport_y", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.report_y) & ""))  '報告繳交情形
                SetCtrlVal("CBreport_n", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.report_n) & ""))  '無
                SetCtrlVal("CBjudge_y", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.judge_y) & ""))  '是否會同開標、評選、驗收
                SetCtrlVal("CBjudge_n", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.judge_n) & ""))  '無
                SetCtrlVal("CBproc_s", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.proc_s) & ""))  '專案管理計畫書
                SetCtrlVal("CBproc_p", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.proc_p) & ""))  '個案計畫書
                ' proc_o holds either the flag value "V", an empty string, or free text; the three
                ' cases map to checked box, unchecked box, or text in TBproc_o.
                Dim strProcObjVal = .Item(DAT.DataModule.ficEntrustData.TableColName.proc_o) & ""
                If strProcObjVal = "V" Then
                    SetCtrlVal("CBproc_o", True)
                ElseIf strProcObjVal = "" Then
                    SetCtrlVal("CBproc_o", False)
                Else
                    SetCtrlVal("TBproc_o", strProcObjVal)
                End If
                SetCtrlVal("CBcheck_y", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.check_y) & ""))  '是否派員就地抽查
                SetCtrlVal("CBcheck_n", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(.Item(DAT.DataModule.ficEntrustData.TableColName.check_n) & ""))  '無
                SetCtrlVal("TBmemo1", .Item(DAT.DataModule.ficEntrustData.TableColName.memo1) & "")  '備註        

                SetCtrlVal("CBAccPass", .Item(DAT.DataModule.ficEntrustData.TableColName.PassFlag))
                ' Stores "PassDate│PassUser" in the tooltip so the date and user survive postbacks
                ' and can be split again by DataSettingCollection and RelActEntrustDtlCollection;
                ' two empty values give just "│".
                SetCtrlToolTip("CBAccPass", .Item(DAT.DataModule.ficEntrustData.TableColName.PassDate) & "│" & .Item(DAT.DataModule.ficEntrustData.TableColName.PassUser))
                ' With no attachment code the uploader starts an empty set; otherwise it loads the
                ' stored set, and the read-only list gets the same key.
                Dim objFileUploadManagerX As Sys.FileUploadManager.ServerControl.FileUploadManagerX = FindControl("FileUploadManagerX1")
                If objFileUploadManagerX IsNot Nothing Then
                    If .Item(DAT.DataModule.RelActEntrustDtl.TableColName.attachFilesCode) & "" = "" Then
                        objFileUploadManagerX.Start()
                    Else
                        objFileUploadManagerX.LoadKey(.Item(DAT.DataModule.RelActEntrustDtl.TableColName.attachFilesCode) & "")
                    End If
                End If
                Dim objFileUploadedList1 = CType(FindControl("FileUploadedList1"), Sys.FileUploadManager.ServerControl.FileUploadedList)
                If objFileUploadedList1 IsNot Nothing Then objFileUploadedList1.Key = .Item(DAT.DataModule.RelActEntrustDtl.TableColName.attachFilesCode) & ""

                ' Runs last because it reads TBPrjCaseNo, which is set at the top of this block.
                LoadRelEntrustMemo()
            End With
        Else
            '清空所有的資料內容
            ClearCtrlData()
        End If
    End Sub


    ''' <summary>
    ''' Resets every field shown by SetData; TBPrjCaseNo and TBproc_o are not reset here, so a
    ''' following save reuses the case number still in the box.
    ''' </summary>
    Private Sub ClearCtrlData()
        SetCtrlVal("TBacmMemo", "")
        SetCtrlVal("TBPayName", "")
        SetCtrlVal("TBV2Money", "")
        SetCtrlVal("CBNoV2MoneyFlag", False)
        SetCtrlVal("TBContractDate", "")
        SetCtrlVal("CBNoContractDateFlag", False)
        SetCtrlVal("TBContractBDate", "")
        SetCtrlVal("CBNoContractBDateFlag", False)
        SetCtrlVal("TBContractEDate", "")
        SetCtrlVal("CBNoContractEDateFlag", False)

        SetCtrlVal("CBgov_y", False)
        SetCtrlVal("CBgov_n", False)
        SetCtrlVal("CBauth_a", False)
        SetCtrlVal("CBauth_s", False)
        SetCtrlVal("CBauth_o", False)
        SetCtrlVal("CBreport_y", False)
        SetCtrlVal("CBreport_n", False)
        SetCtrlVal("CBjudge_y", False)
        SetCtrlVal("CBjudge_n", False)
        SetCtrlVal("CBproc_s", False)
        SetCtrlVal("CBproc_p", False)
        SetCtrlVal("CBproc_o", False)
        SetCtrlVal("CBcheck_y", False)
        SetCtrlVal("CBcheck_n", False)
        SetCtrlVal("TBmemo1", "")  '備註      

        SetCtrlVal("TBMemoKeys", "")

        SetCtrlVal("CBAccPass", False)
        SetCtrlToolTip("CBAccPass", "")

        Dim objFileUploadManagerX As Sys.FileUploadManager.ServerControl.FileUploadManagerX = FindControl("FileUploadManagerX1")
        If objFileUploadManagerX IsNot Nothing Then objFileUploadManagerX.Start()
    End Sub

    ''' <summary>
    ''' Builds the one-row relation table linking the act keys to "year:case", with creation,
    ''' modification and approval columns filled from the current user and time.
    ''' </summary>
    Private Function RelActEntrustDtlCollection()
        Dim dt As DataTable = DB.BeltaLor.DAT.DAL.RelActEntrustDtl.GetEmptyDT()
        Dim dr As DataRow
        dr = dt.NewRow()
        dr(DAT.DataModule.RelActEntrustDtl.TableColName.ActKeys) = DB.BeltaLor.DAT.BeltaLor.GetActKeys(objNVCParams)
        Dim intPrjCaseNo As Integer = Val(GetCtrlVal("TBPrjCaseNo"))
        ' Same allocation as DataCollection; when DataCollection ran first the box is already
        ' filled and this branch is skipped.
        If intPrjCaseNo = 0 Then
            intPrjCaseNo = ToolsFun.MsDbFun.GetDbTableYearInc("ficEntrustData", "prjYear", intDefPrjYear, DAT.DataModule.ficEntrustData.TableColName.prjCaseNo, 1, False, Nothing, Nothing)
            SetCtrlVal("TBPrjCaseNo", intPrjCaseNo)
        End If
        dr(DAT.DataModule.RelActEntrustDtl.TableColName.PrjCaseKeys) = intDefPrjYear & ":" & intPrjCaseNo
        dr(DAT.DataModule.RelActEntrustDtl.TableColName.CreateUser) = strDefLoginUserName
        ' Creation and modification times share one formatted timestamp, and PassDTime below
        ' copies it too.
        dr(DAT.DataModule.RelActEntrustDtl.TableColName.CreateDTime) = Format(Now(), "yyyy/MM/dd HH:mm:ss")
        dr(DAT.DataModule.RelActEntrustDtl.TableColName.ModifyUser) = strDefLoginUserName
        dr(DAT.DataModule.RelActEntrustDtl.TableColName.ModifyDTime) = dr(DAT.DataModule.RelActEntrustDtl.TableColName.CreateDTime)
        dr(DAT.DataModule.RelActEntrustDtl.TableColName.PassFlag) = IIf(GetCtrlVal("CBAccPass") & "" = "True", "1", "0")
        Dim strMyToolTip As String = GetCtrlToolTip("CBAccPass")
        Dim strPassDate As String = ""
        Dim strPassUser As String = ""
        ' The tooltip is used only if it contains the separator and something besides it; "│"
        ' alone, as SetData writes for an empty date and user, falls back to today's date and the
        ' logged-in user.
        If strMyToolTip.IndexOf("│") >= 0 AndAlso strMyToolTip.Replace("│", "") <> "" Then
            strPassDate = strMyToolTip.Split("│")(0)
            strPassUser = strMyToolTip.Split("│")(1)
        Else
            strPassDate = Format(Now(), "yyyy/MM/dd")
            strPassUser = strDefLoginUserName
        End If
        dr(DAT.DataModule.RelActEntrustDtl.TableColName.PassUser) = strPassUser
        dr(DAT.DataModule.RelActEntrustDtl.TableColName.PassDate) = strPassDate
        dr(DAT.DataModule.RelActEntrustDtl.TableColName.PassDTime) = dr(DAT.DataModule.RelActEntrustDtl.TableColName.ModifyDTime) '入帳日期
        dt.Rows.Add(dr)
        Return dt
    End Function

    Private Sub CheckRelActEntrustDtlDT(ByRef parDT As DataTable)
    End Sub

    ''' <summary>
    ''' For each row, a prjYear that Val reads as zero gets the default year, and a prjCaseNo that
    ''' Val reads as zero gets a newly allocated number for that year.
    ''' </summary>
    Private Sub CheckficEntrustDataDT(ByRef parDT As DataTable)
        If parDT.Rows.Count > 0 Then
            For Each dr As DataRow In parDT.Rows
                If Val(dr(DAT.DataModule.ficEntrustData.TableColName.prjYear) & "") = False Then dr(DAT.DataModule.ficEntrustData.TableColName.prjYear) = intDefPrjYear
                If Val(dr(DAT.DataModule.ficEntrustData.TableColName.prjCaseNo) & "") = False Then
                    dr(DAT.DataModule.ficEntrustData.TableColName.prjCaseNo) = ToolsFun.MsDbFun.GetDbTableYearInc("ficEntrustData", "prjYear", intDefPrjYear, DAT.DataModule.ficEntrustData.TableColName.prjCaseNo, 1, False, Nothing, Nothing)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns to view mode and reloads from the database, discarding unsaved edits.
    ''' </summary>
    Protected Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        BtnSaveStatus()
        LoadData()
    End Sub

    ''' <summary>
    ''' Saves the settings, relation and memo tables in one transaction, then records the approval
    ''' outside it and reloads the form.
    ''' </summary>
    Protected Sub BtnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSave.Click

        ' Order matters: DataCollection may allocate the case number, and the two collectors after
        ' it read that number from TBPrjCaseNo.
        Dim dt As DataTable = DataCollection()
        Dim dtRelActEntrustDtl As DataTable = RelActEntrustDtlCollection()

        Dim dtRelEntrustMemo As DataTable = RelEntrustMemoCollection()

        ' Validation runs before any connection is opened; a non-empty message shows the numbered
        ' problems and ends the save.
        Dim strInputCheck As String = CheckInputData(dt)

        Dim TransSQL As SqlClient.SqlTransaction
        Dim CmSql As SqlClient.SqlCommand
        Dim CnSql As SqlClient.SqlConnection
        If strInputCheck <> "" Then
            WebMsgBox.Show(strInputCheck)
            Exit Sub
        End If

        ' The flag returned by CheckConnection decides whether this method disposes the command,
        ' transaction and connection at the end.
        Dim blnIsNewDBConnection As Boolean = CheckConnection(CmSql, TransSQL, CnSql)

        Try
            Dim strFileUploadManagerX_attachFilesCode As String = ""
            ' Attachments are saved with the same transaction, so they roll back with the rows if
            ' a later write fails.
            Dim objFileUploadManagerX1 As Sys.FileUploadManager.ServerControl.FileUploadManagerX = Page.FindControl("FileUploadManagerX1")
            If objFileUploadManagerX1 IsNot Nothing Then
                strFileUploadManagerX_attachFilesCode = objFileUploadManagerX1.Key
                objFileUploadManagerX1.Save(New Sys.FileUploadManager.FileUploadManagerData With {.CreateUserName = Sys.BusinessLayer.Info.SysSessions.default_UserName,
                                                                                                  .CreateUserNo = Val(Sys.BusinessLayer.Info.SysSessions.default_UserNo)}, TransSQL)
            End If
            ' The uploader's key is stored in the relation row so SetData can reload the same
            ' attachment set.
            If dtRelActEntrustDtl.Columns.Contains("attachFilesCode") AndAlso dtRelActEntrustDtl.Rows.Count > 0 Then dtRelActEntrustDtl.Rows(0)("attachFilesCode") = strFileUploadManagerX_attachFilesCode

            ' Each table goes through two AutoUpdateDataToDBSrv calls, first with Not_data_Insert
            ' and then with the default type, all on one transaction.
            DB.BeltaLor.DAT.DAL.ficEntrustData.AutoUpdateDataToDBSrv(dt, MyAutoUpdateDBData.EnumClass.SqlDMLType.Not_data_Insert, CmSql, CnSql, TransSQL)
            DB.BeltaLor.DAT.DAL.ficEntrustData.AutoUpdateDataToDBSrv(dt, , CmSql, CnSql, TransSQL)

            DB.BeltaLor.DAT.DAL.RelActEntrustDtl.AutoUpdateDataToDBSrv(dtRelActEntrustDtl, MyAutoUpdateDBData.EnumClass.SqlDMLType.Not_data_Insert, CmSql, CnSql, TransSQL)
            DB.BeltaLor.DAT.DAL.RelActEntrustDtl.AutoUpdateDataToDBSrv(dtRelActEntrustDtl, , CmSql, CnSql, TransSQL)

            DB.BeltaLor.DAT.DAL.RelEntrustMemo.AutoUpdateDataToDBSrv(dtRelEntrustMemo, MyAutoUpdateDBData.EnumClass.SqlDMLType.Not_data_Insert, CmSql, CnSql, TransSQL)
            DB.BeltaLor.DAT.DAL.RelEntrustMemo.AutoUpdateDataToDBSrv(dtRelEntrustMemo, , CmSql, CnSql, TransSQL)

            ' Nothing is persisted until this commit.
            TransSQL.Commit()

            ' AccPass is called without the transaction, so it opens and commits its own.
            AccPass(dtRelActEntrustDtl)
            BtnSaveStatus()
            LoadData()

        Catch ex As Exception
            ' After a commit or rollback the transaction's Connection is Nothing, so an error
            ' raised after the commit, such as in AccPass or LoadData, skips the rollback.
            If TransSQL.Connection IsNot Nothing Then TransSQL.Rollback()
            WebMsgBox.Show(ex.Message)
        End Try
        ' Cleanup sits after the Try block, so it also runs when the save failed.
        If blnIsNewDBConnection Then
            CmSql.Dispose()
            TransSQL.Dispose()
            CnSql.Close() : CnSql.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Removes this entry's link to the settings and the report data linked to it, in one
    ''' transaction, after the two client-side confirmations.
    ''' </summary>
    Protected Sub BtnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnDelete.Click

        Dim dt As DataTable = RelActEntrustDtlCollection()
        Dim CmSql As SqlClient.SqlCommand
        Dim CnSql As SqlClient.SqlConnection
        Dim TransSQL As SqlClient.SqlTransaction

        If dt.Rows.Count > 0 Then
            Dim blnIsNewDBConnection As Boolean = CheckConnection(CmSql, TransSQL, CnSql)
            Try
                ' Same act and "year:case" keys as a save, built by RelActEntrustDtlCollection
                ' from the URL and TBPrjCaseNo.
                DB.BeltaLor.DAT.DAL.RelActEntrustDtl.AutoUpdateDataToDBSrv(dt, MyAutoUpdateDBData.EnumClass.SqlDMLType.Not_data_Insert, CmSql, CnSql, TransSQL)
                '刪除關聯的應付撥款書的專案資料
                For intCou As Int32 = 0 To dt.Rows.Count - 1 Step 1
                    ' Related report records for the act and case keys are removed on the same
                    ' connection and transaction.
                    DB.BeltaLor.DAT.BeltaLor.AutoDelReport6Data(dt.Rows(0)("ActKeys"), dt.Rows(0)("PrjCaseKeys"), CnSql, TransSQL)
                Next
                TransSQL.Commit()
                BtnSaveStatus()
                WebMsgBox.Show("資料設定刪除成功。")
                LoadData()
            Catch ex As Exception
                If TransSQL.Connection IsNot Nothing Then TransSQL.Rollback()
                WebMsgBox.Show(ex.Message)
            End Try
            If blnIsNewDBConnection Then
                CmSql.Dispose()
                TransSQL.Dispose()
                CnSql.Close() : CnSql.Dispose()
            End If
        Else
            WebMsgBox.Show("無資料可以刪除。")
        End If
    End Sub

    ''' <summary>
    ''' Edit mode also loads the memo picker and reloads stored values, so editing starts from what
    ''' is in the database.
    ''' </summary>
    Protected Sub BtnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnEdit.Click
        BtnAddStatus()
        LoadSpeedMemoPickerData()
        LoadData()
    End Sub

    ''' <summary>
    ''' Only switches the controls to edit mode; the values on screen are kept.
    ''' </summary>
    Protected Sub BtnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAdd.Click
        BtnAddStatus()
    End Sub

    Private Sub UpdateAddData()
    End Sub

    Private Sub ChkEdidable()
    End Sub

    ''' <summary>
    ''' Edit mode: enables Save and Cancel and every input, and shows the uploader in place of the
    ''' read-only attachment list.
    ''' </summary>
    Private Sub BtnAddStatus()
        BtnAdd.Enabled = False : BtnEdit.Enabled = False : BtnDelete.Enabled = False
        BtnSave.Enabled = True : BtnCancel.Enabled = True
        ' In mod 2 the approval box is ticked by default and does not post back, so its value is
        ' saved with the Save click instead of through CBAccPass_CheckedChanged; payee, memo and
        ' the copy button are editable only in this mode.
        If objNVCParams("mod") & "" = "2" Then
            CBAccPass.AutoPostBack = False
            CBAccPass.Enabled = True
            CBAccPass.Checked = True
            TBPayName.Enabled = True
            TBacmMemo.Enabled = True
            btnCopy.Disabled = False

            SetCtrlEnabled("TBPayName", True)
            SetCtrlEnabled("TBacmMemo", True)
        Else
            CBAccPass.Enabled = False
            CBAccPass.Checked = False
            TBPayName.Enabled = False
            TBacmMemo.Enabled = False
            btnCopy.Disabled = True

            SetCtrlEnabled("TBPayName", False)
            SetCtrlEnabled("TBacmMemo", False)
        End If

        SetCtrlEnabled("CBNoV2MoneyFlag", True)
        SetCtrlEnabled("TBV2Money", True)  '合約金額
        SetCtrlEnabled("CBNoContractDateFlag", True)
        SetCtrlEnabled("TBContractDate", True)
        SetCtrlEnabled("CBNoContractBDateFlag", True)
        SetCtrlEnabled("TBContractBDate", True)  '預定完成
        SetCtrlEnabled("CBNoContractEDateFlag", True)
        SetCtrlEnabled("TBContractEDate", True)  '實際完成

        SetCtrlEnabled("CBgov_y", True)
        SetCtrlEnabled("CBgov_n", True)
        SetCtrlEnabled("CBauth_a", True)
        SetCtrlEnabled("CBauth_s", True)
        SetCtrlEnabled("CBauth_o", True)
        SetCtrlEnabled("CBreport_y", True)
        SetCtrlEnabled("CBreport_n", True)
        SetCtrlEnabled("CBjudge_y", True)
        SetCtrlEnabled("CBjudge_n", True)
        SetCtrlEnabled("CBproc_s", True)
        SetCtrlEnabled("CBproc_p", True)
        SetCtrlEnabled("CBproc_o", True)
        SetCtrlEnabled("TBproc_o", True)
        SetCtrlEnabled("CBcheck_y", True)
        SetCtrlEnabled("CBcheck_n", True)
        SetCtrlEnabled("TBmemo1", True)  '備註      
        ' The uploader and the read-only list are swapped so only one of them shows at a time.
        FileUploadManagerX1.Visible = True
        FileUploadedList1.Visible = False

        SetCtrlEnabled("btnOpenMemo", True)
        SetCtrlEnabled("btnCopy", True)
    End Sub

    ''' <summary>
    ''' View mode: the reverse of BtnAddStatus, with every input disabled and the memo picker table
    ''' hidden.
    ''' </summary>
    Private Sub BtnSaveStatus()
        BtnAdd.Enabled = True : BtnEdit.Enabled = True : BtnDelete.Enabled = True
        BtnSave.Enabled = False : BtnCancel.Enabled = False
        ' In mod 2 the approval box stays active in view mode and posts back on change, so ticking
        ' it calls CBAccPass_CheckedChanged at once.
        If objNVCParams("mod") & "" = "2" Then
            CBAccPass.AutoPostBack = True
            CBAccPass.Enabled = True
        Else
            CBAccPass.AutoPostBack = False
            CBAccPass.Enabled = False
        End If

        FileUploadManagerX1.Visible = False
        FileUploadedList1.Visible = True

        SetCtrlEnabled("TBPayName", False)
        SetCtrlEnabled("TBacmMemo", False)

        SetCtrlEnabled("CBNoV2MoneyFlag", False)
        SetCtrlEnabled("TBV2Money", False)  '合約金額
        SetCtrlEnabled("CBNoContractDateFlag", False)
        SetCtrlEnabled("TBContractDate", False)
        SetCtrlEnabled("CBNoContractBDateFlag", False)
        SetCtrlEnabled("TBContractBDate", False)  '預定完成
        SetCtrlEnabled("CBNoContractEDateFlag", False)
        SetCtrlEnabled("TBContractEDate", False)  '實際完成
        SetCtrlEnabled("CBgov_y", False)
        SetCtrlEnabled("CBgov_n", False)
        SetCtrlEnabled("CBauth_a", False)
        SetCtrlEnabled("CBauth_s", False)
        SetCtrlEnabled("CBauth_o", False)
        SetCtrlEnabled("CBreport_y", False)
        SetCtrlEnabled("CBreport_n", False)
        SetCtrlEnabled("CBjudge_y", False)
        SetCtrlEnabled("CBjudge_n", False)
        SetCtrlEnabled("CBproc_s", False)
        SetCtrlEnabled("CBproc_p", False)
        SetCtrlEnabled("CBproc_o", False)
        SetCtrlEnabled("TBproc_o", False)
        SetCtrlEnabled("CBcheck_y", False)
        SetCtrlEnabled("CBcheck_n", False)
        SetCtrlEnabled("TBmemo1", False)  '備註      
        SetCtrlEnabled("btnOpenMemo", False)
        SetCtrlEnabled("btnOpenMemo", False)
        SetCtrlEnabled("btnCopy", False)

        Table2.Visible = False
    End Sub

    ''' <summary>
    ''' Records an approval change as soon as the box is toggled in view mode.
    ''' </summary>
    Protected Sub CBAccPass_CheckedChanged(sender As Object, e As EventArgs) Handles CBAccPass.CheckedChanged
        If Me.ViewState("strWorkStatus") <> "add" AndAlso Me.ViewState("strWorkStatus") <> "edit" Then
            ' Acts only when this checkbox itself caused the postback, not when its state merely
            ' changes during another postback such as Save.
            If Request.Form(postEventSourceID) = CBAccPass.UniqueID Then
                '將修改資料傳送給會計及主計,並寫入資料庫
                Dim dt As DataTable = RelActEntrustDtlCollection()
                If AccPass(dt) = "Y" Then
                    If CBAccPass.Checked = True Then
                        WebMsgBox.Show("審核成功。")
                    Else
                        WebMsgBox.Show("取消審核成功。")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the approval date and user for the relation rows and, unless turned off by app
    ''' setting, copies the approved data to the report tables. Returns "Y" on success, "N" after a
    ''' handled error, or a message when the table is empty. Callers may pass an open command,
    ''' transaction and connection to join their transaction.
    ''' </summary>
    Private Function AccPass(ByRef parDT As DataTable,
                             Optional parSqlCm As SqlClient.SqlCommand = Nothing,
                             Optional parSqlTrans As SqlClient.SqlTransaction = Nothing,
                             Optional parSqlCn As SqlClient.SqlConnection = Nothing) As String
        '將資料轉入回報資料 2016/05/11
        '如果是會計審過之後，會計修改資料，會再執行將資料轉入回報資料，就會將會計審過的資料改成主計或自己審核的資料，所以會將審核過的資料抓出來，再執行資料轉入回報資料，審核過的資料就不會被更動
        If parDT.Rows.Count > 0 Then
            ' When the caller passed no transaction, CheckConnection supplies new objects and this
            ' method owns the commit, rollback and disposal.
            Dim blnIsNewDBConnection As Boolean = CheckConnection(parSqlCm, parSqlTrans, parSqlCn)
            Dim strSendFicDataToReportTable As String = GetAppSettingVal("SendFicDataToReportTable")
            Try

                DB.BeltaLor.DAT.DAL.RelActEntrustDtl.AutoUpdateDataToDBSrv(parDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Upd_PassDate_PassUser, parSqlCm, parSqlCn, parSqlTrans)
                ' A missing or empty setting, or "1", sends the data to the report tables; any
                ' other value skips that step.
                If String.IsNullOrEmpty(strSendFicDataToReportTable) OrElse strSendFicDataToReportTable = "1" Then DB.BeltaLor.DAT.BeltaLor.AutoSavePassDataToReport6(parDT.Rows(0)("actKeys"), parDT.Rows(0)("prjCaseKeys"), parSqlCn, parSqlTrans)

                ' A transaction passed in by the caller is left for the caller to commit.
                If blnIsNewDBConnection Then parSqlTrans.Commit()
                Return "Y"
            Catch ex As Exception
                ' When running on the caller's transaction the error is rethrown so the caller's
                ' catch rolls everything back; Finally still runs, but disposes only objects this
                ' method created.
                If blnIsNewDBConnection Then parSqlTrans.Rollback() Else Throw
                WebMsgBox.Show(ex.Message)
                Return "N"
            Finally
                If blnIsNewDBConnection Then
                    parSqlCm.Dispose()
                    parSqlTrans.Dispose()
                    parSqlCn.Close() : parSqlCn.Dispose()
                End If
            End Try
        Else
            Return "無資料可以審核。"
        End If
    End Function

    ''' <summary>
    ''' Returns all problems as one numbered message, empty when the data is valid; each rule adds
    ''' "(n)." with n counting up, so two failures give "(1)..." and "(2)...".
    ''' </summary>
    Private Function CheckInputData(ByRef parDT As DataTable)
        Dim strContractDate As String = ""
        Dim strCheckInputData As String = ""
        Dim intCount As Integer = 0
        Dim strCheckInputMsg As String = ""
        If parDT.Rows.Count > 0 Then
            For intIdx As Integer = 0 To parDT.Rows.Count - 1 Step 1
                ' Required-field checks apply only outside mod 2; the remark and attachment rules
                ' below apply in every mode.
                If objNVCParams("mod") & "" <> "2" Then
                    ' The amount check reads the text box and checkbox directly rather than the
                    ' row; "0" or empty text without the no-amount box counts as missing.
                    If CBNoV2MoneyFlag.Checked = False AndAlso Val(Replace(TBV2Money.Text, ",", "")) = 0 Then
                        intCount = intCount + 1
                        strCheckInputMsg &= "(" & intCount & ")" & ".請設定「合約金額」，如無合約金額請勾選「無合約金額」。" & vbNewLine
                    End If
                    If CBNoContractDateFlag.Checked = False AndAlso parDT.Rows(intIdx)("ContractDate") & "" = "" Then
                        intCount = intCount + 1
                        strCheckInputMsg &= "(" & intCount & ")" & ".請設定「訂約日期」，如無日期請勾選「無訂約日期」。" & vbNewLine
                    End If
                    If CBNoContractBDateFlag.Checked = False AndAlso parDT.Rows(intIdx)("ContractBDate") & "" = "" Then
                        intCount = intCount + 1
                        strCheckInputMsg &= "(" & intCount & ")" & ".請設定「完成預定日期」，如無日期請勾選「無預定日期」。" & vbNewLine
                    End If
                    If CBNoContractEDateFlag.Checked = False AndAlso parDT.Rows(intIdx)("ContractEDate") & "" = "" Then
                        intCount = intCount + 1
                        strCheckInputMsg &= "(" & intCount & ")" & ".請設定「完成實際日期」，如無日期請勾選「無實際日期」。" & vbNewLine
                    End If
                    ' Each yes/no pair needs at least one side set; the columns hold strings, so
                    ' an empty string means not chosen.
                    If parDT.Rows(intIdx)("gov_y") & "" = "" AndAlso parDT.Rows(intIdx)("gov_n") & "" = "" Then
                        intCount = intCount + 1
                        strCheckInputMsg &= "(" & intCount & ")" & ".請設定「按政府採購法辦理」。" & vbNewLine
                    End If
                    If parDT.Rows(intIdx)("auth_a") & "" = "" AndAlso parDT.Rows(intIdx)("auth_s") & "" = "" AndAlso parDT.Rows(intIdx)("auth_o") & "" = "" Then
                        intCount = intCount + 1
                        strCheckInputMsg &= "(" & intCount & ")" & ".請設定「委託辦理事項類別」。" & vbNewLine
                    End If
                    If parDT.Rows(intIdx)("report_y") & "" = "" AndAlso parDT.Rows(intIdx)("report_n") & "" = "" Then
                        intCount = intCount + 1
                        strCheckInputMsg &= "(" & intCount & ")" & ".請設定「報告」。" & vbNewLine
                    End If
                    If parDT.Rows(intIdx)("judge_y") & "" = "" AndAlso parDT.Rows(intIdx)("judge_n") & "" = "" Then
                        intCount = intCount + 1
                        strCheckInputMsg &= "(" & intCount & ")" & ".請設定「評審」。" & vbNewLine
                    End If
                    If parDT.Rows(intIdx)("proc_s") & "" = "" AndAlso parDT.Rows(intIdx)("proc_p") & "" = "" AndAlso parDT.Rows(intIdx)("proc_o") & "" = "" Then
                        intCount = intCount + 1
                        strCheckInputMsg &= "(" & intCount & ")" & ".請設定「委託事項(報告)處理」。" & vbNewLine
                    End If
                    If parDT.Rows(intIdx)("check_y") & "" = "" AndAlso parDT.Rows(intIdx)("check_n") & "" = "" Then
                        intCount = intCount + 1
                        strCheckInputMsg &= "(" & intCount & ")" & ".請設定「是否派員就地抽查」。" & vbNewLine
                    End If
                End If
                strContractDate = parDT.Rows(intIdx)("ContractDate") & ""
                ' The cutoff is built as (project year + 1911) & "/07/01" and compared with CDate,
                ' so a contract date on or after that day requires a remark.
                If strContractDate <> "" AndAlso CDate(strContractDate) >= CDate(intDefPrjYear + 1911 & "/07/01") AndAlso parDT.Rows(intIdx)("memo1") & "" = "" Then
                    intCount = intCount + 1
                    strCheckInputMsg &= "(" & intCount & ")" & ".因為「訂約日期」大於7/1，所以「備註」欄位一定要輸入。" & vbNewLine
                End If
                If parDT.Rows(intIdx)("ContractEDate") & "" = "" AndAlso parDT.Rows(intIdx)("memo1") & "" = "" Then
                    intCount = intCount + 1
                    strCheckInputMsg &= "(" & intCount & ")" & ".因為沒有輸入「完成實際日期」，所以「備註」欄位一定要輸入。" & vbNewLine
                End If
                If parDT.Rows(intIdx)("gov_n") & "" <> "" AndAlso parDT.Rows(intIdx)("memo1") & "" = "" Then
                    intCount = intCount + 1
                    strCheckInputMsg &= "(" & intCount & ")" & ".因為「按政府採購法辦理」選「否」，所以「備註」欄位一定要輸入。" & vbNewLine
                End If
                If parDT.Rows(intIdx)("report_n") & "" <> "" AndAlso parDT.Rows(intIdx)("memo1") & "" = "" Then
                    intCount = intCount + 1
                    strCheckInputMsg &= "(" & intCount & ")" & ".因為「報告」選「無」，所以「備註」欄位一定要輸入。" & vbNewLine
                End If
                If parDT.Rows(intIdx)("judge_n") & "" <> "" AndAlso parDT.Rows(intIdx)("memo1") & "" = "" Then
                    intCount = intCount + 1
                    strCheckInputMsg &= "(" & intCount & ")" & ".因為「評審」選「無」，所以「備註」欄位一定要輸入。" & vbNewLine
                End If
                If parDT.Rows(intIdx)("proc_o") & "" <> "" AndAlso parDT.Rows(intIdx)("memo1") & "" = "" Then
                    intCount = intCount + 1
                    strCheckInputMsg &= "(" & intCount & ")" & ".因為「委託事項(報告)處理」選「其他委託事項」，所以「備註」欄位一定要輸入。" & vbNewLine
                End If
                If parDT.Rows(intIdx)("check_n") & "" <> "" AndAlso parDT.Rows(intIdx)("memo1") & "" = "" Then
                    intCount = intCount + 1
                    strCheckInputMsg &= "(" & intCount & ")" & ".因為「是否派員就地抽查」選「否」，所以「備註」欄位一定要輸入。" & vbNewLine
                End If
                ' The attachment rule needs the uploader control; without it the check is skipped.
                Dim strFileUploadManagerX_attachFilesCode As String
                Dim objFileUploadManagerX1 As Sys.FileUploadManager.ServerControl.FileUploadManagerX = FindControl("FileUploadManagerX1")
                If objFileUploadManagerX1 IsNot Nothing Then
                    strFileUploadManagerX_attachFilesCode = objFileUploadManagerX1.Key
                    Dim attachDT As DataTable = Sys.FileUploadManager.DataAccessLayer.TableModel.SysTable.fileDetailTemp.GetDataTable(strFileUploadManagerX_attachFilesCode)
                    ' Files still in the temporary table count first; if there are none the saved
                    ' file table is checked, so files uploaded but not yet saved satisfy the rule.
                    If attachDT.Rows.Count = 0 Then attachDT = Sys.FileUploadManager.DataAccessLayer.TableModel.SysTable.fileDetail.GetDataTable(strFileUploadManagerX_attachFilesCode)
                    If parDT.Rows(intIdx)("check_y") & "" <> "" AndAlso attachDT.Rows.Count = 0 Then
                        intCount = intCount + 1
                        strCheckInputMsg &= "(" & intCount & ")" & ".因為「是否派員就地抽查」選「是」，所以一定要上傳附件。" & vbNewLine
                    End If
                End If
            Next
        End If
        strCheckInputData = strCheckInputMsg
        Return strCheckInputData
    End Function

    ''' <summary>
    ''' Fills the memo picker grid with the year's memos whose memoShowFlag is '1'; a NULL flag
    ''' counts as '0', and the table stays hidden when none match.
    ''' </summary>
    Private Sub LoadSpeedMemoPickerData()
        Dim strAddWhere As String = " And IsNull(memoShowFlag,'0')='1' "
        Dim dt As DataTable = DB.BeltaLor.DAT.DAL.ficEntrustMemo.GetSelectDT(intDefPrjYear, , , strAddWhere)
        If dt.Rows.Count > 0 Then
            With GridView1
                .DataSource = dt
                .DataBind()
            End With
            Table2.Visible = True
        Else
            Table2.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Looks up the entries sharing this acmWordNum for the default year and applies the current
    ''' settings to each.
    ''' </summary>
    Protected Sub btnSetAcmWordNum_Click(sender As Object, e As EventArgs) Handles btnSetAcmWordNum.Click
        Dim dt As DataTable = CDCFun.GetActDataByAcmWordNum(intDefPrjYear,
                                                            objNVCParams("acmWordNum"), "6", "0251", Nothing)
        BatchUpateData(dt)
    End Sub

    ''' <summary>
    ''' Same as btnSetAcmWordNum_Click but passes the payee text as the last lookup argument instead
    ''' of Nothing.
    ''' </summary>
    Protected Sub btnSetAcmWordNumPayName_Click(sender As Object, e As EventArgs) Handles btnSetAcmWordNumPayName.Click
        Dim dt As DataTable = CDCFun.GetActDataByAcmWordNum(intDefPrjYear,
                                                            objNVCParams("acmWordNum"), "6", "0251", TBPayName.Text)
        BatchUpateData(dt)
    End Sub

    ''' <summary>
    ''' Applies the settings on screen to every act row in parDT within one transaction: rows
    ''' already linked to a settings row have it updated, others get a new settings row with a new
    ''' case number.
    ''' </summary>
    Private Sub BatchUpateData(ByRef parDT As DataTable)
        Dim dt As DataTable = DataCollection()
        Dim dtRelActEntrustDtl As DataTable = RelActEntrustDtlCollection()
        Dim dtRelEntrustMemo As DataTable = RelEntrustMemoCollection()

        ' The relation table always holds the single row from RelActEntrustDtlCollection; it is
        ' rekeyed for each act row in the loop.
        If dtRelActEntrustDtl.Rows.Count > 0 Then
            Dim CmSql As SqlClient.SqlCommand
            Dim CnSql As SqlClient.SqlConnection
            Dim TransSQL As SqlClient.SqlTransaction
            Dim blnIsNewDBConnection As Boolean = CheckConnection(CmSql, TransSQL, CnSql)
            ' The current attachment key is copied into the relation row, so every entry updated
            ' here points at the same attachment set.
            Dim strFileUploadManagerX_attachFilesCode As String = ""
            Dim objFileUploadManagerX1 As Sys.FileUploadManager.ServerControl.FileUploadManagerX = Page.FindControl("FileUploadManagerX1")
            If objFileUploadManagerX1 IsNot Nothing Then strFileUploadManagerX_attachFilesCode = objFileUploadManagerX1.Key
            If dtRelActEntrustDtl.Columns.Contains("attachFilesCode") AndAlso dtRelActEntrustDtl.Rows.Count > 0 Then dtRelActEntrustDtl.Rows(0)("attachFilesCode") = strFileUploadManagerX_attachFilesCode
            Try
                Dim strActKeys As String = ""
                Dim strPrjCaseKeys As String = ""
                Dim strFicPrjCaseKeys As String = ""
                ' dt is reassigned per act row; the three tables are reused, with their key
                ' columns overwritten before each write.
                For Each dr As DataRow In parDT.Rows
                    ' The act key joins 13 columns with ":" in this fixed order, which must match
                    ' the key format used by the relation tables.
                    strActKeys = dr("acmYear") & ":" & dr("acmNo") & ":" & dr("acvNo") & ":" & dr("acmNo1") & ":" & dr("acvNo1") & ":" & dr("acmNo2") & ":" & dr("acvNo2") & ":" & dr("acpPayYear") & ":" & dr("acpPayNo") & ":" & dr("acvSubNo") & ":" & dr("acpPayNo1") & ":" & dr("acvSubNo1") & ":" & dr("acmNoPrv")
                    strPrjCaseKeys = dr("prjCaseKeys") & ""
                    ' prjCaseKeys is "year:case", for example "110:12"; part 1, "12", selects the
                    ' existing settings row for the default year.
                    If strPrjCaseKeys <> Nothing AndAlso strPrjCaseKeys.IndexOf(":") > 0 Then
                        dt = DB.BeltaLor.DAT.DAL.ficEntrustData.GetSelectData(intDefPrjYear, strPrjCaseKeys.Split(":")(1), , , , CmSql, CnSql, TransSQL)
                    End If
                    ' With a linked settings row, the page values are laid over the stored row so
                    ' columns not set by DataSettingCollection keep their stored values.
                    If strPrjCaseKeys <> Nothing AndAlso dt.Rows.Count > 0 Then
                        For Each drFicEntrustData As DataRow In dt.Rows
                            DataSettingCollection(drFicEntrustData)
                        Next
                        ' AcceptChanges marks the edited rows unchanged before they are written
                        ' with Not_Upd_AreadyAccPass_PriorityFic.
                        dt.AcceptChanges()
                        For Each drRelActEntrustDtl As DataRow In dtRelActEntrustDtl.Rows
                            drRelActEntrustDtl(DAT.DataModule.RelActEntrustDtl.TableColName.ActKeys) = strActKeys
                            drRelActEntrustDtl(DAT.DataModule.RelActEntrustDtl.TableColName.PrjCaseKeys) = strPrjCaseKeys
                        Next
                        For Each drRelEntrustMemo As DataRow In dtRelEntrustMemo.Rows
                            drRelEntrustMemo(DAT.DataModule.RelEntrustMemo.TableColName.ActKeys) = strActKeys
                            drRelEntrustMemo(DAT.DataModule.RelEntrustMemo.TableColName.PrjCaseKeys) = strPrjCaseKeys
                        Next
                        DB.BeltaLor.DAT.DAL.ficEntrustData.AutoUpdateDataToDBSrv(dt, MyAutoUpdateDBData.EnumClass.SqlDMLType.Not_Upd_AreadyAccPass_PriorityFic, CmSql, CnSql, TransSQL)
                        DB.BeltaLor.DAT.DAL.RelActEntrustDtl.AutoUpdateDataToDBSrv(dtRelActEntrustDtl, MyAutoUpdateDBData.EnumClass.SqlDMLType.Not_data_Insert, CmSql, CnSql, TransSQL)
                        DB.BeltaLor.DAT.DAL.RelActEntrustDtl.AutoUpdateDataToDBSrv(dtRelActEntrustDtl, , CmSql, CnSql, TransSQL)

                        DB.BeltaLor.DAT.DAL.RelEntrustMemo.AutoUpdateDataToDBSrv(dtRelEntrustMemo, MyAutoUpdateDBData.EnumClass.SqlDMLType.Not_data_Insert, CmSql, CnSql, TransSQL)
                        DB.BeltaLor.DAT.DAL.RelEntrustMemo.AutoUpdateDataToDBSrv(dtRelEntrustMemo, , CmSql, CnSql, TransSQL)

                        ' AccPass joins this transaction, so it neither commits nor disposes, and
                        ' its errors reach the catch below.
                        AccPass(dtRelActEntrustDtl, CmSql, TransSQL, CnSql)
                    Else
                        ' With no linked settings, a fresh row is built from the controls and
                        ' given its own newly allocated case number, so each unlinked act gets a
                        ' separate settings row.
                        dt = DataCollection()
                        Dim intNewNo As Integer
                        intNewNo = ToolsFun.MsDbFun.GetDbTableYearInc("ficEntrustData", DB.BeltaLor.DAT.DataModule.ficEntrustData.TableColName.prjYear, intDefPrjYear, DB.BeltaLor.DAT.DataModule.ficEntrustData.TableColName.prjCaseNo, 1, False, Nothing, Nothing)
                        strFicPrjCaseKeys = intDefPrjYear & ":" & intNewNo
                        For Each drFicEntrustData As DataRow In dt.Rows
                            drFicEntrustData(DAT.DataModule.ficEntrustData.TableColName.prjCaseNo) = intNewNo
                        Next
                        For Each drRelActEntrustDtl As DataRow In dtRelActEntrustDtl.Rows
                            drRelActEntrustDtl(DAT.DataModule.RelActEntrustDtl.TableColName.ActKeys) = strActKeys
                            drRelActEntrustDtl(DAT.DataModule.RelActEntrustDtl.TableColName.PrjCaseKeys) = strFicPrjCaseKeys
                        Next
                        For Each drRelEntrustMemo As DataRow In dtRelEntrustMemo.Rows
                            drRelEntrustMemo(DAT.DataModule.RelEntrustMemo.TableColName.ActKeys) = strActKeys
                            drRelEntrustMemo(DAT.DataModule.RelEntrustMemo.TableColName.PrjCaseKeys) = strFicPrjCaseKeys
                        Next
                        DB.BeltaLor.DAT.DAL.ficEntrustData.AutoUpdateDataToDBSrv(dt, MyAutoUpdateDBData.EnumClass.SqlDMLType.Not_data_Insert, CmSql, CnSql, TransSQL)
                        DB.BeltaLor.DAT.DAL.ficEntrustData.AutoUpdateDataToDBSrv(dt, , CmSql, CnSql, TransSQL)
                        DB.BeltaLor.DAT.DAL.RelActEntrustDtl.AutoUpdateDataToDBSrv(dtRelActEntrustDtl, MyAutoUpdateDBData.EnumClass.SqlDMLType.Not_data_Insert, CmSql, CnSql, TransSQL)
                        DB.BeltaLor.DAT.DAL.RelActEntrustDtl.AutoUpdateDataToDBSrv(dtRelActEntrustDtl, , CmSql, CnSql, TransSQL)
                        DB.BeltaLor.DAT.DAL.RelEntrustMemo.AutoUpdateDataToDBSrv(dtRelEntrustMemo, MyAutoUpdateDBData.EnumClass.SqlDMLType.Not_data_Insert, CmSql, CnSql, TransSQL)
                        DB.BeltaLor.DAT.DAL.RelEntrustMemo.AutoUpdateDataToDBSrv(dtRelEntrustMemo, , CmSql, CnSql, TransSQL)
                        AccPass(dtRelActEntrustDtl, CmSql, TransSQL, CnSql)
                    End If
                Next
                ' One commit covers all act rows; an error on any of them rolls back every change
                ' made in the loop.
                TransSQL.Commit()
                BtnSaveStatus()
                WebMsgBox.Show("動支編號" & objNVCParams("acmWordNum") & "整筆資料套用設定成功。")
                LoadData()
            Catch ex As Exception
                ' Connection is Nothing after a commit or rollback, so the rollback runs only
                ' while the transaction is still open.
                If TransSQL.Connection IsNot Nothing Then TransSQL.Rollback()
                WebMsgBox.Show(ex.Message)
            End Try

            If blnIsNewDBConnection Then
                CmSql.Dispose()
                TransSQL.Dispose()
                CnSql.Close() : CnSql.Dispose()
            End If


        Else
            WebMsgBox.Show("無資料可以處理。")
        End If
    End Sub


End Class
