Imports System.Data.SqlClient

Namespace Tests

    ''' <summary>Reads and types rows into the database through the SQL Server stand-in.</summary>
    Public Module Db

        Private ReadOnly strCn As String = Configuration.ConfigurationManager.ConnectionStrings("DefaultConnection").ConnectionString

        Public Function Exec(ByVal parSql As String, ParamArray parValues() As Object) As Integer
            Using objCn As New SqlConnection(strCn), objCm As SqlCommand = NewCommand(objCn, parSql, parValues)
                Return objCm.ExecuteNonQuery()
            End Using
        End Function

        Public Function Scalar(ByVal parSql As String, ParamArray parValues() As Object) As String
            Using objCn As New SqlConnection(strCn), objCm As SqlCommand = NewCommand(objCn, parSql, parValues)
                Return objCm.ExecuteScalar() & ""
            End Using
        End Function

        Public Function Table(ByVal parSql As String, ParamArray parValues() As Object) As DataTable
            Dim dt As New DataTable
            Using objCn As New SqlConnection(strCn), objCm As SqlCommand = NewCommand(objCn, parSql, parValues)
                dt.Load(objCm.ExecuteReader())
            End Using
            Return dt
        End Function

        ''' <summary>Empties every table, so each test starts from its own rows.</summary>
        Public Sub Clear()
            For Each strTable As String In {"actMain", "actMain1", "actMain2", "actVisa", "actVisa1", "actVisa2", "actPay", "actPayVisa", "actPayVisa1",
                                            "codPlanCode", "codOutlayCode", "RptGroupWordNum", "sysMenuBase", "sysGroupData", "sysUserPower",
                                            "ficEntrustData", "ficSubsidyData", "RelActEntrustDtl", "RelActSubSidyDtl", "RelEntrustMemo", "RelSubSidyMemo",
                                            "ficEntrustMemo", "ficSubsidyMemo", "ficReport6", "ficReport7", "fileDetail", "fileDetailTemp"}
                Exec("Delete From " & strTable)
            Next
        End Sub

        ''' <summary>A voucher with one visa line: document parWordNum, line parAcvNo, outlay code and money.</summary>
        Public Sub AddVoucherLine(ByVal parAcmNo As Integer, ByVal parAcvNo As Integer, ByVal parWordNum As String, ByVal parPayName As String, ByVal parOutlayCode As String, Optional ByVal parMoney As Decimal = 1000, Optional ByVal parMemo As String = "測試摘要", Optional ByVal parDepCode As String = "D01")
            If Scalar("Select Count(*) From actMain Where acmYear=112 And acmNo=@p0", parAcmNo) = "0" Then
                Exec("Insert Into actMain (acmYear, acmNo, acmDate, acmWordNum, acmPayName, acmMemo, acmWorkDepCode) Values (112, @p0, @p1, @p2, @p3, @p4, @p5)",
                     parAcmNo, New Date(2023, 3, 1), parWordNum, parPayName, parMemo, parDepCode)
            End If
            Exec("Insert Into actVisa (acmYear, acmNo, acvNo, acmNoPrv, acvOutlayYear, acvOutlayCode, acvPlanCode, acvMoney, acvMemo) Values (112, @p0, @p1, @p0, 112, @p2, 'P1', @p3, @p4)",
                 parAcmNo, parAcvNo, parOutlayCode, parMoney, parMemo)
        End Sub

        Private Function NewCommand(ByVal parCn As SqlConnection, ByVal parSql As String, ByVal parValues() As Object) As SqlCommand
            parCn.Open()
            Dim objCm As New SqlCommand(parSql, parCn)
            For intIdx As Integer = 0 To parValues.Length - 1
                objCm.Parameters.AddWithValue("@p" & intIdx, IIf(parValues(intIdx) Is Nothing, DBNull.Value, parValues(intIdx)))
            Next
            Return objCm
        End Function

    End Module

End Namespace
