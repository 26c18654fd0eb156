Imports System.Data.SqlClient
''' <summary>
''' Shared helpers for page options, voucher lists for entrusted (flag 6) and subsidised (flag 7)
''' projects, and project link counts.
''' </summary>
Public Class CDCFun

    ''' <summary>
    ''' Takes MenuID from the URL and the user from the session, then merges that menu's preset
    ''' options with the URL options.
    ''' </summary>
    Public Shared Function GetPageParams(Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing) As Collections.Specialized.NameValueCollection
        ' A missing or non-numeric session value gives 0, which drops the user filter from the
        ' menu lookup.
        Dim wstThisUserSysNo As Integer = Val(System.Web.HttpContext.Current.Session("Default_UserSysNo") & "")
        Dim wstMenuID As String = ""
        Dim uPage As New MyWebTools.UrlTool.GetUrlParams
        Dim wsNVC As Collections.Specialized.NameValueCollection
        With uPage
            wsNVC = .GetUrlGetParams
            wstMenuID = (.GetUrlParam("MenuID") & "")
            ' VB compares Nothing with a String as the empty string, so an absent or empty MenuID
            ' skips the preset lookup.
            If wstMenuID <> Nothing Then
                wsNVC = CDCFun.GetMenuModVal(wstMenuID, wstThisUserSysNo, wsNVC, parSqlCn)
            End If
        End With
        Return wsNVC
    End Function
    ''' <summary>
    ''' Same as above, but the caller supplies the menu and the user.
    ''' </summary>
    Public Shared Function GetPageParams(ByVal parMenuID As String, ByVal parUserSysNo As Integer, Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing) As Collections.Specialized.NameValueCollection
        Dim uPage As New MyWebTools.UrlTool.GetUrlParams
        Dim wsNVC As Collections.Specialized.NameValueCollection
        With uPage
            wsNVC = .GetUrlGetParams
            If parMenuID <> Nothing Then
                wsNVC = CDCFun.GetMenuModVal(parMenuID, parUserSysNo, wsNVC, parSqlCn)
            End If
        End With
        Return wsNVC
    End Function
    Public Shared Function GetMenuModVal(ByVal parMenuID As String, ByVal parUserSysNo As Integer, ByVal parNVC As Collections.Specialized.NameValueCollection, Optional ByRef parSqlCn As SqlClient.SqlConnection = Nothing) As Collections.Specialized.NameValueCollection
        Dim wstSql As String = CDCFun.GetMenuModeSql(parMenuID, parUserSysNo)
        Dim wsParams As New MyDBTools.DBBaseTool.ParameterCollection
        wsParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parMenuNo", parMenuID, SqlDbType.VarChar))
        ' This parameter is added under the same condition that adds its clause in GetMenuModeSql,
        ' and the two must stay in step. User numbers must fit SmallInt (up to 32767).
        If parUserSysNo > 0 Then wsParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parUserNo", parUserSysNo, SqlDbType.SmallInt))
        Dim vMode As String = MyDBTools.DBSQLTool.GetDBVal(wstSql, wsParams, parSqlCn)
        Dim vParams As String() = vMode.Split(New Char() {"&"})
        Dim wsNVC2 As New Collections.Specialized.NameValueCollection
        For Each vParam As String In vParams
            ' Only the text before the first "=" and between the first and second "=" is kept, so
            ' "a=b=c" becomes key a with value b. Pieces without "=" are dropped.
            If vParam.Contains("=") Then wsNVC2.Add(vParam.Split(New Char() {"="})(0), vParam.Split(New Char() {"="})(1))
        Next
        ' URL parameters are added after the menu presets. NameValueCollection.Add appends to an
        ' existing key, so a key in both gives "preset,url" when read through the indexer.
        For Each wstKey As String In parNVC.AllKeys
            wsNVC2.Add(wstKey, parNVC(wstKey))
        Next
        Return wsNVC2
    End Function
    ''' <summary>
    ''' With the default of 0, the query covers every user granted the menu.
    ''' </summary>
    Public Shared Function GetMenuModeSql(ByVal parMenuID As String, Optional ByVal parUserSysNo As Integer = Nothing) As String
        Dim wsSql As New Text.StringBuilder
        With wsSql
            ' A user can reach a menu through several groups, and Distinct merges identical modes.
            .Append(" Select Distinct " & vbCrLf)
            .Append("           mnuMode " & vbCrLf)
            .Append("   From sysMenuBase M " & vbCrLf)
            .Append("   Join sysGroupData G On M.PK_MnuNo=G.PK_MnuNo" & vbCrLf)
            .Append("   Join sysUserPower P On P.PK_grpNo=G.PK_grpNo" & vbCrLf)
            .Append("   Where M.PK_MnuNo=@parMenuNo " & vbCrLf)
            If parUserSysNo > 0 Then
                .Append("       And P.PK_usrNo =@parUserNo " & vbCrLf)
            End If
        End With
        Return wsSql.ToString
    End Function
    ''' <summary>
    ''' Lists a year's vouchers for flag 6 or 7, with a DefFlag column marking whether the linked
    ''' project data is complete.
    ''' </summary>
    Public Shared Function GetDataForGrpSetting( _
                      ByVal parAcmYear As Integer _
                      , ByVal parWorkDepCode As String _
                      , ByVal parPayName As String _
                      , ByVal parAcmMemo As String _
                      , ByVal parRptFlag As String _
                      , Optional ByVal parSqlCn As SqlClient.SqlConnection = Nothing _
                      )
        ' Example: parAcmYear 112 gives "2023/12/31".
        Dim wstEndDate As String = (parAcmYear + 1911) & "/12/31"
        If parSqlCn Is Nothing Then parSqlCn = MyDBTools.DBSQLTool.NewCn(Nothing)
        ' The detail table is built on parSqlCn, and the query below reads it through the same
        ' connection, so both steps must share it.
        Dim wsDSTableName As String
        Try
            wsDSTableName = DB.CDCFun.DAT.BaseFun.CreatePayDetailTmpDT(wstEndDate, Nothing, parAcmYear, Nothing, Nothing, Nothing, Nothing, Nothing, parWorkDepCode, parRptFlag, "##_TD", parSqlCn)
        Catch ex As Exception
            MyDBTools.DBSQLTool.CloseCn(parSqlCn)
            Throw
        End Try
        Dim wstSql As New Text.StringBuilder
        Dim vblnHadVal As Boolean = False
        Dim wintAcvOutlayYear As Integer
        Dim wstAcvOutlayCode As String
        Dim wstAcvPlanCode As String
        With wstSql
            .Append(" Select M.acmWordNum, DS.acmYear, DS.acmNo, DS.acmNoPrv, DS.acvNo " & vbCrLf)
            .Append("           , IsNull(DS.acmNo1,0) As acmNo1, DS.acvNo1, DS.acmNo2, DS.acvNo2 " & vbCrLf)
            .Append("           , DS.acpPayYear, DS.acpPayNo, DS.acvSubNo " & vbCrLf)
            .Append("           , DS.acpPayNo1, DS.acvSubNo1 " & vbCrLf)
            .Append("           , DS.acvMoney " & vbCrLf)
            .Append("           , P.plnPlanCode + ' ' + P.plnPlanName As PlanName " & vbCrLf)
            .Append("           , O.oulOutlayCode + ' ' + O.oulOutlayName As OulName    " & vbCrLf)
            .Append("           , O.oulOutlayCode, M.acmKidNum, PP.acpPayName As acmPayName  " & vbCrLf)
            .Append("           , DS.acvExchNo, GW.grpWordNum " & vbCrLf)
            .Append("           , IsNull(IsNull(M1.acmWorkUserNo, M.acmWorkUserNo),'') As acmWorkUserNo " & vbCrLf)

            ' DefFlag is '1' only when every required entrust field is filled. Each bracketed pair
            ' needs at least one side non-empty. NoV2MoneyFlag '0' counts as empty, so either that
            ' flag is set to another value or V2Money is given. All three contract dates are
            ' required.
            If parRptFlag = "6" Then
                .Append(" ,  (Case WHEN " & vbCrLf)
                .Append(" 		        (IsNull(R6.prjCaseKeys,'') ='' " & vbCrLf)
                .Append(" 		        OR " & vbCrLf)
                .Append(" 		        (IsNull(R6.gov_y,'')='' AND ISNULL(R6.gov_n,'')='')" & vbCrLf)
                .Append(" 		        OR " & vbCrLf)
                .Append(" 		        (IsNull(R6.auth_a,'')='' AND ISNULL(R6.auth_s,'')='' And IsNull(R6.auth_o,'')='' )  " & vbCrLf)
                .Append(" 		        Or " & vbCrLf)
                .Append(" 		        (IsNull(R6.report_y,'')='' AND ISNULL(R6.report_n,'')='')  " & vbCrLf)
                .Append(" 		        OR" & vbCrLf)
                .Append(" 		        (IsNull(R6.judge_y,'')='' AND ISNULL(R6.judge_n,'')=''  )  " & vbCrLf)
                .Append(" 		        OR " & vbCrLf)
                .Append(" 		        (IsNull(R6.proc_s,'')='' And IsNull(R6.proc_p,'')=''  )  " & vbCrLf)
                .Append(" 	 	        OR " & vbCrLf)
                .Append(" 		        (IsNull(R6.check_y,'')='' AND ISNULL(R6.check_n,'')=''   )  " & vbCrLf)
                .Append(" 		        OR " & vbCrLf)
                .Append(" 		        ( IsNull(NullIF(R6.NoV2MoneyFlag,'0'),'')='' AND  IsNull(R6.V2Money,'')='' )" & vbCrLf)
                .Append(" 		        Or ISNULL(R6.ContractDate,'')='' " & vbCrLf)
                .Append(" 		        Or IsNull(R6.ContractBDate,'')='' " & vbCrLf)
                .Append(" 		        OR IsNull(R6.ContractEDate,'')='' " & vbCrLf)
                .Append("               )" & vbCrLf)
                .Append(" 		Then '0' " & vbCrLf)
                .Append(" 		Else '1' " & vbCrLf)
                .Append(" 		End )  As DefFlag" & vbCrLf)
                ' The memo is taken first from the linked record, then from the detail row (cut to
                ' 255 characters), then from the payment, sub-main and main records.
                .Append("   , IsNull(R6.acmMemo,ISNULL( CONVERT(NVARCHAR(255), DS.acmMemo),ISNULL(ISNULL(PP.acpMemo,M1.acmMemo),M.acmMemo))) As acmMemo " & vbCrLf)
                .Append("           , R6.prjCaseKeys, R6.ActKeys " & vbCrLf)
                .Append("           , R6.PassFlag " & vbCrLf)
            ElseIf parRptFlag = "7" Then
                ' For subsidy rows, DefFlag is '1' as soon as the voucher line is linked to a
                ' case.
                .Append(" , (Case When IsNull(R7.prjCaseKeys,'') ='' Then'0' Else '1' End ) As DefFlag " & vbCrLf)
                .Append(" , IsNull(R7.acmMemo,ISNULL(CONVERT(NVARCHAR(255), DS.acmMemo),ISNULL(ISNULL(PP.acpMemo,M1.acmMemo),M.acmMemo))) As acmMemo " & vbCrLf)
                .Append("           , R7.prjCaseKeys, R7.ActKeys " & vbCrLf)
                .Append("           , R7.PassFlag " & vbCrLf)
            End If

            .Append("   From   " & vbCrLf)
            .Append("              " & wsDSTableName & "   DS " & vbCrLf)
            .Append("  Left Join codPlanCode P On P.codCodever =DS.acvOutlayYear and p.plnPlanCode = DS.acvPlanCode " & vbCrLf)
            .Append("  Left Join codOutlayCode O On   O.codCodever =DS.acvOutlayYear and O.oulOutlayCode = DS.acvOutlaycode " & vbCrLf)
            .Append("  Left Join actMain M on M.acmYear=DS.acmYear and M.acmNo=ds.acmNoPrv " & vbCrLf)
            .Append("  Left Join actMain1 M1 on M1.acmYear=DS.acmYear and M1.acmNo=DS.acmNoPrv And M1.acmNo1=DS.acmNo1 " & vbCrLf)
            .Append("  Left Join actPay PP On PP.acmYear=DS.acmYear And PP.acmNo=IsNull(DS.acmNoPrv, DS.acmNo)  And IsNull(PP.acmNo1,0)=DS.acmNo1 And IsNull(PP.acpPayYear,0)=IsNull(DS.acpPayYear,0) And IsNull(PP.acpPayNo,0)=IsNull(DS.acpPayNo,0) " & vbCrLf)
            .Append("  Left Join RptGroupWordNum GW On GW.acmYear=M.acmYear And GW.acmWordNum=M.acmWordNum " & vbCrLf)
            If parRptFlag = "6" Then
                .Append("   Left Join ( Select ")
                .Append("       S.ActKeys, S.prjCaseKeys " & vbCrLf)
                .Append("       , S.PassFlag, S.PassDate, S.PassDTime, S.PassUser, S.attachFilesCode, S.AutoSaveFlag" & vbCrLf)
                .Append("       , SD.prjYear, SD.prjCaseNo, SD.prjCaseNum, SD.PayName, SD.acmMemo, SD.V2Money, SD.NoV2MoneyFlag" & vbCrLf)
                .Append("       , SD.ContractDate, SD.ContractBDate, SD.ContractEDate, SD.ContractEDateMemo " & vbCrLf)
                .Append("       , SD.PlanName, SD.AcpPayMoney, SD.VisaMoney, SD.ReserveMoney" & vbCrLf)
                .Append("       , SD.TotalMoney, SD.gov_y, SD.gov_n, SD.auth_a, SD.auth_s, SD.auth_o, SD.report_y" & vbCrLf)
                .Append("       , SD.report_n, SD.judge_y, SD.judge_n, SD.proc_s, SD.proc_p, SD.proc_o, SD.check_y" & vbCrLf)
                .Append("       , SD.check_n, SD.memo1" & vbCrLf)
                .Append("       From  RelActEntrustDtl S " & vbCrLf)
                ' PrjCaseKeys has the form prjYear:prjCaseNo.
                .Append("           Join ficEntrustData SD On  LTrim(SD.prjYear) +':'+ LTrim(SD.prjCaseNo)= S.PrjCaseKeys " & vbCrLf)
                ' parAcmYear is an Integer, so it is inlined as a number. Only cases of the same
                ' year are linked.
                .Append("       Where 1=1 And SD.prjYear= " & parAcmYear & vbCrLf)
                .Append("   ) R6 " & vbCrLf)
                ' The join key joins thirteen parts with colons in this order: acmYear, acmNo,
                ' acvNo, acmNo1, acvNo1, acmNo2, acvNo2, acpPayYear, acpPayNo, acvSubNo,
                ' acpPayNo1, acvSubNo1, acmNoPrv. Nulls become 0, so acmYear 112, acmNo 5, acvNo 1
                ' and acmNoPrv 5 give "112:5:1:0:0:0:0:0:0:0:0:0:5". The order and the 0 defaults
                ' must match how ActKeys is stored, or no row links.
                .Append("   On LTrim(DS.acmYear) +':' + LTrim(DS.acmNo)+ ':'+ LTrim(DS.acvNo)" & vbCrLf)
                .Append("   +':'+ LTrim(IsNull(DS.acmNo1,0))+':'+ LTrim(IsNull(DS.acvNo1,0)) +':'+  LTrim(IsNull(DS.acmNo2,0))+':'+ LTrim(IsNull(DS.acvNo2,0)) " & vbCrLf)
                .Append("   +':'+ LTrim(IsNull(DS.acpPayYear,0))+':'+  LTrim(IsNull(DS.acpPayNo,0))+':'+ LTrim(IsNull(DS.acvSubNo,0))   " & vbCrLf)
                .Append("   +':'+ LTrim(IsNull(DS.acpPayNo1,0))+':'+ LTrim(IsNull(DS.acvSubNo1,0))+ ':'+ LTrim(IsNull(DS.acmNoPrv,0)) = R6.ActKeys  " & vbCrLf)
            ElseIf parRptFlag = "7" Then
                .Append("   Left Join ( Select ")
                .Append("       S.ActKeys, S.prjCaseKeys " & vbCrLf)
                .Append("       , S.PassFlag, S.PassDate, S.PassDTime, S.PassUser, S.attachFilesCode, S.AutoSaveFlag" & vbCrLf)
                .Append("       , prjYear, prjCaseNo, prjCaseNum, OulName, acmMemo " & vbCrLf)
                .Append("       , PlanName, subsidy_y, subsidy_n, PayMoney, KeepMoney, TotalMoney" & vbCrLf)
                .Append("       , finish_y, finish_n, bgt_y, bgt_n " & vbCrLf)
                .Append("       , unfinishmemo, ReturnMoney, markdate, check_y, check_n" & vbCrLf)
                .Append("       , memo1, subsidykind " & vbCrLf)
                .Append("       From  RelActSubSidyDtl S " & vbCrLf)
                .Append("           Join ficSubsidyData SD On  LTrim(SD.prjYear) +':'+ LTrim(SD.prjCaseNo)= S.PrjCaseKeys " & vbCrLf)
                .Append("       Where 1=1 And SD.prjYear= " & parAcmYear & vbCrLf)
                .Append("   ) R7 " & vbCrLf)
                .Append("   On LTrim(DS.acmYear) +':' + LTrim(DS.acmNo)+ ':'+ LTrim(DS.acvNo)  " & vbCrLf)
                .Append("   +':'+ LTrim(IsNull(DS.acmNo1,0))+':'+ LTrim(IsNull(DS.acvNo1,0)) +':'+  LTrim(IsNull(DS.acmNo2,0))+':'+ LTrim(IsNull(DS.acvNo2,0)) " & vbCrLf)
                .Append("   +':'+ LTrim(IsNull(DS.acpPayYear,0))+':'+  LTrim(IsNull(DS.acpPayNo,0))+':'+ LTrim(IsNull(DS.acvSubNo,0))   " & vbCrLf)
                .Append("   +':'+ LTrim(IsNull(DS.acpPayNo1,0))+':'+ LTrim(IsNull(DS.acvSubNo1,0))+ ':'+ LTrim(IsNull(DS.acmNoPrv,0)) = R7.ActKeys  " & vbCrLf)
            End If

            ' Lines where both the amount and the adjustment are zero or null are left out.
            .Append(" Where 1=1 And (IsNull(acvMoney,0) <>0 Or IsNull(acvAdjustMoney,0)<>0) " & vbCrLf)
            If parRptFlag = "6" Then
                ' Only '6' and '7' get a linked-table join, and the else branches below refer to
                ' R7, so callers must pass one of these two flags.
                .Append(" And DS.acvOutlayCode Like '0251%'" & vbCrLf)
            Else
                .Append(" And DS.acvOutlayCode Like '04%'" & vbCrLf)
            End If

            If Trim(parPayName) <> "" Then
                If parRptFlag = "6" Then
                    ' The name is matched as a substring (see the % wrapping below), taken from
                    ' the linked record first, then the payment, then the detail row. % and _
                    ' typed by the user act as LIKE wildcards.
                    .Append(" And IsNull(R6.payName, IsNull(PP.acpPayName, IsNull(DS.acmPayName, ''))) Like @parPayName " & vbCrLf)
                Else
                    .Append(" And IsNull(R7.OulName, IsNull(PP.acpPayName, IsNull(DS.acmPayName, ''))) Like @parPayName " & vbCrLf)
                End If
            End If
            If Trim(parAcmMemo) <> "" Then
                If parRptFlag = "6" Then
                    .Append(" And R6.AcmMemo Like @parAcmMemo " & vbCrLf)
                Else
                    .Append(" And R7.AcmMemo Like @parAcmMemo " & vbCrLf)
                End If
            End If
            ' The outlay prefix defaults to 04 for flag 7 and 0251 otherwise. A value of the form
            ' year:code is split into the year and the code.
            If wstAcvOutlayCode = Nothing Then
                If parRptFlag = "7" Then
                    wstAcvOutlayCode = "04"
                Else
                    wstAcvOutlayCode = "0251"
                End If
            Else
                If wstAcvOutlayCode.IndexOf(":") >= 0 Then
                    wintAcvOutlayYear = wstAcvOutlayCode.Split(New Char() {":"})(0)
                    wstAcvOutlayCode = wstAcvOutlayCode.Split(New Char() {":"})(1)
                End If
            End If
            If wstAcvPlanCode <> Nothing Then
                If wstAcvPlanCode.IndexOf(":") >= 0 Then
                    wintAcvOutlayYear = wstAcvPlanCode.Split(New Char() {":"})(0)
                    wstAcvPlanCode = wstAcvPlanCode.Split(New Char() {":"})(1)
                End If
            End If
            If wintAcvOutlayYear > 0 Then
                .Append(" And DS.acvOutlayYear=@parAcvOutlayYear ")
            End If
            ' Against Nothing this is true for any non-empty string.
            If wstAcvOutlayCode > Nothing Then
                .Append(" And DS.acvOutlayCode Like @parAcvOutlayCode ")
            End If
            If wstAcvPlanCode > Nothing Then
                .Append(" And DS.acvPlanCode Like @parAcvPlanCode  ")
            End If
            ' Rows are grouped by pay name, then by group word number, falling back to the top,
            ' source or own word number.
            .Append("ORDER BY DS.acmPayName, ISNULL(GW.grpWordNum, IsNull(IsNull(M.acmTopWordNum, M.acmSourWordNum), M.acmWordNum) ) , DS.acmNo1, DS.acpPayNo,DS.acpPayNo1" & vbCrLf)

        End With
        Dim wsCmm As New SqlClient.SqlCommand
        With wsCmm
            .CommandText = wstSql.ToString
            .Connection = parSqlCn
            .CommandType = CommandType.Text
            With .Parameters
                .Add(New SqlClient.SqlParameter("@acmYear", parAcmYear))
                If wstEndDate <> Nothing Then
                    .Add(New SqlClient.SqlParameter("@EDate", SqlDbType.DateTime, 0))
                    wsCmm.Parameters("@EDate").Value = ToolsFun.WebDateFun.StrToDate(wstEndDate, 1)
                End If
                If Trim(parPayName) <> "" Then .Add(New SqlClient.SqlParameter("@parPayName", "%" & parPayName & "%"))
                If parAcmMemo <> Nothing Then .Add(New SqlClient.SqlParameter("@parAcmMemo", "%" & parAcmMemo & "%"))
                If wstAcvOutlayCode <> Nothing Then
                    If wintAcvOutlayYear > 0 Then
                        .Add(New SqlClient.SqlParameter("@parAcvOutlayYear", wintAcvOutlayYear))
                        vblnHadVal = True
                    End If
                    .Add(New SqlClient.SqlParameter("@parAcvOutlayCode", wstAcvOutlayCode & "%"))
                End If
                If wstAcvPlanCode <> Nothing Then
                    ' @parAcvOutlayYear must be added only once, because a duplicate parameter
                    ' name fails when the command runs.
                    If vblnHadVal = False AndAlso wintAcvOutlayYear > 0 Then
                        .Add(New SqlClient.SqlParameter("@parAcvOutlayYear", wintAcvOutlayYear, 0))
                    End If
                    .Add(New SqlClient.SqlParameter("@parAcvPlanCode", wstAcvPlanCode & "%"))
                End If


            End With
        End With
        Dim wsDB As System.Data.DataTable
        Try
            wsDB = ToolsFun.MsDbFun.GetDbTable(wsCmm, Nothing, Nothing, -1)
        Catch ex As Exception
            Throw ex
        Finally
            ' CloseCn runs on parSqlCn in every case, including a connection the caller passed in.
            MyDBTools.DBSQLTool.CloseCn(parSqlCn)
        End Try
        Return wsDB
    End Function

    ''' <summary>
    ''' Lists the voucher lines of a document number, with their linked case when one exists.
    ''' </summary>
    Public Shared Function GetActDataByAcmWordNum( _
                      ByVal parAcmYear As Integer _
                      , ByVal parAcmWordNum As String _
                      , ByVal parRptFlag As String _
                      , Optional ByVal parOulCode As String = Nothing _
                      , Optional ByVal parPayName As String = Nothing _
                      ) As System.Data.DataTable
        Dim wstSql As New Text.StringBuilder
        With wstSql
            .Append("       SELECT " & vbCrLf)
            .Append("           * " & vbCrLf)
            .Append("       From ( " & vbCrLf)
            .Append("       SELECT " & vbCrLf)
            ' Each key column takes the deepest level present: pay sub-visa, then pay visa, then
            ' visa level 2, level 1, and finally the base visa.
            .Append("            IsNull(PV1.acmYear, IsNull(PV.acmYear, IsNull(V2.acmYear, IsNull(V1.acmYear, V.acmYear)))) As acmYear " & vbCrLf)
            .Append("            , IsNull(PV1.acmNo, IsNull(PV.acmNo, IsNull(V2.acmNo, IsNull(V1.acmNo, V.acmNo)))) As acmNo " & vbCrLf)
            .Append("            , IsNull(PV1.acvNo, IsNull(PV.acvNo, IsNull(V2.acvNo, IsNull(V1.acvNo, V.acvNo)))) As acvNo " & vbCrLf)
            .Append("            , IsNull(PV1.acmNo1, IsNull(PV.acmNo1, IsNull(V2.acmNo1, IsNull(V1.acmNo1, 0)))) As acmNo1 " & vbCrLf)
            .Append("            , IsNull(PV1.acvNo1, IsNull(PV.acvNo1, IsNull(V2.acvNo1, IsNull(V1.acvNo1, 0)))) As acvNo1 " & vbCrLf)
            .Append("            , IsNull(PV1.acmNo2, IsNull(PV.acmNo2, IsNull(V2.acmNo2, 0))) As acmNo2 " & vbCrLf)
            .Append("            , IsNull(PV1.acvNo2, IsNull(PV.acvNo2, IsNull(V2.acvNo2, 0))) As acvNo2 " & vbCrLf)
            .Append("            , IsNull(PV1.acpPayYear, IsNull(PV.acpPayYear, 0)) As acpPayYear " & vbCrLf)
            .Append("            , IsNull(PV1.acpPayNo, IsNull(PV.acpPayNo, 0)) As acpPayNo " & vbCrLf)
            .Append("            , IsNull(PV1.acvSubNo, IsNull(PV.acvSubNo, 0)) As acvSubNo " & vbCrLf)
            .Append("            , IsNull(PV1.acpPayNo1, 0) As acpPayNo1 " & vbCrLf)
            .Append("            , IsNull(PV1.acvSubNo1, 0) As acvSubNo1 " & vbCrLf)
            .Append("            , IsNull(PV1.acmNoPrv, IsNull(PV.acmNoPrv, IsNull(V2.acmNoPrv, IsNull(V1.acmNoPrv, IsNull(V.acmNoPrv, 0))))) As acmNoPrv " & vbCrLf)
            ' The pay name follows the same deepest-first rule: payment, level-2 main, level-1
            ' main, then main.
            .Append("            , IsNull(IsNull(IsNull(P.acpPayName , M2.acmPayName), M1.acmPayName), V.acmPayName) As acmPayName " & vbCrLf)
            .Append("       FROM " & vbCrLf)

            .Append("       (" & vbCrLf)
            .Append("       SELECT V.*, M.acmPayName FROM actMain M " & vbCrLf)
            .Append("       JOIN actVisa V ON M.acmYear=@parAcmYear " & vbCrLf)
            .Append("       AND M.acmYear=V.acmYear AND M.acmNo=V.acmNo " & vbCrLf)
            ' A document is found by its top word number, else its source word number, else its
            ' own word number.
            .Append("       AND ISNULL(ISNULL(M.acmTopWordNum, M.acmSourWordNum), M.acmWordNum)=@parAcmWordNum" & vbCrLf)
            .Append("       ) V" & vbCrLf)
            .Append("       LEFT JOIN actVisa1 V1 ON V1.acmYear=V.acmYear AND V1.acmNo=V.acmNo AND V1.acvNo=V.acvNo" & vbCrLf)
            .Append("       Left Join actMain1 M1 On M1.acmYear=V1.acmYear And M1.acmNo=IsNull(V1.acmNoPrv, V1.acmNo)" & vbCrLf)
            .Append("               And M1.acmNo1=V1.acmNo1  " & vbCrLf)
            .Append("       LEFT JOIN actVisa2 V2 ON V2.acmYear=V.acmYear AND V2.acmNo=V.acmNo AND V2.acvNo=V.acvNo" & vbCrLf)
            ' Missing lower levels are compared as 0, so visa rows without sub-levels still match
            ' rows stored with 0 in those columns.
            .Append("               AND V2.acmNo1=IsNull(V1.acmNo1,0) AND V2.acvNo1=IsNull(V1.acvNo1,0)" & vbCrLf)
            .Append("       Left Join actMain2 M2 On M2.acmYear=V2.acmYear And M2.acmNo=IsNull(V2.acmNoPrv, V2.acmNo)" & vbCrLf)
            .Append("               And M2.acmNo1=V2.acmNo1 And M2.acmNo2=V2.acmNo2" & vbCrLf)
            .Append("       LEFT JOIN  actPayVisa PV ON PV.acmYear=V.acmYear AND PV.acmNo=V.acmNo AND PV.acvNo=V.acvNo" & vbCrLf)
            .Append("       		AND PV.acmNo1=ISNULL(V1.acmNo1,0) AND PV.acvNo1=ISNULL(V1.acvNo1,0)" & vbCrLf)
            .Append("       		AND PV.acmNo2=ISNULL(V2.acmNo2,0) AND PV.acvNo2=ISNULL(V2.acvNo2,0)" & vbCrLf)
            .Append("       Left join actPay P On P.acmYear=PV.acmYear And P.acmNo=IsNull(PV.acmNoPrv, PV.acmNo) " & vbCrLf)
            .Append("       		And P.acpPayYear=PV.acpPayYear And P.acpPayNo= PV.acpPayNo" & vbCrLf)
            .Append("       Left Join actPayVisa1 PV1 On PV1.acmYear=PV.acmYear AND PV1.acmNo=PV.acmNo AND PV1.acvNo=PV.acvNo" & vbCrLf)
            .Append("               AND PV1.acmNo1=PV.acmNo1 AND PV1.acvNo1=PV.acvNo1 AND PV1.acmNo2=PV.acmNo2 AND PV1.acvNo2=PV.acvNo2" & vbCrLf)
            .Append("               AND PV1.acpPayYear=PV.acpPayYear AND PV1.acpPayNo=PV.acpPayNo AND PV1.acvSubNo=PV.acvSubNo" & vbCrLf)
            .Append("       Where 1=1 " & vbCrLf)
            If parOulCode <> Nothing Then
                ' The outlay filter is a prefix match on the code of the deepest level present.
                .Append("           And IsNull(PV1.acvOutlayCode, IsNull(PV.acvOutlayCode, IsNull(V2.acvOutlayCode, IsNull(V1.acvOutlayCode, V.acvOutlayCode)))) Like @parOulCode")
            End If
            .Append("       ) DS " & vbCrLf)

            If parRptFlag = "6" Then
                .Append("      LEFT JOIN   (" & vbCrLf)
                .Append("       		 SELECT " & vbCrLf)
                .Append("       R.actKeys, E.PayName, R.PrjCaseKeys" & vbCrLf)
                .Append("       FROM ficEntrustData E " & vbCrLf)
                .Append("       JOIN RelActEntrustDtl R ON LTRIM(E.prjYear) + ':'+ LTRIM(E.prjCaseNo) = R.PrjCaseKeys" & vbCrLf)
                ' DS already replaces nulls in the parts after acvNo with 0, so this key follows the
                ' same thirteen-part format used in GetDataForGrpSetting.
                .Append("        ) E ON E.actKeys = LTRIM(DS.acmYear)+':'+LTRIM(DS.acmNo)+':'+ LTRIM(DS.acvNo)" & vbCrLf)
                .Append("                        +':'+LTRIM(DS.acmNo1)+':'+ LTRIM(DS.acvNo1)" & vbCrLf)
                .Append("                        +':'+LTRIM(DS.acmNo2)+':'+ LTRIM(DS.acvNo2)" & vbCrLf)
                .Append("                         +':'+LTRIM(DS.acpPayYear)+':'+LTRIM(DS.acpPayNo)+':'+ LTRIM(DS.acvSubNo)" & vbCrLf)
                .Append("                           +':'+ LTRIM(DS.acpPayNo1)+':'+ LTRIM(DS.acvSubNo1) " & vbCrLf)
                .Append("                           +':'+LTRIM(DS.acmNoPrv)" & vbCrLf)
            ElseIf parRptFlag = "7" Then
                .Append("      LEFT JOIN   (" & vbCrLf)
                .Append("       		 SELECT " & vbCrLf)
                .Append("       R.actKeys, E.OulName, R.PrjCaseKeys" & vbCrLf)
                .Append("       FROM ficSubsidyData E " & vbCrLf)
                .Append("       JOIN RelActSubSidyDtl R ON LTRIM(E.prjYear) + ':'+ LTRIM(E.prjCaseNo) = R.PrjCaseKeys" & vbCrLf)
                .Append("        ) E ON E.actKeys = LTRIM(DS.acmYear)+':'+LTRIM(DS.acmNo)+':'+ LTRIM(DS.acvNo)" & vbCrLf)
                .Append("                        +':'+LTRIM(DS.acmNo1)+':'+ LTRIM(DS.acvNo1)" & vbCrLf)
                .Append("                        +':'+LTRIM(DS.acmNo2)+':'+ LTRIM(DS.acvNo2)" & vbCrLf)
                .Append("                         +':'+LTRIM(DS.acpPayYear)+':'+LTRIM(DS.acpPayNo)+':'+ LTRIM(DS.acvSubNo)" & vbCrLf)
                .Append("                           +':'+ LTRIM(DS.acpPayNo1)+':'+ LTRIM(DS.acvSubNo1) " & vbCrLf)
                .Append("                           +':'+LTRIM(DS.acmNoPrv)" & vbCrLf)
            End If
            .Append("       Where 1=1 " & vbCrLf)
            If parPayName <> Nothing Then
                If parRptFlag = "6" Then
                    ' Unlike GetDataForGrpSetting, this is an exact match on the name, not a
                    ' substring.
                    .Append("        And IsNull(E.PayName, acmPayName)=@parPayName " & vbCrLf)
                ElseIf parRptFlag = "7" Then
                    .Append("        And IsNull(E.OulName, acmPayName)=@parPayName " & vbCrLf)
                End If
            End If
        End With
        Dim wsParams As New MyDBTools.DBBaseTool.ParameterCollection

        With wsParams
            .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
            .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcmWordNum", parAcmWordNum, SqlDbType.VarChar))
            If parOulCode <> Nothing Then
                .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parOulCode", parOulCode & "%", SqlDbType.VarChar))
            End If
            If parPayName <> Nothing Then
                .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parPayName", parPayName, SqlDbType.NVarChar))
            End If
        End With
        ' Runs on the default connection, not a caller's connection.
        Return MyDBTools.DBSQLTool.GetDBTable(wstSql.ToString, wsParams)
    End Function
    Public Shared Function GetActPrjDataInRelTable(ByVal parTableName As String, ByVal parPrjCaseKeys As String) As Integer
        ' Table names cannot be parameters, so the name may only hold word characters, dots and
        ' brackets. An empty or non-matching name returns 0 without querying.
        If Not Text.RegularExpressions.Regex.IsMatch(parTableName & "", "^[\w\.\[\]]+$") Then Return 0
        Dim wstSql As String = " Select Count(PrjCaseKeys) From " & parTableName & " Where PrjCaseKeys=@parPrjCaseKeys"
        Dim wsParams As New MyDBTools.DBBaseTool.ParameterCollection
        wsParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parPrjCaseKeys", parPrjCaseKeys, SqlDbType.VarChar))
        ' A null result reads as 0.
        Return Val(MyDBTools.DBSQLTool.GetDBVal(wstSql, wsParams) & "")
    End Function
End Class
