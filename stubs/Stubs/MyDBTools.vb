' Stand-in for the MyDBTools data library: SQL Server helpers (parameters, connections, single values, tables).
Namespace MyDBTools

    Namespace DBBaseTool
        Public Class ParameterCollection
            Inherits List(Of SqlParameter)
        End Class
    End Namespace

    Public Class DBSQLTool

        ' The transaction CheckConnection began on a connection, for callers that hand in the connection alone.
        Private Shared ReadOnly objCnTrans As New Runtime.CompilerServices.ConditionalWeakTable(Of SqlConnection, SqlTransaction)

        Public Shared Function GetSqlParameter(ByVal parName As String, ByVal parValue As Object, ByVal parType As SqlDbType) As SqlParameter
            Dim objPar As New SqlParameter(parName, parType)
            If parValue Is Nothing Then
                objPar.Value = DBNull.Value
            Else
                objPar.Value = parValue
            End If
            Return objPar
        End Function

        Public Shared Function NewCn(Optional ByVal parCnStr As String = Nothing) As SqlConnection
            If parCnStr & "" = "" Then parCnStr = ConfigurationManager.ConnectionStrings("DefaultConnection").ConnectionString
            Dim objCn As New SqlConnection(parCnStr)
            objCn.Open()
            Return objCn
        End Function

        Public Shared Sub CloseCn(ByRef parCn As SqlConnection)
            If parCn Is Nothing Then Return
            parCn.Close()
            parCn.Dispose()
            parCn = Nothing
        End Sub

        Public Shared Function GetDBVal(ByVal parSql As String, Optional ByVal parParams As DBBaseTool.ParameterCollection = Nothing, Optional ByRef parCn As SqlConnection = Nothing, Optional ByRef parTrans As SqlTransaction = Nothing) As String
            Dim dtVal As DataTable = GetDBTable(parSql, parParams, Nothing, parCn, parTrans)
            If dtVal.Rows.Count = 0 OrElse dtVal.Columns.Count = 0 Then Return ""
            Return dtVal.Rows(0)(0) & ""
        End Function

        Public Shared Function GetDBTable(ByVal parSql As String, Optional ByVal parParams As DBBaseTool.ParameterCollection = Nothing, Optional ByRef parCm As SqlCommand = Nothing, Optional ByRef parCn As SqlConnection = Nothing, Optional ByRef parTrans As SqlTransaction = Nothing) As DataTable
            Dim objCn As SqlConnection = parCn
            Dim objTrans As SqlTransaction = parTrans
            ' A command handed in without a connection argument keeps its own open connection.
            If objCn Is Nothing AndAlso parCm IsNot Nothing AndAlso parCm.Connection IsNot Nothing AndAlso parCm.Connection.State = ConnectionState.Open Then
                objCn = parCm.Connection
                objTrans = parCm.Transaction
            End If
            If objCn IsNot Nothing AndAlso objTrans Is Nothing Then objCnTrans.TryGetValue(objCn, objTrans)
            If objTrans IsNot Nothing AndAlso objTrans.Connection Is Nothing Then objTrans = Nothing
            Dim blnOwnCn As Boolean = (objCn Is Nothing)
            If blnOwnCn Then objCn = NewCn()
            Dim objCm As SqlCommand = parCm
            If objCm Is Nothing Then objCm = New SqlCommand
            Try
                With objCm
                    .Connection = objCn
                    .Transaction = objTrans
                    .CommandText = parSql
                    .Parameters.Clear()
                    If parParams IsNot Nothing Then
                        For Each objPar As SqlParameter In parParams
                            .Parameters.Add(objPar)
                        Next
                    End If
                End With
                Dim dtResult As New DataTable
                Using objDA As New SqlDataAdapter(objCm)
                    objDA.Fill(dtResult)
                End Using
                Return dtResult
            Finally
                ' The parameters may be handed to another command afterwards.
                objCm.Parameters.Clear()
                If blnOwnCn Then CloseCn(objCn)
            End Try
        End Function

        Public Shared Function CheckConnection(ByRef parCm As SqlCommand, ByRef parTrans As SqlTransaction, ByRef parCn As SqlConnection) As Boolean
            If parCn Is Nothing Then
                parCn = NewCn()
                parTrans = parCn.BeginTransaction()
                objCnTrans.Add(parCn, parTrans)
                parCm = parCn.CreateCommand()
                parCm.Transaction = parTrans
                Return True
            End If
            If parCm Is Nothing Then
                parCm = parCn.CreateCommand()
                parCm.Transaction = parTrans
            End If
            Return False
        End Function

        Friend Shared Sub ExecSql(ByVal parSql As String, ByVal parParams As DBBaseTool.ParameterCollection, ByVal parCn As SqlConnection, ByVal parTrans As SqlTransaction)
            Using objCm As New SqlCommand(parSql, parCn, parTrans)
                For Each objPar As SqlParameter In parParams
                    objCm.Parameters.Add(objPar)
                Next
                objCm.ExecuteNonQuery()
                objCm.Parameters.Clear()
            End Using
        End Sub

    End Class

End Namespace
