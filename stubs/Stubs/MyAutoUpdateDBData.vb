' Stand-in for the MyAutoUpdateDBData row writer: writes a DataTable's rows to a table as INSERT/UPDATE/DELETE.
Namespace MyAutoUpdateDBData

    Public Class EnumClass
        Public Enum SqlDMLType
            Insert
            Update
            Modify
            Delete
            Not_data_Insert
            Upd_PassDate_PassUser
            Not_Upd_AreadyAccPass_PriorityFic
        End Enum
    End Class

    Public Class AutoUpdateDB

        Private Shared ReadOnly strPassCols() As String = {"PassFlag", "PassDate", "PassUser", "PassDTime"}

        Public Shared Sub UpdateDataToDB(ByVal parTableName As String, ByVal parKeyCols As String(), ByVal parDT As DataTable, Optional ByVal parType As EnumClass.SqlDMLType = EnumClass.SqlDMLType.Insert, Optional ByRef parCm As SqlCommand = Nothing, Optional ByRef parCn As SqlConnection = Nothing, Optional ByRef parTrans As SqlTransaction = Nothing)
            Dim blnOwnCn As Boolean = (parCn Is Nothing)
            Dim objCn As SqlConnection = parCn
            Dim objTrans As SqlTransaction = parTrans
            Dim objCm As SqlCommand = parCm
            If blnOwnCn Then
                objCn = MyDBTools.DBSQLTool.NewCn()
                objTrans = objCn.BeginTransaction()
                objCm = Nothing
            End If
            Try
                ' Only the columns the table has are written (a joined DataTable may carry more).
                Dim dtTableCols As DataTable = MyDBTools.DBSQLTool.GetDBTable("Select * From " & parTableName & " Where 1=0", Nothing, Nothing, objCn, objTrans)
                Dim lstTableCols As New List(Of String)
                For Each objCol As DataColumn In dtTableCols.Columns
                    lstTableCols.Add(objCol.ColumnName)
                Next
                Dim lstCmds As List(Of KeyValuePair(Of String, List(Of SqlParameter))) = BuildCommands(parTableName, parKeyCols, parDT, parType, lstTableCols)
                If objCm Is Nothing Then
                    objCm = objCn.CreateCommand()
                    If Not blnOwnCn Then parCm = objCm
                End If
                objCm.Connection = objCn
                objCm.Transaction = objTrans
                For Each kvCmd As KeyValuePair(Of String, List(Of SqlParameter)) In lstCmds
                    With objCm
                        .CommandText = kvCmd.Key
                        .Parameters.Clear()
                        .Parameters.AddRange(kvCmd.Value.ToArray)
                        .ExecuteNonQuery()
                        .Parameters.Clear()
                    End With
                Next
                If blnOwnCn Then objTrans.Commit()
            Catch ex As Exception
                If blnOwnCn Then objTrans.Rollback()
                Throw
            Finally
                If blnOwnCn Then
                    objCm.Dispose()
                    MyDBTools.DBSQLTool.CloseCn(objCn)
                End If
            End Try
        End Sub

        ' One statement (text and its @p0.. parameters) per row that is not deleted; parTableCols: the table's columns (Nothing: all of parDT's).
        Friend Shared Function BuildCommands(ByVal parTableName As String, ByVal parKeyCols As String(), ByVal parDT As DataTable, ByVal parType As EnumClass.SqlDMLType, ByVal parTableCols As List(Of String)) As List(Of KeyValuePair(Of String, List(Of SqlParameter)))
            Dim lstCols As New List(Of DataColumn)
            For Each objCol As DataColumn In parDT.Columns
                If parTableCols IsNot Nothing AndAlso Not parTableCols.Contains(objCol.ColumnName, StringComparer.OrdinalIgnoreCase) Then Continue For
                lstCols.Add(objCol)
            Next

            Dim lstCmds As New List(Of KeyValuePair(Of String, List(Of SqlParameter)))
            For Each objRow As DataRow In parDT.Rows
                If objRow.RowState = DataRowState.Deleted Then Continue For
                Dim lstPars As New List(Of SqlParameter)
                Dim strSql As String = ""
                Select Case parType
                    Case EnumClass.SqlDMLType.Insert
                        Dim strCols As String = "", strVals As String = ""
                        For Each objCol As DataColumn In lstCols
                            If IsDBNull(objRow(objCol)) Then Continue For
                            If strCols <> "" Then strCols &= ", " : strVals &= ", "
                            strCols &= objCol.ColumnName
                            strVals &= AddPar(lstPars, objRow(objCol))
                        Next
                        If strCols = "" Then Continue For
                        strSql = "Insert Into " & parTableName & " (" & strCols & ") Values (" & strVals & ")"
                    Case EnumClass.SqlDMLType.Delete, EnumClass.SqlDMLType.Not_data_Insert
                        strSql = "Delete From " & parTableName & KeyWhere(objRow, parKeyCols, lstPars)
                    Case Else
                        Dim strSet As String = ""
                        For Each objCol As DataColumn In lstCols
                            If parKeyCols.Contains(objCol.ColumnName, StringComparer.OrdinalIgnoreCase) Then Continue For
                            If parType = EnumClass.SqlDMLType.Upd_PassDate_PassUser Then
                                If Not strPassCols.Contains(objCol.ColumnName, StringComparer.OrdinalIgnoreCase) Then Continue For
                            ElseIf IsDBNull(objRow(objCol)) Then
                                Continue For
                            End If
                            If strSet <> "" Then strSet &= ", "
                            strSet &= objCol.ColumnName & "=" & AddPar(lstPars, objRow(objCol))
                        Next
                        If strSet = "" Then Continue For
                        strSql = "Update " & parTableName & " Set " & strSet & KeyWhere(objRow, parKeyCols, lstPars)
                        If parType = EnumClass.SqlDMLType.Not_Upd_AreadyAccPass_PriorityFic Then strSql &= " And IsNull(PassFlag,'0')<>'1'"
                End Select
                lstCmds.Add(New KeyValuePair(Of String, List(Of SqlParameter))(strSql, lstPars))
            Next
            Return lstCmds
        End Function

        Private Shared Function KeyWhere(ByVal parRow As DataRow, ByVal parKeyCols As String(), ByVal parPars As List(Of SqlParameter)) As String
            Dim strWhere As String = ""
            For Each strKey As String In parKeyCols
                strWhere &= IIf(strWhere = "", " Where ", " And ")
                If IsDBNull(parRow(strKey)) Then
                    strWhere &= strKey & " Is Null"
                Else
                    strWhere &= strKey & "=" & AddPar(parPars, parRow(strKey))
                End If
            Next
            Return strWhere
        End Function

        Private Shared Function AddPar(ByVal parPars As List(Of SqlParameter), ByVal parVal As Object) As String
            Dim strName As String = "@p" & parPars.Count
            Dim objPar As New SqlParameter(strName, parVal)
            If TypeOf parVal Is String Then objPar.SqlDbType = SqlDbType.NVarChar
            parPars.Add(objPar)
            Return strName
        End Function

    End Class

End Namespace
