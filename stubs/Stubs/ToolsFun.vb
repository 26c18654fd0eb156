' Stand-in for the ToolsFun helper library: command tables, next number of a year, ROC/western dates, message box.
Namespace ToolsFun

    Public Class MsDbFun

        Public Shared Function GetDbTable(ByVal parCm As SqlCommand, Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing, Optional ByVal parTimeOut As Integer = -1) As DataTable
            If parCn IsNot Nothing Then parCm.Connection = parCn
            If parTrans IsNot Nothing Then parCm.Transaction = parTrans
            If parTimeOut >= 0 Then parCm.CommandTimeout = parTimeOut
            Dim blnOwnCn As Boolean = (parCm.Connection Is Nothing)
            If blnOwnCn Then parCm.Connection = MyDBTools.DBSQLTool.NewCn()
            Try
                Dim dtResult As New DataTable
                Using objDA As New SqlDataAdapter(parCm)
                    objDA.Fill(dtResult)
                End Using
                Return dtResult
            Finally
                If blnOwnCn Then
                    Dim objCn As SqlConnection = parCm.Connection
                    parCm.Connection = Nothing
                    MyDBTools.DBSQLTool.CloseCn(objCn)
                End If
            End Try
        End Function

        ' parHoldLock is kept for the callers' signature; the number is read in the caller's transaction when one is given.
        Public Shared Function GetDbTableYearInc(ByVal parTableName As String, ByVal parYearCol As String, ByVal parYear As Integer, ByVal parNoCol As String, ByVal parStep As Integer, Optional ByVal parHoldLock As Boolean = False, Optional ByVal parCn As SqlConnection = Nothing, Optional ByVal parTrans As SqlTransaction = Nothing) As Integer
            Dim strSql As String = "Select Max(" & parNoCol & ") From " & parTableName & " Where " & parYearCol & "=@parYear"
            Dim objParams As New MyDBTools.DBBaseTool.ParameterCollection
            objParams.Add(MyDBTools.DBSQLTool.GetSqlParameter("@parYear", parYear, SqlDbType.Int))
            Dim strMax As String = MyDBTools.DBSQLTool.GetDBVal(strSql, objParams, parCn, parTrans)
            If strMax = "" Then Return 1
            Return CInt(Val(strMax)) + parStep
        End Function

    End Class

    Public Class WebDateFun

        ' parMode 0: "yyyy/MM/dd" text; 1: a Date. Empty or not a date: Nothing.
        Public Shared Function StrToDate(ByVal parDate As String, ByVal parMode As Integer) As Object
            Dim strDate As String = Trim(parDate & "")
            If strDate = "" Then Return Nothing
            Dim strTime As String = ""
            Dim intSpace As Integer = strDate.IndexOf(" "c)
            If intSpace > 0 Then
                strTime = Trim(strDate.Substring(intSpace + 1))
                strDate = strDate.Substring(0, intSpace)
            End If
            Dim strParts() As String = strDate.Split("/"c, "-"c, "."c)
            Dim intY, intM, intD As Integer
            If strParts.Length = 3 Then
                For Each strPart As String In strParts
                    If Not Regex.IsMatch(strPart, "^\d{1,4}$") Then Return Nothing
                Next
                intY = CInt(strParts(0)) : intM = CInt(strParts(1)) : intD = CInt(strParts(2))
            ElseIf strParts.Length = 1 AndAlso Regex.IsMatch(strDate, "^\d{6,8}$") Then
                ' 1120715 / 990715 (ROC) or 20230715 (western)
                intY = CInt(strDate.Substring(0, strDate.Length - 4))
                intM = CInt(strDate.Substring(strDate.Length - 4, 2))
                intD = CInt(strDate.Substring(strDate.Length - 2, 2))
            Else
                Return Nothing
            End If
            If intY < 1911 Then intY += 1911
            If intM < 1 OrElse intM > 12 OrElse intD < 1 OrElse intY > 9999 OrElse intD > Date.DaysInMonth(intY, intM) Then Return Nothing
            Dim dtmResult As New Date(intY, intM, intD)
            If parMode = 1 Then
                Dim tsTime As TimeSpan
                If strTime <> "" AndAlso TimeSpan.TryParse(strTime, tsTime) Then dtmResult = dtmResult.Add(tsTime)
                Return dtmResult
            End If
            Return dtmResult.ToString("yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

    Public Class WebMsgFun

        Public Shared Sub Show(ByVal parMsg As String)
            MyWebTools.WebMsgBox.Show(parMsg)
        End Sub

    End Class

End Namespace
