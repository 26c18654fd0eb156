Imports System.Data.SqlClient
Imports MyDBTools.DBBaseTool
Imports MyAutoUpdateDBData.EnumClass

Namespace Global.DB.BeltaLor.DAT.DAL

    ''' <summary>
    ''' Reads and writes one table; the table is named by the class T that inherits it.
    ''' </summary>
    Public Class DALTable(Of T)

        ''' <summary>
        ''' Key columns handed to UpdateDataToDB for each table name; a table missing here makes
        ''' AutoUpdateDataToDBSrv throw KeyNotFoundException. Being Shared in a generic class, each
        ''' closed type holds its own copy.
        ''' </summary>
        Private Shared ReadOnly objKeyCols As New Dictionary(Of String, String()) From {
            {"ficEntrustData", {"prjYear", "prjCaseNo"}}, {"ficSubsidyData", {"prjYear", "prjCaseNo"}},
            {"RelActEntrustDtl", {"ActKeys"}}, {"RelActSubSidyDtl", {"ActKeys"}},
            {"RelEntrustMemo", {"ActKeys", "PrjCaseKeys"}}, {"RelSubSidyMemo", {"ActKeys", "PrjCaseKeys"}},
            {"ficEntrustMemo", {"memoYear", "memoNo"}}, {"ficSubsidyMemo", {"memoYear", "memoNo"}}}

        Protected Shared ReadOnly Property strTableName As String
            Get
                ' This is the bare class name without its namespace: ficEntrustData inherits
                ' CaseTable(Of ficEntrustData), so its queries run against the table
                ' ficEntrustData.
                Return GetType(T).Name
            End Get
        End Property

        Public Shared Function GetEmptyDT() As DataTable
            ' Where 1=0 returns the columns with no rows.
            Return MyDBTools.DBSQLTool.GetDBTable("Select * From " & strTableName & " Where 1=0")
        End Function

        Public Shared Function GetEmptyDTByStringType() As DataTable
            ' Same column names and order as the table, with every column typed String and no
            ' rows.
            Dim dt As New DataTable(strTableName)
            For Each objCol As DataColumn In GetEmptyDT().Columns
                dt.Columns.Add(objCol.ColumnName, GetType(String))
            Next
            Return dt
        End Function

        Public Shared Sub AutoUpdateDataToDBSrv(ByVal parDT As DataTable, Optional ByVal parType As SqlDMLType = SqlDMLType.Insert, Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing)
            ' parType picks the kind of statement and defaults to Insert; the key columns come
            ' from objKeyCols by table name.
            MyAutoUpdateDBData.AutoUpdateDB.UpdateDataToDB(strTableName, objKeyCols(strTableName), parDT, parType, parSqlCm, parSqlCn, parSqlTrans)
        End Sub

        Protected Shared Function GetSelectTable(ByVal parWhereTxt As String, ByVal parParams As ParameterCollection, ByVal parSelectTxt As String, ByVal parOrderTxt As String, ByRef parSqlCm As SqlCommand, ByRef parSqlCn As SqlConnection, ByRef parSqlTrans As SqlTransaction) As DataTable
            ' Where 1=1 lets every filter start with " And ". parWhereTxt is pasted in as raw SQL
            ' after it, so it must start with And as well. An empty select text selects *.
            Dim strSql As String = "Select " & IIf(parSelectTxt & "" = "", "*", parSelectTxt) & " From " & strTableName & " Where 1=1 " & parWhereTxt
            If parOrderTxt & "" <> "" Then strSql &= " Order By " & parOrderTxt
            Return MyDBTools.DBSQLTool.GetDBTable(strSql, parParams, parSqlCm, parSqlCn, parSqlTrans)
        End Function
    End Class

    ''' <summary>A case table (ficEntrustData, ficSubsidyData), keyed by prjYear and prjCaseNo.</summary>
    Public Class CaseTable(Of T)
        Inherits DALTable(Of T)

        ''' <summary>
        ''' prjYear is always filtered. A case number of 0 or less drops the case filter and returns
        ''' every case of that year, ordered by prjCaseNo unless parOrderTxt is given.
        ''' </summary>
        Public Shared Function GetSelectData(ByVal parPrjYear As Integer, ByVal parPrjCaseNo As Integer, Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing, Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing) As DataTable
            Dim parParams As New ParameterCollection
            Dim strWhere As String = " And prjYear=@parPrjYear "
            parParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parPrjYear", parPrjYear, SqlDbType.SmallInt))
            If parPrjCaseNo > 0 Then
                strWhere &= " And prjCaseNo=@parPrjCaseNo "
                parParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parPrjCaseNo", parPrjCaseNo, SqlDbType.Int))
            End If
            ' GetSelectData takes no parameter collection, so any values in parWhereTxt have to be
            ' part of the text itself.
            Return GetSelectTable(strWhere & parWhereTxt, parParams, parSelectTxt, IIf(parOrderTxt & "" = "", "prjCaseNo", parOrderTxt), parSqlCm, parSqlCn, parSqlTrans)
        End Function
    End Class

    ''' <summary>A voucher line link (RelActEntrustDtl, RelActSubSidyDtl), read joined with its case TCase.</summary>
    Public Class RelDtlTable(Of T, TCase)
        Inherits DALTable(Of T)

        Public Shared Function GetSelectDT(ByVal parActKeys As String, Optional ByVal parPrjCaseKeys As String = Nothing, Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing, Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing) As DataTable
            ' The link's columns come first, so PassFlag, PassDate and PassUser are the link's.
            Dim strSql As String = "Select " & IIf(parSelectTxt & "" = "", "R.*, F.*", parSelectTxt) & " From " & strTableName & " R" &
                " Join " & GetType(TCase).Name & " F On LTrim(F.prjYear) + ':' + LTrim(F.prjCaseNo) = R.PrjCaseKeys" &
                " Where R.ActKeys=@parActKeys " & parWhereTxt
            ' ActKeys is always required; an empty parPrjCaseKeys returns all cases linked to the
            ' line.
            Dim parParams As New ParameterCollection
            parParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parActKeys", parActKeys, SqlDbType.VarChar))
            If parPrjCaseKeys & "" <> "" Then
                strSql &= " And R.PrjCaseKeys=@parPrjCaseKeys "
                parParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parPrjCaseKeys", parPrjCaseKeys, SqlDbType.VarChar))
            End If
            ' There is no default order here, unlike the other readers.
            If parOrderTxt & "" <> "" Then strSql &= " Order By " & parOrderTxt
            Return MyDBTools.DBSQLTool.GetDBTable(strSql, parParams, parSqlCm, parSqlCn, parSqlTrans)
        End Function
    End Class

    ''' <summary>The memos picked for a voucher line (RelEntrustMemo, RelSubSidyMemo).</summary>
    Public Class RelMemoTable(Of T)
        Inherits DALTable(Of T)

        Public Shared Function GetSelectDT(ByVal parActKeys As String, Optional ByVal parPrjCaseKeys As String = Nothing, Optional ByVal parMemoKeys As String = Nothing, Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing, Optional ByVal parParams As ParameterCollection = Nothing, Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing) As DataTable
            ' A passed collection is extended in place, so parameters named in parWhereTxt go
            ' along with these, and the caller's collection still holds the added ones after the
            ' call.
            If parParams Is Nothing Then parParams = New ParameterCollection
            Dim strWhere As String = " And ActKeys=@parActKeys "
            parParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parActKeys", parActKeys, SqlDbType.VarChar))
            If parPrjCaseKeys & "" <> "" Then
                strWhere &= " And PrjCaseKeys=@parPrjCaseKeys "
                parParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parPrjCaseKeys", parPrjCaseKeys, SqlDbType.VarChar))
            End If
            If parMemoKeys & "" <> "" Then
                strWhere &= " And MemoKeys=@parMemoKeys "
                parParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parMemoKeys", parMemoKeys, SqlDbType.VarChar))
            End If
            Return GetSelectTable(strWhere & parWhereTxt, parParams, parSelectTxt, IIf(parOrderTxt & "" = "", "MemoKeys", parOrderTxt), parSqlCm, parSqlCn, parSqlTrans)
        End Function
    End Class

    ''' <summary>A memo list (ficEntrustMemo, ficSubsidyMemo), keyed by memoYear and memoNo.</summary>
    Public Class MemoTable(Of T)
        Inherits DALTable(Of T)

        Public Shared Function GetSelectDT(ByVal parMemoYear As Integer, Optional ByVal parMemoNo As Integer = 0, Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing, Optional ByVal parParams As ParameterCollection = Nothing, Optional ByRef parSqlCm As SqlCommand = Nothing, Optional ByRef parSqlCn As SqlConnection = Nothing, Optional ByRef parSqlTrans As SqlTransaction = Nothing) As DataTable
            If parParams Is Nothing Then parParams = New ParameterCollection
            Dim strWhere As String = ""
            ' Both filters are optional: a year or number of 0 or less drops that filter, so 0 and
            ' 0 return every memo, ordered by memoNo.
            If parMemoYear > 0 Then
                strWhere &= " And memoYear=@parMemoYear "
                parParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parMemoYear", parMemoYear, SqlDbType.SmallInt))
            End If
            If parMemoNo > 0 Then
                strWhere &= " And memoNo=@parMemoNo "
                parParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parMemoNo", parMemoNo, SqlDbType.Int))
            End If
            Return GetSelectTable(strWhere & parWhereTxt, parParams, parSelectTxt, IIf(parOrderTxt & "" = "", "memoNo", parOrderTxt), parSqlCm, parSqlCn, parSqlTrans)
        End Function
    End Class

    ''' <summary>
    ''' The empty body only gives CaseTable its table name through T.
    ''' </summary>
    Public Class ficEntrustData
        Inherits CaseTable(Of ficEntrustData)
    End Class

    Public Class ficSubsidyData
        Inherits CaseTable(Of ficSubsidyData)

        Public Shared Function GetSelectDT(ByVal parPrjYear As Integer, Optional ByVal parPrjCaseNo As Integer = 0, Optional ByVal parSelectTxt As String = Nothing, Optional ByVal parWhereTxt As String = Nothing, Optional ByVal parOrderTxt As String = Nothing) As DataTable
            ' No command, connection or transaction is passed on, so these reads always take
            ' GetSelectData's Nothing defaults.
            Return GetSelectData(parPrjYear, parPrjCaseNo, parSelectTxt, parWhereTxt, parOrderTxt)
        End Function
    End Class

    ''' <summary>
    ''' Binds the entrust link table to ficEntrustData for the join in GetSelectDT.
    ''' </summary>
    Public Class RelActEntrustDtl
        Inherits RelDtlTable(Of RelActEntrustDtl, ficEntrustData)
    End Class

    Public Class RelActSubSidyDtl
        Inherits RelDtlTable(Of RelActSubSidyDtl, ficSubsidyData)
    End Class

    ''' <summary>
    ''' The memo link tables need only the shared reader; objKeyCols keys them on ActKeys and
    ''' PrjCaseKeys.
    ''' </summary>
    Public Class RelEntrustMemo
        Inherits RelMemoTable(Of RelEntrustMemo)
    End Class

    Public Class RelSubSidyMemo
        Inherits RelMemoTable(Of RelSubSidyMemo)
    End Class

    Public Class ficEntrustMemo
        Inherits MemoTable(Of ficEntrustMemo)
    End Class

    Public Class ficSubsidyMemo
        Inherits MemoTable(Of ficSubsidyMemo)
    End Class

End Namespace
