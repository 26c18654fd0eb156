Imports System
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class FrmSubsidyData
    Inherits System.Web.UI.Page


    '宣告 Private
    Dim intDefPrjYear As Integer
    ''' <summary>
    ''' Holds the request parameters gathered by CDCFun.GetPageParams on every request. The code
    ''' reads acmWordNum, acmNo1, acpPayNo, acmPayName, acmMemo/acmmemo and mod from it, and passes
    ''' the whole collection to GetActKeys to build the voucher key. A mod value of "2" switches
    ''' several methods into the accounting-review behaviour.
    ''' </summary>
    Dim objNVCParams As System.Collections.Specialized.NameValueCollection
    Dim objDefSqlCn As SqlClient.SqlConnection
    ''' <summary>
    ''' Login name from the session. It is stamped as creator and modifier on link rows, and used as
    ''' the reviewer when the CBAccPass tooltip carries no stored reviewer.
    ''' </summary>
    Dim strDefLoginUserName As String

#Region " 网页程式开始...Form 開始 "
    ''' <summary>
    ''' Session values and parameters are reloaded on every request, postbacks included, because
    ''' these fields do not survive between requests. The first-load block fills the header, loads
    ''' the stored data and then locks the form into read mode through BtnSaveStatus.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        strDefLoginUserName = Session("Login_UserName")
        intDefPrjYear = Session("Default_Year") '計畫年度
        objNVCParams = CDCFun.GetPageParams() '收集傳入參數到 NameValueCollection
        '第一次載入才做
        If Not IsPostBack Then
            ' Table2 holds the quick memo picker grid. It only becomes visible when
            ' LoadSpeedMemoPickerData finds rows during Edit.
            Table2.Visible = False
            '設讀取欄位lab值
            BtnDelete.Attributes.Add("onclick", "if(confirm('是否確定刪除本筆資料的設定?')) return confirm('確定要永久刪除本筆資料的設定?'); else return false;")
            btnSetAcmWordNumPayName.Attributes.Add("onclick", "if(confirm('是否確定將本畫面資料套用同動支編號且同廠商名稱??')) return confirm('是否確定將本畫面資料套用同動支編號且同廠商名稱?'); else return false;")
            btnSetAcmWordNum.Attributes.Add("onclick", "if(confirm('是否確定將本畫面資料套用同動支編號?')) return confirm('是否確定將本畫面資料套用同動支編號?'); else return false;")
            ' The word number is HTML-encoded because it is shown as label text. The numeric parts
            ' go through Val, so missing or non-numeric values become 0. For example, acmWordNum
            ' "A12", acmNo1 "003" and no acpPayNo give "A12-3-0".
            LBAcmWordNum.Text = HttpUtility.HtmlEncode(objNVCParams("acmWordNum") & "") & "-" & Val(objNVCParams("acmNo1") & "") & "-" & Val(objNVCParams("acpPayNo") & "")
            ' This query value is only a first guess. SetData overwrites it when a stored row
            ' exists, and ClearCtrlData empties it when none does, after which LoadData refills it
            ' URL-decoded and marks it pink.
            TBOulName.Text = objNVCParams("acmPayName") & "" '廠商名稱
            TBacmMemo.Text = HttpUtility.UrlDecode(objNVCParams("acmMemo") & "", System.Text.Encoding.UTF8) '摘要
            ' LoadData must run before BtnSaveStatus so the loaded values are in place when the
            ' controls are disabled.
            LoadData()
            BtnSaveStatus()
        End If
    End Sub

    ''' <summary>
    ''' PreRender runs after every click handler in the request, so the lock decided here overrides
    ''' the button states set by BtnAddStatus or BtnSaveStatus. It also sees the review state that
    ''' was just saved or loaded.
    ''' </summary>
    Private Sub FrmSubsidyData_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' The check box value is compared as the text "True". Any other value, including an empty
        ' one, counts as not reviewed.
        Dim str審核狀態 As String = IIf(MyWebTools.ObjCtrlTool.GetCtrlVal("CBAccPass") = "True", "1", "0")
        ' Outside review mode ("2"), a reviewed record cannot be added, edited or deleted from
        ' this page. In review mode the buttons stay as the handlers left them.
        If objNVCParams("mod") & "" <> "2" AndAlso str審核狀態 = "1" Then
            BtnAdd.Enabled = False : BtnEdit.Enabled = False : BtnDelete.Enabled = False
            LBMsg.Text = "本筆資料已被會計審核，無法異動。"
        Else
            LBMsg.Text = ""
        End If
        ' Val turns an empty hidden case number into 0. Zero means no ficSubsidyData row has been
        ' saved for this voucher yet.
        Dim intPrjCaseNo As Integer = Val(MyWebTools.ObjCtrlTool.GetCtrlVal("TBPrjCaseNo"))
        If intPrjCaseNo > 0 Then
            ' The count uses the key "year:caseNo", for example year 112 and case 5 give "112:5".
            ' A count above 1 means several vouchers point at the same ficSubsidyData row, which
            ' happens after batch apply, so editing one changes all of them.
            Dim intGrpSetRowCnt = CDCFun.GetActPrjDataInRelTable("RelActSubSidyDtl", intDefPrjYear & ":" & intPrjCaseNo)
            If intGrpSetRowCnt > 1 Then
                LBGrpSetMsg.Text = "本筆資料設定內容有其他核銷資料套用，如果修改本資料，其他資料內容也會同時異動。<BR>如果要修改且不影響其他設定內容，請先刪除後再進行修改。"
            End If
            ' Batch apply is offered only in read mode (Save disabled) with a saved case. It
            ' therefore always copies the stored, displayed settings rather than half-edited ones.
            If BtnSave.Enabled = False Then
                btnSetAcmWordNum.Enabled = True
                btnSetAcmWordNumPayName.Enabled = True
            Else
                btnSetAcmWordNum.Enabled = False
                btnSetAcmWordNumPayName.Enabled = False
            End If

        Else
            btnSetAcmWordNum.Enabled = False
            btnSetAcmWordNumPayName.Enabled = False
        End If

    End Sub

#End Region
#Region "基本函數"

#Region "讀取資料"

    ''' <summary>
    ''' Fetches the row for the current voucher and pushes it into the controls. Vendor name and
    ''' memo then fall back to the URL-decoded query values when they are still empty, and a pink
    ''' background shows that the value did not come from the database.
    ''' </summary>
    Private Sub LoadData()
        '取資料
        Dim objDT = GetDataTable()
        '顯示資料
        SetData(objDT)
        '廠商名稱
        With TBOulName
            If .Text = "" Then
                .BackColor = Color.LightPink
                .Text = HttpUtility.UrlDecode(objNVCParams("acmPayName") & "", System.Text.Encoding.UTF8) '廠商名稱
            Else
                .BackColor = Color.White
            End If
        End With
        '摘要
        With TBacmMemo
            If .Text = "" Then
                .BackColor = Color.LightPink
                .Text = HttpUtility.UrlDecode(objNVCParams("acmmemo") & "", System.Text.Encoding.UTF8) '摘要
            Else
                .BackColor = Color.White
            End If
        End With
    End Sub

    ''' <summary>
    ''' The voucher key built from the parameters selects the link rows. SetData reads both
    ''' ficSubsidyData and RelActSubSidyDtl column names from the first row, so this table carries
    ''' the columns of both.
    ''' </summary>
    Private Function GetDataTable() As DataTable
        Dim strActKeys As String = DB.BeltaLor.DAT.BeltaLor.GetActKeys(objNVCParams)
        Dim objReturnDT As DataTable = DB.BeltaLor.DAT.DAL.RelActSubSidyDtl.GetSelectDT(strActKeys)
        Return objReturnDT
    End Function

#End Region

#Region "資料收集"

    ''' <summary>
    ''' Builds a one-row table in the ficSubsidyData layout from the form. If the hidden case number
    ''' is still 0, a number is taken from GetDbTableYearInc for the current year and written back
    ''' to TBPrjCaseNo. RelActSubSidyDtlCollection and RelSubSidyMemoCollection then read the same
    ''' number, so this must run first.
    ''' </summary>
    Private Function DataCollection()
        Dim objReturnDT As DataTable = DB.BeltaLor.DAT.DAL.ficSubsidyData.GetEmptyDT()
        Dim objDR = objReturnDT.NewRow
        objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjYear) = intDefPrjYear
        Dim intPrjCaseNo As Integer = Val(MyWebTools.ObjCtrlTool.GetCtrlVal("TBPrjCaseNo"))
        If intPrjCaseNo = 0 Then
            intPrjCaseNo = ToolsFun.MsDbFun.GetDbTableYearInc("ficSubsidyData", "prjYear", intDefPrjYear, DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjCaseNo, 1)
            MyWebTools.ObjCtrlTool.SetCtrlVal("TBPrjCaseNo", intPrjCaseNo)
        End If
        objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjCaseNo) = intPrjCaseNo
        objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.OulName) = MyWebTools.ObjCtrlTool.GetCtrlVal("TBOulName")
        objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.acmMemo) = MyWebTools.ObjCtrlTool.GetCtrlVal("TBacmMemo")
        ' The editable fields are filled by a separate routine because BatchUpateData also applies
        ' it to rows loaded from the database. That routine therefore must not touch key columns.
        DataSettingCollection(objDR)
        objReturnDT.Rows.Add(objDR)
        Return objReturnDT
    End Function

    ''' <summary>
    ''' Copies every editable field from the controls into the given row. Check box values are
    ''' converted with ConvetBoolenToRptString. Key columns are left alone, so the same routine
    ''' works for a fresh row and for an existing row being overwritten.
    ''' </summary>
    Private Sub DataSettingCollection(ByRef parDataRow As DataRow)
        With parDataRow
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.OulName) = MyWebTools.ObjCtrlTool.GetCtrlVal("TBOulName")
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.acmMemo) = MyWebTools.ObjCtrlTool.GetCtrlVal("TBacmMemo")
            '補助單位
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.subsidy_y) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(MyWebTools.ObjCtrlTool.GetCtrlVal("CBsubsidy_y") & "")
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.subsidy_n) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(MyWebTools.ObjCtrlTool.GetCtrlVal("CBsubsidy_n") & "")
            '計畫執行情形
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.finish_y) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(MyWebTools.ObjCtrlTool.GetCtrlVal("CBfinish_y") & "")
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.finish_n) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(MyWebTools.ObjCtrlTool.GetCtrlVal("CBfinish_n") & "")
            '是否納入受補助單位預算
            Dim str_bgt As String = MyWebTools.ObjCtrlTool.GetCtrlVal("CBbgt") & ""
            ' When CBbgt is checked, both budget columns are written empty whatever the yes/no
            ' boxes hold. Otherwise each box is converted separately.
            If str_bgt = "True" Then
                .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.bgt_y) = ""
                .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.bgt_n) = ""
            Else
                .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.bgt_y) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(MyWebTools.ObjCtrlTool.GetCtrlVal("CBbgt_y") & "")
                .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.bgt_n) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(MyWebTools.ObjCtrlTool.GetCtrlVal("CBbgt_n") & "")
            End If
            '計畫未完成原因
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.unfinishmemo) = MyWebTools.ObjCtrlTool.GetCtrlVal("TBunfinishmemo") & ""
            '是否派員就地抽查
            str_bgt = MyWebTools.ObjCtrlTool.GetCtrlVal("CBcheck") & ""
            ' The on-site check pair follows the same rule: CBcheck checked writes both check
            ' columns empty.
            If str_bgt = "True" Then
                .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.check_y) = ""
                .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.check_n) = ""
            Else
                .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.check_y) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(MyWebTools.ObjCtrlTool.GetCtrlVal("CBcheck_y") & "")
                .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.check_n) = DB.BeltaLor.DAT.BeltaLor.ConvetBoolenToRptString(MyWebTools.ObjCtrlTool.GetCtrlVal("CBcheck_n") & "")
            End If
            '備註
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.memo1) = MyWebTools.ObjCtrlTool.GetCtrlVal("TBmemo1")
            '應依據法院命令、法官指示、檢察官指示或同級機關之協力事件
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.subsidykind) = IIf(MyWebTools.ObjCtrlTool.GetCtrlVal("CBsubsidykind") & "" = "True", "1", "0")


            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.PassFlag) = IIf(MyWebTools.ObjCtrlTool.GetCtrlVal("CBAccPass") & "" = "True", "1", "0")
            ' SetData stores the review date and user in the tooltip as "date│user". The stored
            ' pair is kept only when the separator is present and something besides it remains.
            ' For example, "X│Y" keeps X and Y, while "│" (both stored values empty) or an empty
            ' tooltip falls back to today and the login user.
            Dim strMyToolTip As String = MyWebTools.ObjCtrlTool.GetCtrlToolTip("CBAccPass")
            Dim strPassDate As String = ""
            Dim strPassUser As String = ""
            If strMyToolTip.IndexOf("│") >= 0 AndAlso strMyToolTip.Replace("│", "") <> "" Then
                strPassDate = strMyToolTip.Split("│")(0)
                strPassUser = strMyToolTip.Split("│")(1)
            Else
                strPassDate = Format(Now, "yyyy/MM/dd")
                strPassUser = strDefLoginUserName
            End If
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.PassUser) = strPassUser
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.PassDate) = strPassDate
            ' Copies whatever ModifyDTime the row already holds. For a fresh row from
            ' DataCollection, this code does not set one.
            .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.PassDTime) = .Item(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.ModifyDTime)
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the comma list of memo keys linked to this voucher and case, and stores it in
    ''' TBMemoKeys for RelSubSidyMemoCollection to split on save. For example, rows with MemoKeys 3
    ''' and 7 give "3,7". It reads TBPrjCaseNo, so that field must already be filled.
    ''' </summary>
    Private Sub LoadRelSubSidyMemo()
        Dim intPrjCaseNo As Integer = Val(MyWebTools.ObjCtrlTool.GetCtrlVal("TBPrjCaseNo"))
        Dim strActKeys As String = DB.BeltaLor.DAT.BeltaLor.GetActKeys(objNVCParams)
        Dim strPrjCaseKeys As String = intDefPrjYear & ":" & intPrjCaseNo
        Dim objRelMemoTable As DataTable = DB.BeltaLor.DAT.DAL.RelSubSidyMemo.GetSelectDT(strActKeys, strPrjCaseKeys)
        Dim strMemoKeysList As String = ""
        For Each objRelMemoRow As DataRow In objRelMemoTable.Rows
            ' In VB a string compared with Nothing is compared with "", so this is a non-empty
            ' test. Commas therefore go only between items.
            If strMemoKeysList <> Nothing Then
                strMemoKeysList &= ","
            End If
            strMemoKeysList &= objRelMemoRow("MemoKeys")
        Next
        MyWebTools.ObjCtrlTool.SetCtrlVal("TBMemoKeys", strMemoKeysList)
    End Sub

    ''' <summary>
    ''' Turns the comma list in TBMemoKeys back into link rows and skips empty items. For example,
    ''' "3,,7" gives two rows and an empty list gives an empty table. Each row carries the voucher
    ''' key and "year:caseNo", with the case number read after DataCollection may have assigned it.
    ''' </summary>
    Private Function RelSubSidyMemoCollection() As DataTable
        Dim objReturnDT As DataTable = DB.BeltaLor.DAT.DAL.RelSubSidyMemo.GetEmptyDT()

        Dim strMemoKeyss As String = MyWebTools.ObjCtrlTool.GetCtrlVal("TBMemoKeys")
        Dim strMemoKeyarr As String() = strMemoKeyss.Split(",")
        For i As Integer = 0 To UBound(strMemoKeyarr)
            If strMemoKeyarr(i) <> "" Then
                Dim objDR = objReturnDT.NewRow
                objDR(DB.BeltaLor.DAT.DataModule.RelSubSidyMemo.TableColName.ActKeys) = DB.BeltaLor.DAT.BeltaLor.GetActKeys(objNVCParams)
                objDR(DB.BeltaLor.DAT.DataModule.RelSubSidyMemo.TableColName.PrjCaseKeys) = intDefPrjYear & ":" & MyWebTools.ObjCtrlTool.GetCtrlVal("TBPrjCaseNo")
                objDR(DB.BeltaLor.DAT.DataModule.RelSubSidyMemo.TableColName.MemoKeys) = strMemoKeyarr(i)
                objReturnDT.Rows.Add(objDR)
            End If
        Next
        Return objReturnDT
    End Function

    ''' <summary>
    ''' Only the first row is shown. With no rows, every control is cleared instead.
    ''' </summary>
    Private Sub SetData(ByVal parDT As DataTable)
        If parDT.Rows.Count > 0 Then
            Dim objDR As DataRow = parDT.Rows(0)
            ' Writing the stored case number into the hidden field makes later saves reuse this
            ' case instead of allocating a new one.
            MyWebTools.ObjCtrlTool.SetCtrlVal("TBPrjCaseNo", objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjCaseNo))
            MyWebTools.ObjCtrlTool.SetCtrlVal("TBOulName", objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.OulName))
            MyWebTools.ObjCtrlTool.SetCtrlVal("TBacmMemo", objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.acmMemo))
            '補助單位
            MyWebTools.ObjCtrlTool.SetCtrlVal("CBsubsidy_y", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.subsidy_y) & ""))
            MyWebTools.ObjCtrlTool.SetCtrlVal("CBsubsidy_n", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.subsidy_n) & ""))
            '計畫執行情形
            MyWebTools.ObjCtrlTool.SetCtrlVal("CBfinish_y", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.finish_y) & ""))
            MyWebTools.ObjCtrlTool.SetCtrlVal("CBfinish_n", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.finish_n) & ""))
            '是否納入受補助單位預算
            Dim str_bgt As String = objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.bgt_y) & ""
            ' A stored bgt_y of "-1" is shown as CBbgt checked with both yes/no boxes cleared. Any
            ' other value is shown through the two boxes.
            If str_bgt = "-1" Then
                MyWebTools.ObjCtrlTool.SetCtrlVal("CBbgt_y", False)
                MyWebTools.ObjCtrlTool.SetCtrlVal("CBbgt_n", False)
                MyWebTools.ObjCtrlTool.SetCtrlVal("CBbgt", True)
            Else
                MyWebTools.ObjCtrlTool.SetCtrlVal("CBbgt_y", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.bgt_y) & ""))
                MyWebTools.ObjCtrlTool.SetCtrlVal("CBbgt_n", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.bgt_n) & ""))
            End If
            MyWebTools.ObjCtrlTool.SetCtrlVal("TBunfinishmemo", objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.unfinishmemo) & "")
            '是否派員就地抽查
            str_bgt = objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.check_y) & ""
            ' The same "-1" convention applies to check_y and the CBcheck box.
            If str_bgt = "-1" Then
                MyWebTools.ObjCtrlTool.SetCtrlVal("CBcheck_y", False)
                MyWebTools.ObjCtrlTool.SetCtrlVal("CBcheck_n", False)
                MyWebTools.ObjCtrlTool.SetCtrlVal("CBcheck", True)
            Else
                MyWebTools.ObjCtrlTool.SetCtrlVal("CBcheck_y", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.check_y) & ""))
                MyWebTools.ObjCtrlTool.SetCtrlVal("CBcheck_n", DB.BeltaLor.DAT.BeltaLor.ConvetRptStringToBoolen(objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.check_n) & ""))
            End If
            '備註
            MyWebTools.ObjCtrlTool.SetCtrlVal("TBmemo1", objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.memo1) & "")
            '應依據法院命令、法官指示、檢察官指示或同級機關之協力事件
            MyWebTools.ObjCtrlTool.SetCtrlVal("CBsubsidykind", objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.subsidykind))

            ' Val maps "1" to 1 and an empty or null flag to 0.
            MyWebTools.ObjCtrlTool.SetCtrlVal("CBAccPass", Val(objDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.PassFlag) & ""))
            ' The "date│user" tooltip is how the original reviewer survives a round trip.
            ' DataSettingCollection and RelActSubSidyDtlCollection split it back out.
            MyWebTools.ObjCtrlTool.SetCtrlToolTip("CBAccPass", objDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.PassDate) & "│" & objDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.PassUser))
            '載入關聯資料
            LoadRelSubSidyMemo()
            '載入附件資料
            Dim objFileManager As Sys.FileUploadManager.ServerControl.FileUploadManagerX = FindControl("FileUploadManagerX1")
            ' An empty attachFilesCode starts a fresh attachment set. Otherwise the stored set is
            ' loaded by its code, and the read-only list shows the same code. BtnSave later stores
            ' the manager's Key back into attachFilesCode.
            If objFileManager IsNot Nothing Then
                If objDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.attachFilesCode) & "" = "" Then
                    objFileManager.Start()
                Else
                    objFileManager.LoadKey(objDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.attachFilesCode) & "")
                End If
            End If
            Dim objFileList As Sys.FileUploadManager.ServerControl.FileUploadedList = FindControl("FileUploadedList1")
            If objFileList IsNot Nothing Then
                objFileList.Key = objDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.attachFilesCode) & ""
            End If
        Else
            'DB無值清空UI
            ClearCtrlData()
        End If
    End Sub

    '清空資料
    Private Sub ClearCtrlData()
        ' TBPrjCaseNo is not touched here. Clearing the review tooltip makes the next save stamp
        ' today's date and the login user.
        MyWebTools.ObjCtrlTool.SetCtrlVal("TBacmMemo", "")
        MyWebTools.ObjCtrlTool.SetCtrlVal("TBOulName", "")
        '補助單位
        MyWebTools.ObjCtrlTool.SetCtrlVal("CBsubsidy_y", False)
        MyWebTools.ObjCtrlTool.SetCtrlVal("CBsubsidy_n", False)
        '計畫執行情形
        MyWebTools.ObjCtrlTool.SetCtrlVal("CBfinish_y", False)
        MyWebTools.ObjCtrlTool.SetCtrlVal("CBfinish_n", False)
        '是否納入受補助單位預算
        MyWebTools.ObjCtrlTool.SetCtrlVal("CBbgt_y", False)
        MyWebTools.ObjCtrlTool.SetCtrlVal("CBbgt_n", False)
        MyWebTools.ObjCtrlTool.SetCtrlVal("CBbgt", False)
        '計畫未完成原因
        MyWebTools.ObjCtrlTool.SetCtrlVal("TBunfinishmemo", "")
        '是否派員就地抽查
        MyWebTools.ObjCtrlTool.SetCtrlVal("CBcheck_y", False)
        MyWebTools.ObjCtrlTool.SetCtrlVal("CBcheck_n", False)
        MyWebTools.ObjCtrlTool.SetCtrlVal("CBcheck", False)
        '備註
        MyWebTools.ObjCtrlTool.SetCtrlVal("TBmemo1", "")
        '應依據法院命令、法官指示、檢察官指示或同級機關之協力事件
        MyWebTools.ObjCtrlTool.SetCtrlVal("CBsubsidykind", False)

        MyWebTools.ObjCtrlTool.SetCtrlVal("CBAccPass", False)
        MyWebTools.ObjCtrlTool.SetCtrlToolTip("CBAccPass", "")
        MyWebTools.ObjCtrlTool.SetCtrlVal("TBMemoKeys", "")

        '清空附件
        Dim objFileManager As Sys.FileUploadManager.ServerControl.FileUploadManagerX = FindControl("FileUploadManagerX1")
        ' Starting the manager discards any attachment set that was shown before.
        If objFileManager IsNot Nothing Then objFileManager.Start()
    End Sub

    ''' <summary>
    ''' Builds the single link row that ties the voucher key to "year:caseNo". Create and modify
    ''' times are set to the same "yyyy/MM/dd HH:mm:ss" stamp. It uses the same case-number
    ''' allocation as DataCollection, so whichever runs first assigns the number and the other reads
    ''' it back from TBPrjCaseNo.
    ''' </summary>
    Private Function RelActSubSidyDtlCollection()
        Dim objReturnDT As DataTable = DB.BeltaLor.DAT.DAL.RelActSubSidyDtl.GetEmptyDT()
        Dim objNewDR As DataRow = objReturnDT.NewRow()
        objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.ActKeys) = DB.BeltaLor.DAT.BeltaLor.GetActKeys(objNVCParams)
        Dim intPrjCaseNo As Integer = Val(MyWebTools.ObjCtrlTool.GetCtrlVal("TBPrjCaseNo"))
        If intPrjCaseNo = 0 Then
            intPrjCaseNo = ToolsFun.MsDbFun.GetDbTableYearInc("ficSubsidyData", "prjYear", intDefPrjYear, DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjCaseNo, 1)
            MyWebTools.ObjCtrlTool.SetCtrlVal("TBPrjCaseNo", intPrjCaseNo)
        End If
        objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.PrjCaseKeys) = intDefPrjYear & ":" & intPrjCaseNo
        objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.CreateUser) = strDefLoginUserName
        objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.CreateDTime) = Format(Now, "yyyy/MM/dd HH:mm:ss")
        objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.ModifyUser) = strDefLoginUserName
        objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.ModifyDTime) = objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.CreateDTime)
        ' The review flag and the "date│user" split follow the same rules as in
        ' DataSettingCollection.
        objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.PassFlag) = IIf(MyWebTools.ObjCtrlTool.GetCtrlVal("CBAccPass") & "" = "True", "1", "0")
        Dim strMyToolTip As String = MyWebTools.ObjCtrlTool.GetCtrlToolTip("CBAccPass")
        Dim strPassDate As String = ""
        Dim strPassUser As String = ""
        If strMyToolTip.IndexOf("│") >= 0 AndAlso strMyToolTip.Replace("│", "") <> "" Then
            strPassDate = strMyToolTip.Split("│")(0)
            strPassUser = strMyToolTip.Split("│")(1)
        Else
            strPassDate = Format(Now, "yyyy/MM/dd")
            strPassUser = strDefLoginUserName
        End If
        objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.PassUser) = strPassUser
        objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.PassDate) = strPassDate
        ' The review time equals the creation time of this row, since ModifyDTime was copied from
        ' CreateDTime.
        objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.PassDTime) = objNewDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.ModifyDTime)
        objReturnDT.Rows.Add(objNewDR)
        Return objReturnDT
    End Function


#End Region

#Region "資料處理"

    Private Sub CheckRelActSubSidyDtlDT(ByRef parDT As DataTable)

    End Sub

    ''' <summary>
    ''' Fills in any row whose year or case number is missing or zero. Val of a null column joined
    ''' with "" is 0, so nulls count as missing too.
    ''' </summary>
    Private Sub CheckficSubsidyDataDT(ByRef parDT As DataTable)
        If parDT.Rows.Count > 0 Then
            For Each objDR As DataRow In parDT.Rows
                If Val(objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjYear) & "") = 0 Then
                    objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjYear) = intDefPrjYear
                End If
                If Val(objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjCaseNo) & "") = 0 Then
                    objDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjCaseNo) = ToolsFun.MsDbFun.GetDbTableYearInc("ficSubsidyData", "prjYear", intDefPrjYear, DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjCaseNo, 1)
                End If
            Next
        End If

    End Sub
#End Region

#End Region

#Region "按鈕事件"
    '取消
    Protected Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        ' Re-locks the form and reloads from the database, which discards anything typed since
        ' Edit or Add.
        BtnSaveStatus()
        LoadData()
    End Sub

    '儲存
    Protected Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' Collection order matters: DataCollection assigns the case number and the next two
        ' collectors reuse it from TBPrjCaseNo. If validation then fails, the assigned number
        ' stays in TBPrjCaseNo and the next attempt reuses it.
        Dim objUpdateDT As DataTable = DataCollection()
        Dim objActRelDT As DataTable = RelActSubSidyDtlCollection()
        Dim objMemoDT As DataTable = RelSubSidyMemoCollection()

        Dim strMsg As String = CheckInputData(objUpdateDT)
        If strMsg <> "" Then
            MyWebTools.WebMsgBox.Show(strMsg)
            Exit Sub
        End If

        Dim objSqlCn As SqlConnection
        Dim objSqlCm As SqlCommand
        Dim SqlTrans As SqlTransaction
        ' CheckConnection fills the command, transaction and connection. The returned flag decides
        ' whether this handler closes and disposes them at the end.
        Dim blnConnClose As Boolean = MyDBTools.DBSQLTool.CheckConnection(objSqlCm, SqlTrans, objSqlCn)

        Try
            Dim strAttachFilesCode As String = ""
            '寫入附件檔案
            Dim objFileUploadManagerX1 As Sys.FileUploadManager.ServerControl.FileUploadManagerX = Me.FindControl("FileUploadManagerX1")
            ' Attachments are saved inside the same transaction. The manager's Key is then stored
            ' as attachFilesCode so SetData can reload the set.
            If objFileUploadManagerX1 IsNot Nothing Then
                'SaveControlData
                strAttachFilesCode = objFileUploadManagerX1.Key
                Dim strCreateUserName As String = Sys.BusinessLayer.Info.SysSessions.default_UserName
                Dim intCreateUserNo As Integer = Val(Sys.BusinessLayer.Info.SysSessions.default_UserNo)
                Dim objFileUploadManagerData As New Sys.FileUploadManager.FileUploadManagerData With {.CreateUserName = strCreateUserName,
                    .CreateUserNo = intCreateUserNo}
                objFileUploadManagerX1.Save(objFileUploadManagerData, SqlTrans)
            End If
            If objActRelDT.Columns.Contains("attachFilesCode") AndAlso objActRelDT.Rows.Count > 0 Then
                objActRelDT.Rows(0).Item("attachFilesCode") = strAttachFilesCode
            End If

            '寫回資料庫
            DB.BeltaLor.DAT.DAL.ficSubsidyData.AutoUpdateDataToDBSrv(objUpdateDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Delete, objSqlCm, objSqlCn, SqlTrans)
            DB.BeltaLor.DAT.DAL.ficSubsidyData.AutoUpdateDataToDBSrv(objUpdateDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert, objSqlCm, objSqlCn, SqlTrans)
            DB.BeltaLor.DAT.DAL.RelActSubSidyDtl.AutoUpdateDataToDBSrv(objActRelDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Delete, objSqlCm, objSqlCn, SqlTrans)
            DB.BeltaLor.DAT.DAL.RelActSubSidyDtl.AutoUpdateDataToDBSrv(objActRelDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert, objSqlCm, objSqlCn, SqlTrans)

            DB.BeltaLor.DAT.DAL.RelSubSidyMemo.AutoUpdateDataToDBSrv(objMemoDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Delete, objSqlCm, objSqlCn, SqlTrans)
            DB.BeltaLor.DAT.DAL.RelSubSidyMemo.AutoUpdateDataToDBSrv(objMemoDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert, objSqlCm, objSqlCn, SqlTrans)

            ' The commit comes before AccPass, which is called without a transaction and therefore
            ' opens and commits its own.
            SqlTrans.Commit()
            '執行審核
            AccPass(objActRelDT)
            BtnSaveStatus()
            LoadData()
        Catch ex As Exception
            ' SqlTransaction.Connection becomes Nothing after a commit or rollback. An error
            ' raised after the commit, for example in AccPass or LoadData, therefore skips the
            ' rollback.
            If SqlTrans.Connection IsNot Nothing Then SqlTrans.Rollback()
            MyWebTools.WebMsgBox.Show(ex.Message)
        End Try
        If blnConnClose = True Then
            objSqlCm.Dispose()
            SqlTrans.Dispose()
            objSqlCn.Close()
            objSqlCn.Dispose()
        End If
    End Sub

    '刪除
    Protected Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        '收集資料
        Dim objActRelDT As DataTable = RelActSubSidyDtlCollection()

        ' Only the link row and its report data are removed. The ficSubsidyData row and the memo
        ' links stay in the database.
        If objActRelDT.Rows.Count > 0 Then
            Dim objSqlCn As SqlConnection
            Dim objSqlCm As SqlCommand
            Dim objSqlTrans As SqlTransaction
            Dim blnConnClose As Boolean = MyDBTools.DBSQLTool.CheckConnection(objSqlCm, objSqlTrans, objSqlCn)
            Try
                DB.BeltaLor.DAT.DAL.RelActSubSidyDtl.AutoUpdateDataToDBSrv(objActRelDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Delete, objSqlCm, objSqlCn, objSqlTrans)
                For intRowCnt As Integer = 0 To objActRelDT.Rows.Count - 1
                    ' Report data for the voucher and case pair is removed in the same transaction
                    ' as the link row, so both succeed or fail together.
                    DB.BeltaLor.DAT.BeltaLor.AutoDelReport7Data(objActRelDT.Rows(0)("ActKeys"), objActRelDT.Rows(0)("PrjCaseKeys"), objSqlCn, objSqlTrans)
                Next
                objSqlTrans.Commit()
                BtnSaveStatus()
                MyWebTools.WebMsgBox.Show("資料設定刪除成功。")
                LoadData()
            Catch ex As Exception
                If objSqlTrans.Connection IsNot Nothing Then objSqlTrans.Rollback()
                MyWebTools.WebMsgBox.Show(ex.Message)
            End Try
            If blnConnClose = True Then
                objSqlCm.Dispose()
                objSqlTrans.Dispose()
                objSqlCn.Close()
                objSqlCn.Dispose()
            End If
        Else
            MyWebTools.WebMsgBox.Show("無資料可以刪除。")
        End If
    End Sub

    '修改
    Protected Sub BtnEdit_Click(sender As Object, e As EventArgs) Handles BtnEdit.Click
        ' Edit unlocks the form, fills the memo picker and reloads the stored values, so changes
        ' start from what is in the database.
        BtnAddStatus()
        LoadSpeedMemoPickerData()
        LoadData()
    End Sub

    '新增
    Protected Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAdd.Click
        ' Add only unlocks the controls. They keep whatever was shown, and Save replaces any
        ' stored rows under the same keys.
        BtnAddStatus()
    End Sub

    ''' <summary>
    ''' Puts the form into edit mode. In review mode ("2"), AutoPostBack is switched off so toggling
    ''' the box while editing does not trigger an immediate review, and the box starts checked so
    ''' saving marks the record reviewed. In other modes it starts unchecked and disabled, so a save
    ''' writes PassFlag "0".
    ''' </summary>
    Private Sub BtnAddStatus()
        BtnAdd.Enabled = False
        BtnEdit.Enabled = False
        BtnDelete.Enabled = False
        BtnSave.Enabled = True
        BtnCancel.Enabled = True
        If objNVCParams("mod") & "" = "2" Then
            CBAccPass.AutoPostBack = False
            CBAccPass.Enabled = True
            CBAccPass.Checked = True
            TBOulName.Enabled = True
            TBacmMemo.Enabled = True
            btnCopy.Disabled = False
            MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBOulName", True)
            MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBacmMemo", True)

        Else
            CBAccPass.Enabled = False
            CBAccPass.Checked = False
            TBOulName.Enabled = False
            TBacmMemo.Enabled = False
            btnCopy.Disabled = True
            MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBOulName", False)
            MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBacmMemo", False)
        End If

        MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBOulName", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBacmMemo", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBsubsidy_y", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBsubsidy_n", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBfinish_y", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBfinish_n", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBbgt_y", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBbgt_n", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBunfinishmemo", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBcheck_y", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBcheck_n", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBmemo1", True)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBsubsidykind", True)
        ' The upload control is shown only while editing. In read mode the list shows the stored
        ' files instead.
        FileUploadManagerX1.Visible = True
        FileUploadedList1.Visible = False
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("btnOpenMemo", True) '用JQ 顯示memoPicker
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("btnCopy", True)
    End Sub

    ''' <summary>
    ''' Puts the form into read mode. In review mode CBAccPass keeps AutoPostBack on, so ticking it
    ''' posts back at once and CBAccPass_CheckedChanged records the review without pressing Save.
    ''' </summary>
    Private Sub BtnSaveStatus()
        BtnAdd.Enabled = True
        BtnEdit.Enabled = True
        BtnDelete.Enabled = True
        BtnSave.Enabled = False
        BtnCancel.Enabled = False
        If objNVCParams("mod") & "" = "2" Then
            CBAccPass.AutoPostBack = True
            CBAccPass.Enabled = True
        Else
            CBAccPass.AutoPostBack = False
            CBAccPass.Enabled = False
        End If
        FileUploadManagerX1.Visible = False
        FileUploadedList1.Visible = True
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBOulName", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBacmMemo", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBsubsidy_y", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBsubsidy_n", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBfinish_y", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBfinish_n", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBbgt_y", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBbgt_n", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBunfinishmemo", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBcheck_y", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBcheck_n", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("TBmemo1", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("CBsubsidykind", False)
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("btnOpenMemo", False) '用JQ 顯示memoPicker
        MyWebTools.ObjCtrlTool.SetCtrlEnabled("btnCopy", False)
        ' Hides the memo picker that Edit may have shown.
        Table2.Visible = False
    End Sub

#End Region

#Region "多筆套用相關設定"
    ''' <summary>
    ''' CheckedChanged can also fire during other postbacks when the box state differs from view
    ''' state. The review is therefore recorded only when the form's event target
    ''' (postEventSourceID) is this check box, and not while the ViewState work status is add or
    ''' edit.
    ''' </summary>
    Protected Sub CBAccPass_CheckedChanged(sender As Object, e As EventArgs) Handles CBAccPass.CheckedChanged
        If Me.ViewState("strWorkStatus") <> "add" AndAlso Me.ViewState("strWorkStatus") <> "edit" Then
            If Request.Form(postEventSourceID) = CBAccPass.UniqueID Then
                ' A fresh link row carries the current check state and the review date and user
                ' from the tooltip. A success message is shown only when AccPass returns "Y".
                Dim objActRelDT As DataTable = RelActSubSidyDtlCollection()
                Dim strPassFlagStr As String = AccPass(objActRelDT)
                If strPassFlagStr = "Y" Then
                    If CBAccPass.Checked = True Then
                        MyWebTools.WebMsgBox.Show("審核成功。")
                    Else
                        MyWebTools.WebMsgBox.Show("取消審核成功。")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the review fields of the link rows and, depending on configuration, copies the data
    ''' to the report table. When blnConnClose is True, this method owns the connection and commits,
    ''' rolls back and disposes it. When it is False, as with the caller-supplied transaction from
    ''' BatchUpateData, it leaves the commit to the caller and rethrows errors. It returns "Y", "N",
    ''' or a message when the table is empty.
    ''' </summary>
    Private Function AccPass(ByRef parDT As DataTable, Optional ByVal parSqlCm As SqlCommand = Nothing, Optional ByVal parSqlTrans As SqlTransaction = Nothing, Optional ByVal parSqlCn As SqlConnection = Nothing) As String
        If parDT.Rows.Count > 0 Then
            Dim blnConnClose As Boolean = MyDBTools.DBSQLTool.CheckConnection(parSqlCm, parSqlTrans, parSqlCn)

            ' A missing or empty setting, or "1", sends the data to the report table. Any other
            ' value skips that step.
            Dim strSendFicDataToReportTable As String = MyWebTools.ConfigTool.GetAppSettingVal("SendFicDataToReportTable")

            Try
                DB.BeltaLor.DAT.DAL.RelActSubSidyDtl.AutoUpdateDataToDBSrv(parDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Update, parSqlCm, parSqlCn, parSqlTrans)
                If String.IsNullOrEmpty(strSendFicDataToReportTable) OrElse strSendFicDataToReportTable = "1" Then
                    DB.BeltaLor.DAT.BeltaLor.AutoSavePassDataToReport7(parDT.Rows(0)("actKeys"), parDT.Rows(0)("prjCaseKeys"), parSqlCn, parSqlTrans)
                End If
                If blnConnClose = True Then
                    parSqlTrans.Commit()
                End If
                ' Assigning to the function name sets the return value, which is returned when the
                ' Try block ends.
                AccPass = "Y"
            Catch ex As Exception
                If blnConnClose = True Then
                    parSqlTrans.Rollback()
                Else
                    ' With a caller-owned transaction the exception propagates, so the caller's
                    ' catch performs the rollback and no "N" is returned.
                    Throw
                End If
                MyWebTools.WebMsgBox.Show(ex.Message)
                AccPass = "N"
            Finally
                If blnConnClose = True Then
                    parSqlCm.Dispose()
                    parSqlTrans.Dispose()
                    parSqlCn.Close()
                    parSqlCn.Dispose()
                End If
            End Try
        Else
            ' This message is neither "Y" nor "N", so CBAccPass_CheckedChanged shows no success
            ' text for it.
            Return "無資料可以審核。"
        End If
    End Function
