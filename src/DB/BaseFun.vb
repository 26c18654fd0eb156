Imports System.Data.SqlClient

Namespace Global.DB.CDCFun.DAT

    ''' <summary>
    ''' Shared members only; each works on the connection it is handed, and the class keeps no
    ''' state.
    ''' </summary>
    Public Class BaseFun

        ''' <summary>
        ''' Builds the temp table parTableName on parSqlCn: the year's voucher lines up to parEndDate,
        ''' one row a line at its deepest level (visa, visa 1, visa 2, pay visa, pay sub-visa), for the
        ''' department and the report flag's outlay codes. Returns the table name.
        ''' </summary>
        Public Shared Function CreatePayDetailTmpDT(ByVal parEndDate As String, ByVal parBeginDate As String, ByVal parAcmYear As Integer, ByVal parAcmNo As Object, ByVal parAcvOutlayCode As String, ByVal parAcvPlanCode As String, ByVal parPayName As String, ByVal parAcmMemo As String, ByVal parWorkDepCode As String, ByVal parRptFlag As String, ByVal parTableName As String, ByRef parSqlCn As SqlConnection) As String
            ' The text is built first and then run on the same command, after the drop below.
            Dim wstSql As New Text.StringBuilder
            With wstSql
                .Append(" Select " & vbCrLf)
                ' Each column takes its value from the deepest level that matched: PV1, then PV,
                ' V2, V1 and V. An unmatched left join gives nulls, so for a line with V1 and V2
                ' rows but no pay visa, acvMoney comes from V2. A null in a matched level's own
                ' column also falls through to the level above.
                .Append("     IsNull(PV1.acmYear, IsNull(PV.acmYear, IsNull(V2.acmYear, IsNull(V1.acmYear, V.acmYear)))) As acmYear " & vbCrLf)
                .Append("     , IsNull(PV1.acmNo, IsNull(PV.acmNo, IsNull(V2.acmNo, IsNull(V1.acmNo, V.acmNo)))) As acmNo " & vbCrLf)
                .Append("     , IsNull(PV1.acvNo, IsNull(PV.acvNo, IsNull(V2.acvNo, IsNull(V1.acvNo, V.acvNo)))) As acvNo " & vbCrLf)
                ' Key parts below the visa level default to 0, so every row carries all thirteen
                ' parts in the order GetActKeys joins them. A line with only a V row gets 0 for
                ' every part from acmNo1 through acvSubNo1.
                .Append("     , IsNull(PV1.acmNo1, IsNull(PV.acmNo1, IsNull(V2.acmNo1, IsNull(V1.acmNo1, 0)))) As acmNo1 " & vbCrLf)
                .Append("     , IsNull(PV1.acvNo1, IsNull(PV.acvNo1, IsNull(V2.acvNo1, IsNull(V1.acvNo1, 0)))) As acvNo1 " & vbCrLf)
                .Append("     , IsNull(PV1.acmNo2, IsNull(PV.acmNo2, IsNull(V2.acmNo2, 0))) As acmNo2 " & vbCrLf)
                .Append("     , IsNull(PV1.acvNo2, IsNull(PV.acvNo2, IsNull(V2.acvNo2, 0))) As acvNo2 " & vbCrLf)
                .Append("     , IsNull(PV1.acpPayYear, IsNull(PV.acpPayYear, 0)) As acpPayYear " & vbCrLf)
                .Append("     , IsNull(PV1.acpPayNo, IsNull(PV.acpPayNo, 0)) As acpPayNo " & vbCrLf)
                .Append("     , IsNull(PV1.acvSubNo, IsNull(PV.acvSubNo, 0)) As acvSubNo " & vbCrLf)
                .Append("     , IsNull(PV1.acpPayNo1, 0) As acpPayNo1 " & vbCrLf)
                .Append("     , IsNull(PV1.acvSubNo1, 0) As acvSubNo1 " & vbCrLf)
                .Append("     , IsNull(PV1.acmNoPrv, IsNull(PV.acmNoPrv, IsNull(V2.acmNoPrv, IsNull(V1.acmNoPrv, V.acmNoPrv)))) As acmNoPrv " & vbCrLf)
                .Append("     , IsNull(PV1.acvOutlayYear, IsNull(PV.acvOutlayYear, IsNull(V2.acvOutlayYear, IsNull(V1.acvOutlayYear, V.acvOutlayYear)))) As acvOutlayYear " & vbCrLf)
                .Append("     , IsNull(PV1.acvOutlayCode, IsNull(PV.acvOutlayCode, IsNull(V2.acvOutlayCode, IsNull(V1.acvOutlayCode, V.acvOutlayCode)))) As acvOutlayCode " & vbCrLf)
                .Append("     , IsNull(PV1.acvPlanCode, IsNull(PV.acvPlanCode, IsNull(V2.acvPlanCode, IsNull(V1.acvPlanCode, V.acvPlanCode)))) As acvPlanCode " & vbCrLf)
                .Append("     , IsNull(PV1.acvMoney, IsNull(PV.acvMoney, IsNull(V2.acvMoney, IsNull(V1.acvMoney, V.acvMoney)))) As acvMoney " & vbCrLf)
                .Append("     , IsNull(PV1.acvAdjustMoney, IsNull(PV.acvAdjustMoney, IsNull(V2.acvAdjustMoney, IsNull(V1.acvAdjustMoney, V.acvAdjustMoney)))) As acvAdjustMoney " & vbCrLf)
                .Append("     , IsNull(PV1.acvExchNo, IsNull(PV.acvExchNo, IsNull(V2.acvExchNo, IsNull(V1.acvExchNo, V.acvExchNo)))) As acvExchNo " & vbCrLf)
                .Append("     , IsNull(PV1.acvMemo, IsNull(PV.acvMemo, IsNull(V2.acvMemo, IsNull(V1.acvMemo, V.acvMemo)))) As acmMemo " & vbCrLf)
                ' The pay name comes from the nearest header: the pay record P, then M2, then M1,
                ' and finally M, which the inner join always supplies.
                .Append("     , IsNull(IsNull(IsNull(P.acpPayName, M2.acmPayName), M1.acmPayName), M.acmPayName) As acmPayName " & vbCrLf)
                ' Select Into creates parTableName with these columns and fails if the table
                ' already exists, which is why the drop runs first.
                .Append(" Into " & parTableName & vbCrLf)
                .Append(" From actMain M " & vbCrLf)
                ' Only the visa join is inner. A voucher without visa lines yields no row, and a
                ' visa with several V1 rows yields one row for each of them, and so on down the
                ' levels.
                .Append(" Join actVisa V On M.acmYear=V.acmYear And M.acmNo=V.acmNo " & vbCrLf)
                .Append(" Left Join actVisa1 V1 On V1.acmYear=V.acmYear And V1.acmNo=V.acmNo And V1.acvNo=V.acvNo " & vbCrLf)
                ' Headers are found through acmNoPrv when it is set, and through the line's own
                ' acmNo otherwise.
                .Append(" Left Join actMain1 M1 On M1.acmYear=V1.acmYear And M1.acmNo=IsNull(V1.acmNoPrv, V1.acmNo) And M1.acmNo1=V1.acmNo1 " & vbCrLf)
                .Append(" Left Join actVisa2 V2 On V2.acmYear=V.acmYear And V2.acmNo=V.acmNo And V2.acvNo=V.acvNo " & vbCrLf)
                ' Missing upper levels are matched as 0: with no V1 row, only a V2 row whose
                ' acmNo1 and acvNo1 are 0 is joined.
                .Append("     And V2.acmNo1=IsNull(V1.acmNo1,0) And V2.acvNo1=IsNull(V1.acvNo1,0) " & vbCrLf)
                .Append(" Left Join actMain2 M2 On M2.acmYear=V2.acmYear And M2.acmNo=IsNull(V2.acmNoPrv, V2.acmNo) And M2.acmNo1=V2.acmNo1 And M2.acmNo2=V2.acmNo2 " & vbCrLf)
                .Append(" Left Join actPayVisa PV On PV.acmYear=V.acmYear And PV.acmNo=V.acmNo And PV.acvNo=V.acvNo " & vbCrLf)
                .Append("     And PV.acmNo1=IsNull(V1.acmNo1,0) And PV.acvNo1=IsNull(V1.acvNo1,0) And PV.acmNo2=IsNull(V2.acmNo2,0) And PV.acvNo2=IsNull(V2.acvNo2,0) " & vbCrLf)
                .Append(" Left Join actPay P On P.acmYear=PV.acmYear And P.acmNo=IsNull(PV.acmNoPrv, PV.acmNo) And P.acpPayYear=PV.acpPayYear And P.acpPayNo=PV.acpPayNo " & vbCrLf)
                ' PV1 must match every key column of PV, so it can only join when PV matched.
                .Append(" Left Join actPayVisa1 PV1 On PV1.acmYear=PV.acmYear And PV1.acmNo=PV.acmNo And PV1.acvNo=PV.acvNo " & vbCrLf)
                .Append("     And PV1.acmNo1=PV.acmNo1 And PV1.acvNo1=PV.acvNo1 And PV1.acmNo2=PV.acmNo2 And PV1.acvNo2=PV.acvNo2 " & vbCrLf)
                .Append("     And PV1.acpPayYear=PV.acpPayYear And PV1.acpPayNo=PV.acpPayNo And PV1.acvSubNo=PV.acvSubNo " & vbCrLf)
                .Append(" Where M.acmYear=@parAcmYear And M.acmDate<=@parEndDate " & vbCrLf)
                ' The outlay filter repeats the select's fallback chain, so it tests the deepest
                ' level's code, not the visa's.
                .Append("     And IsNull(PV1.acvOutlayCode, IsNull(PV.acvOutlayCode, IsNull(V2.acvOutlayCode, IsNull(V1.acvOutlayCode, V.acvOutlayCode)))) Like @parOutlayCode " & vbCrLf)
                ' The department filter is appended only when a code is given; its parameter is
                ' added below either way.
                If parWorkDepCode & "" <> "" Then .Append("     And M.acmWorkDepCode=@parWorkDepCode " & vbCrLf)
            End With
            ' The drop and the Select Into run as two statements on one command, with no
            ' transaction, on a connection the caller must already have opened.
            Using objCm As New SqlCommand("Drop Table If Exists " & parTableName, parSqlCn)
                objCm.ExecuteNonQuery()
                objCm.CommandText = wstSql.ToString
                With objCm.Parameters
                    .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parAcmYear", parAcmYear, SqlDbType.SmallInt))
                    ' CDate reads parEndDate in the current culture and throws on text that is not
                    ' a date. A date without a time compares as midnight, so an acmDate of
                    ' 2023/07/15 10:00 fails against an end date of 2023/07/15.
                    .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parEndDate", CDate(parEndDate), SqlDbType.DateTime))
                    ' Outlay prefix: flag "7" gives the pattern 04%, and any other flag, empty
                    ' included, gives 0251%.
                    .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parOutlayCode", IIf(parRptFlag = "7", "04", "0251") & "%", SqlDbType.VarChar))
                    .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parWorkDepCode", parWorkDepCode & "", SqlDbType.VarChar))
                End With
                objCm.ExecuteNonQuery()
            End Using
            Return parTableName
        End Function

    End Class

End Namespace

Namespace Global.DB.Base.BIZ

    Public Class BaseBiz

        ''' <summary>A western date text (2023/07/15) as a ROC date (112/07/15); "" when it is no date.</summary>
        Public Shared Function WDateToCDate(ByVal parWDate As String) As String
            Dim dtmDate As Date
            ' Invariant culture accepts 2023/07/15 or 2023-07-15. Nothing becomes "" through &,
            ' and like any other text that is not a date it returns "".
            If Not Date.TryParse(parWDate & "", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtmDate) Then Return ""
            ' 2023/07/15 gives 2023-1911=112 followed by "/07/15", so "112/07/15". The year is not
            ' padded, so 1999 gives "88/…". The slash in the format is the current culture's date
            ' separator, so a culture using "-" gives "112-07-15".
            Return (dtmDate.Year - 1911) & Format(dtmDate, "/MM/dd")
        End Function

    End Class

End Namespace

Namespace Global.DB.LSBAct.DAT

    Public Class BasicData

        ''' <summary>Sends a signed-out user to the sign-in page, which returns to this page after.</summary>
        Public Shared Sub CheckSession(ByVal parPage As System.Web.UI.Page, ByVal parUserName As Object, ByVal parMode As Integer)
            ' Any non-empty user name passes; Nothing counts as empty through &.
            If parUserName & "" <> "" Then Exit Sub
            ' Redirect with one argument ends the response, so the page's code after this call
            ' does not run. RawUrl keeps the query string for the return.
            parPage.Response.Redirect(MyWebTools.ConfigTool.GetAppSettingVal("LoginUrl") & "?ReturnUrl=" & HttpUtility.UrlEncode(parPage.Request.RawUrl))
        End Sub

    End Class

End Namespace
