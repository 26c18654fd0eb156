Imports System.Data.SqlClient

Namespace Global.DB.BeltaLor.DAT

    Public Class BeltaLor

        ''' <summary>
        ''' The voucher line key: thirteen parts joined with colons (see CDCFun), 0 for a missing part.
        ''' </summary>
        Public Shared Function GetActKeys(ByVal parNVC As Collections.Specialized.NameValueCollection) As String
            ' The order matches the key columns selected by CreatePayDetailTmpDT, from acmYear to
            ' acmNoPrv.
            Dim aryNames() As String = {"acmYear", "acmNo", "acvNo", "acmNo1", "acvNo1", "acmNo2", "acvNo2", "acpPayYear", "acpPayNo", "acvSubNo", "acpPayNo1", "acvSubNo1", "acmNoPrv"}
            Dim strKeys As String = ""
            For intIdx As Integer = 0 To UBound(aryNames)
                If intIdx > 0 Then strKeys &= ":"
                strKeys &= Val(parNVC(aryNames(intIdx)) & "")
            Next
            Return strKeys
        End Function

        ''' <summary>A ticked box is stored in the report tables as "V", an empty one as "".</summary>
        Public Shared Function ConvetBoolenToRptString(ByVal parVal As String) As String
            ' Only the exact text "True" gives "V"; "true", "False" and "" all give "".
            Return IIf(parVal = "True", "V", "")
        End Function

        Public Shared Function ConvetRptStringToBoolen(ByVal parVal As String) As Boolean
            ' Any value other than "V", including "v", reads as False.
            Return parVal = "V"
        End Function

        ''' <summary>
        ''' Keeps the report row of a voucher line: the case with the line's pass data, written anew.
        ''' </summary>
        Public Shared Sub AutoSavePassDataToReport6(ByVal parActKeys As String, ByVal parPrjCaseKeys As String, ByRef parSqlCn As SqlConnection, ByRef parSqlTrans As SqlTransaction)
            ' Entrust links and cases feed ficReport6; report 7 below uses the subsidy ones.
            SaveReportRow("ficReport6", "RelActEntrustDtl", "ficEntrustData", parActKeys, parPrjCaseKeys, parSqlCn, parSqlTrans)
        End Sub

        Public Shared Sub AutoSavePassDataToReport7(ByVal parActKeys As String, ByVal parPrjCaseKeys As String, ByRef parSqlCn As SqlConnection, ByRef parSqlTrans As SqlTransaction)
            SaveReportRow("ficReport7", "RelActSubSidyDtl", "ficSubsidyData", parActKeys, parPrjCaseKeys, parSqlCn, parSqlTrans)
        End Sub

        Public Shared Sub AutoDelReport6Data(ByVal parActKeys As String, ByVal parPrjCaseKeys As String, ByRef parSqlCn As SqlConnection, ByRef parSqlTrans As SqlTransaction)
            ' Removes only the row of this line and case, whereas SaveReportRow clears every case
            ' of the line.
            RunSql("Delete From ficReport6 Where ActKeys=@parActKeys And PrjCaseKeys=@parPrjCaseKeys", parActKeys, parPrjCaseKeys, parSqlCn, parSqlTrans)
        End Sub

        Public Shared Sub AutoDelReport7Data(ByVal parActKeys As String, ByVal parPrjCaseKeys As String, ByRef parSqlCn As SqlConnection, ByRef parSqlTrans As SqlTransaction)
            RunSql("Delete From ficReport7 Where ActKeys=@parActKeys And PrjCaseKeys=@parPrjCaseKeys", parActKeys, parPrjCaseKeys, parSqlCn, parSqlTrans)
        End Sub

        Private Shared Sub SaveReportRow(ByVal parRptTable As String, ByVal parRelTable As String, ByVal parCaseTable As String, ByVal parActKeys As String, ByVal parPrjCaseKeys As String, ByRef parSqlCn As SqlConnection, ByRef parSqlTrans As SqlTransaction)
            ' Every report row of the line is removed first, whatever its case, so afterwards the
            ' line has report rows only for parPrjCaseKeys, or none when no link row matches. The
            ' insert has no column list, so the report table's columns must follow the select's
            ' order.
            RunSql("Delete From " & parRptTable & " Where ActKeys=@parActKeys", parActKeys, parPrjCaseKeys, parSqlCn, parSqlTrans)
            ' The report table holds the link's pass columns, then every column of the case table.
            RunSql("Insert Into " & parRptTable & " Select R.ActKeys, R.PrjCaseKeys, R.PassFlag, R.PassDate, R.PassUser, R.attachFilesCode, F.* " &
                   " From " & parRelTable & " R Join " & parCaseTable & " F On LTrim(F.prjYear) + ':' + LTrim(F.prjCaseNo) = R.PrjCaseKeys " &
                   " Where R.ActKeys=@parActKeys And R.PrjCaseKeys=@parPrjCaseKeys", parActKeys, parPrjCaseKeys, parSqlCn, parSqlTrans)
        End Sub

        Private Shared Sub RunSql(ByVal parSql As String, ByVal parActKeys As String, ByVal parPrjCaseKeys As String, ByRef parSqlCn As SqlConnection, ByRef parSqlTrans As SqlTransaction)
            ' The command joins the caller's transaction, so both statements of SaveReportRow
            ' commit or roll back with it. Both parameters are added even when the SQL names only
            ' one.
            Using objCm As New SqlCommand(parSql, parSqlCn, parSqlTrans)
                With objCm.Parameters
                    .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parActKeys", parActKeys, SqlDbType.VarChar))
                    .Add(MyDBTools.DBSQLTool.GetSqlParameter("@parPrjCaseKeys", parPrjCaseKeys, SqlDbType.VarChar))
                End With
                objCm.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