#End Region

#Region "檢測資料"
    ''' <summary>
    ''' Returns numbered messages joined by new lines, or an empty string when the data passes. All
    ''' rules are skipped in review mode ("2"). A column counts as set when its stored string is
    ''' non-empty. For example, both finish columns empty plus bgt_n set with memo1 empty gives two
    ''' messages numbered (1) and (2).
    ''' </summary>
    Private Function CheckInputData(ByRef parDT As DataTable)
        Dim strReturnTitle As String = ""
        Dim intMsgRowCnt As Integer = 0
        Dim strMsgRow As String = ""
        If parDT.Rows.Count > 0 Then
            For i As Integer = 0 To parDT.Rows.Count - 1
                If objNVCParams("mod") & "" <> "2" Then
                    If parDT.Rows(i)("finish_n") & "" = "" AndAlso parDT.Rows(i)("finish_y") & "" = "" Then
                        intMsgRowCnt += 1
                        strMsgRow = strMsgRow & "(" & intMsgRowCnt & ")." & "請設定「定計畫執行情形」。" & vbNewLine
                    End If
                    If parDT.Rows(i)("bgt_n") & "" = "" AndAlso parDT.Rows(i)("bgt_y") & "" = "" Then
                        intMsgRowCnt += 1
                        strMsgRow = strMsgRow & "(" & intMsgRowCnt & ")." & "請設定「是否納入受補助單位預算」。" & vbNewLine
                    End If
                    If parDT.Rows(i)("check_n") & "" = "" AndAlso parDT.Rows(i)("check_y") & "" = "" Then
                        intMsgRowCnt += 1
                        strMsgRow = strMsgRow & "(" & intMsgRowCnt & ")." & "請設定「是否派員就地抽查」。" & vbNewLine
                    End If

                    If parDT.Rows(i)("finish_n") & "" <> "" AndAlso parDT.Rows(i)("unfinishmemo") & "" = "" Then
                        intMsgRowCnt += 1
                        strMsgRow = strMsgRow & "(" & intMsgRowCnt & ")." & "因為「計畫執行情形」選「未完成」，所以「計畫未完成原因」欄位一定要輸入。" & vbNewLine
                    End If
                    ' The bgt_n and check_n rules both require memo1, so one empty memo can
                    ' produce two messages.
                    If parDT.Rows(i)("bgt_n") & "" <> "" AndAlso parDT.Rows(i)("memo1") & "" = "" Then
                        intMsgRowCnt += 1
                        strMsgRow = strMsgRow & "(" & intMsgRowCnt & ")." & "因為「是否納入受補助單位預算」選「否」，所以「備註」欄位一定要輸入。" & vbNewLine
                    End If
                    If parDT.Rows(i)("check_n") & "" <> "" AndAlso parDT.Rows(i)("memo1") & "" = "" Then
                        intMsgRowCnt += 1
                        strMsgRow = strMsgRow & "(" & intMsgRowCnt & ")." & "因為「是否派員就地抽查」選「否」，所以「備註」欄位一定要輸入。" & vbNewLine
                    End If
                End If
            Next
        End If
        Return strMsgRow
    End Function
#End Region

#Region "快速套用摘要選取區"
    ''' <summary>
    ''' Keeps only memo rows of the current year whose memoShowFlag is '1', with null treated as
    ''' '0'. The picker table is shown only when at least one row is found.
    ''' </summary>
    Private Sub LoadSpeedMemoPickerData()
        Dim CondStr As String = " And IsNull(memoShowFlag,'0')='1' "
        Dim objFindDT As DataTable = DB.BeltaLor.DAT.DAL.ficSubsidyMemo.GetSelectDT(intDefPrjYear, 0, , CondStr)
        If objFindDT.Rows.Count > 0 Then
            With Me.GridView1
                .DataSource = objFindDT
                .DataBind()
            End With
            Table2.Visible = True
        Else
            Table2.Visible = False
        End If
    End Sub
#End Region

#Region "多筆套用設定"
    Protected Sub btnSetAcmWordNum_Click(sender As Object, e As EventArgs) Handles btnSetAcmWordNum.Click
        ' Fetches every voucher row that shares this word number and applies the current settings
        ' to each one.
        Dim objActDataDT As DataTable = CDCFun.GetActDataByAcmWordNum(intDefPrjYear, objNVCParams("acmWordNum"), "7", "04")
        BatchUpateData(objActDataDT)
    End Sub

    Protected Sub btnSetAcmWordNumPayName_Click(sender As Object, e As EventArgs) Handles btnSetAcmWordNumPayName.Click
        ' Same as above, but the vendor name currently in TBOulName narrows the voucher rows as
        ' well.
        Dim objActDataDT As DataTable = CDCFun.GetActDataByAcmWordNum(intDefPrjYear, objNVCParams("acmWordNum"), "7", "04", TBOulName.Text)
        BatchUpateData(objActDataDT)
    End Sub

    ''' <summary>
    ''' Applies the form's settings to every voucher in parDT inside one transaction, committed only
    ''' after the loop. Each voucher either updates the ficSubsidyData row of the current case or
    ''' gets a newly numbered one. In both cases its link and memo rows are rewritten and its review
    ''' state is recorded through AccPass.
    ''' </summary>
    Private Sub BatchUpateData(ByRef parDT As DataTable)
        '收集資料
        Dim objUpdateDT As DataTable = DataCollection()
        Dim objActRelDT As DataTable = RelActSubSidyDtlCollection()
        Dim objMemoDT As DataTable = RelSubSidyMemoCollection()
        If objActRelDT.Rows.Count > 0 Then
            Dim objSqlCn As SqlConnection
            Dim objSqlCm As SqlCommand
            Dim objSqlTrans As SqlTransaction
            Dim blnConnClose As Boolean = MyDBTools.DBSQLTool.CheckConnection(objSqlCm, objSqlTrans, objSqlCn)

            Dim strAttachFilesCode As String = ""
            '寫入附件檔案
            Dim objFileUploadManagerX1 As Sys.FileUploadManager.ServerControl.FileUploadManagerX = Me.FindControl("FileUploadManagerX1")
            If objFileUploadManagerX1 IsNot Nothing Then
                ' Only the manager's current Key is taken here. Unlike BtnSave, no Save call is
                ' made on it.
                strAttachFilesCode = objFileUploadManagerX1.Key
            End If
            If objActRelDT.Columns.Contains("attachFilesCode") AndAlso objActRelDT.Rows.Count > 0 Then
                objActRelDT.Rows(0).Item("attachFilesCode") = strAttachFilesCode
            End If

            Try
                Dim strActKeys As String = ""
                Dim strPrjCaseKeys As String = ""

                For Each objDR As DataRow In parDT.Rows
                    ' Builds the 13-part colon-joined voucher key in the order acmYear, acmNo,
                    ' acvNo, acmNo1, acvNo1, acmNo2, acvNo2, acpPayYear, acpPayNo, acvSubNo,
                    ' acpPayNo1, acvSubNo1, acmNoPrv.
                    strActKeys = objDR("acmYear") & ":" & objDR("acmNo") & ":" & objDR("acvNo") & ":" & objDR("acmNo1") & ":" & objDR("acvNo1") & ":" & objDR("acmNo2") & ":" & objDR("acvNo2") & ":" & objDR("acpPayYear") & ":" & objDR("acpPayNo") & ":" & objDR("acvSubNo") & ":" & objDR("acpPayNo1") & ":" & objDR("acvSubNo1") & ":" & objDR("acmNoPrv")
                    ' The case key is read from the link row, which each iteration rewrites. After
                    ' a new case number is allocated, for example "112:9", later vouchers look up
                    ' case 9 within the same transaction and take the update path.
                    strPrjCaseKeys = objActRelDT.Rows(0)("prjCaseKeys") & ""
                    '將原來的資料調出來，並異動
                    If strPrjCaseKeys <> Nothing AndAlso strPrjCaseKeys.IndexOf(":") > 0 Then
                        objUpdateDT = DB.BeltaLor.DAT.DAL.ficSubsidyData.GetSelectData(intDefPrjYear, strPrjCaseKeys.Split(":")(1), Nothing, Nothing, Nothing, objSqlCm, objSqlCn, objSqlTrans)
                    End If
                    If strPrjCaseKeys <> Nothing AndAlso objUpdateDT.Rows.Count > 0 Then
                        For Each iDR As DataRow In objUpdateDT.Rows
                            ' Overwrites only the editable fields of the stored rows, so their
                            ' keys are kept.
                            DataSettingCollection(iDR)
                        Next
                        ' AcceptChanges clears the Modified state of these rows before the Update
                        ' call.
                        objUpdateDT.AcceptChanges()
                        For Each aDR As DataRow In objActRelDT.Rows
                            aDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.ActKeys) = strActKeys
                            aDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.PrjCaseKeys) = strPrjCaseKeys
                        Next
                        For Each aDR As DataRow In objMemoDT.Rows
                            aDR(DB.BeltaLor.DAT.DataModule.RelSubSidyMemo.TableColName.ActKeys) = strActKeys
                            aDR(DB.BeltaLor.DAT.DataModule.RelSubSidyMemo.TableColName.PrjCaseKeys) = strPrjCaseKeys
                        Next
                        '有設定輸出過資料
                        DB.BeltaLor.DAT.DAL.ficSubsidyData.AutoUpdateDataToDBSrv(objUpdateDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Update, objSqlCm, objSqlCn, objSqlTrans)

                        DB.BeltaLor.DAT.DAL.RelActSubSidyDtl.AutoUpdateDataToDBSrv(objActRelDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Delete, objSqlCm, objSqlCn, objSqlTrans)
                        DB.BeltaLor.DAT.DAL.RelActSubSidyDtl.AutoUpdateDataToDBSrv(objActRelDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert, objSqlCm, objSqlCn, objSqlTrans)

                        DB.BeltaLor.DAT.DAL.RelSubSidyMemo.AutoUpdateDataToDBSrv(objMemoDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Delete, objSqlCm, objSqlCn, objSqlTrans)
                        DB.BeltaLor.DAT.DAL.RelSubSidyMemo.AutoUpdateDataToDBSrv(objMemoDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert, objSqlCm, objSqlCn, objSqlTrans)
                        '變更明細會計審核狀態
                        AccPass(objActRelDT, objSqlCm, objSqlTrans, objSqlCn)
                    Else
                        '沒設定輸出過資料，要新增資料，需要先備好KEY
                        objUpdateDT = DataCollection()
                        ' A fresh case number replaces the one DataCollection put in the row, so
                        ' this voucher gets its own ficSubsidyData row.
                        Dim intPrjCaseNo As Integer = ToolsFun.MsDbFun.GetDbTableYearInc("ficSubsidyData", DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjYear, intDefPrjYear, DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjCaseNo, 1)
                        strPrjCaseKeys = intDefPrjYear & ":" & intPrjCaseNo
                        '調整要新增的資料
                        For Each aDR As DataRow In objUpdateDT.Rows
                            aDR(DB.BeltaLor.DAT.DataModule.ficSubsidyData.TableColName.prjCaseNo) = intPrjCaseNo
                        Next
                        For Each aDR As DataRow In objActRelDT.Rows
                            aDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.ActKeys) = strActKeys
                            aDR(DB.BeltaLor.DAT.DataModule.RelActSubSidyDtl.TableColName.PrjCaseKeys) = strPrjCaseKeys
                        Next
                        For Each aDR As DataRow In objMemoDT.Rows
                            aDR(DB.BeltaLor.DAT.DataModule.RelSubSidyMemo.TableColName.ActKeys) = strActKeys
                            aDR(DB.BeltaLor.DAT.DataModule.RelSubSidyMemo.TableColName.PrjCaseKeys) = strPrjCaseKeys
                        Next
                        '儲存資料
                        DB.BeltaLor.DAT.DAL.ficSubsidyData.AutoUpdateDataToDBSrv(objUpdateDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Delete, objSqlCm, objSqlCn, objSqlTrans)
                        DB.BeltaLor.DAT.DAL.ficSubsidyData.AutoUpdateDataToDBSrv(objUpdateDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert, objSqlCm, objSqlCn, objSqlTrans)

                        DB.BeltaLor.DAT.DAL.RelActSubSidyDtl.AutoUpdateDataToDBSrv(objActRelDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Delete, objSqlCm, objSqlCn, objSqlTrans)
                        DB.BeltaLor.DAT.DAL.RelActSubSidyDtl.AutoUpdateDataToDBSrv(objActRelDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert, objSqlCm, objSqlCn, objSqlTrans)

                        DB.BeltaLor.DAT.DAL.RelSubSidyMemo.AutoUpdateDataToDBSrv(objMemoDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Delete, objSqlCm, objSqlCn, objSqlTrans)
                        DB.BeltaLor.DAT.DAL.RelSubSidyMemo.AutoUpdateDataToDBSrv(objMemoDT, MyAutoUpdateDBData.EnumClass.SqlDMLType.Insert, objSqlCm, objSqlCn, objSqlTrans)

                        '變更明細會計審核狀態
                        AccPass(objActRelDT, objSqlCm, objSqlTrans, objSqlCn)
                    End If
                Next
                ' A single commit covers all vouchers, so the batch is applied completely or not
                ' at all.
                objSqlTrans.Commit()
                BtnSaveStatus()
                MyWebTools.WebMsgBox.Show("動支編號" & objNVCParams("acmWordNum") & "整筆資料套用設定成功。")
                LoadData()
            Catch ex As Exception
                ' The rollback is skipped once Connection is Nothing, that is after the commit has
                ' already happened.
                If objSqlTrans.Connection IsNot Nothing Then objSqlTrans.Rollback()
                MyWebTools.WebMsgBox.Show(ex.Message)
            End Try
            If blnConnClose = True Then
                objSqlCm.Dispose()
                objSqlTrans.Dispose()
                objSqlCn.Close()
                objSqlCn.Dispose()
            End If
        Else
            MyWebTools.WebMsgBox.Show("無資料可以處理。")
        End If
    End Sub



#End Region

End Class
