' Stand-in for SQL Server: one client's TDS 7.4 conversation, served by its own PostgreSQL session.
Public Class TdsSession
    Private objClient As TcpClient
    Private objNet As NetworkStream
    Private objPg As NpgsqlConnection
    Private objOut As New MemoryStream
    Private intPacketSize As Integer = 4096
    Private blnInTx As Boolean
    Private lngTxId As Long
    Private Shared lngLastTxId As Long
    ' Chinese_Taiwan_Stroke_CI_AS: LCID 0x0404, ignore case/kana/width; VARCHAR travels as code page 950.
    Private Shared ReadOnly bytCollation As Byte() = {&H4, &H4, &HD0, &H0, &H0}
    Private Shared ReadOnly objAnsi As Encoding = Encoding.GetEncoding(950)

    Public Sub New(parClient As TcpClient)
        objClient = parClient
        objNet = parClient.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim intType, intStatus As Integer
                Dim bytMsg As Byte() = ReadMessage(intType, intStatus)
                If bytMsg Is Nothing Then Exit Do
                If intType <> &H12 AndAlso intType <> &H10 AndAlso objPg IsNot Nothing Then OpenPg()
                ' A reset only rolls back an open transaction and drops temporary tables, and
                ' session settings stay as they were, whereas SQL Server's connection reset also
                ' restores session settings and the login's database.
                If (intStatus And &H8) <> 0 Then ResetSession()
                Select Case intType
                    Case &H12 : SendPreLogin()
                    Case &H10 : DoLogin(bytMsg)
                    Case 1 : DoBatch(bytMsg)
                    Case 3 : DoRpc(bytMsg)
                    Case &HE : DoTransaction(bytMsg)
                    Case 6 : WriteDone(&HFD, &H20, 0, 0)
                End Select
                SendOut()
            Loop
        Catch ex As Exception
            Console.Error.WriteLine("TDS session ended: " & ex.Message)
        Finally
            If objPg IsNot Nothing Then objPg.Dispose()
            objClient.Close()
        End Try
    End Sub

    ' ---- packets ----
    Private Function ReadMessage(ByRef parType As Integer, ByRef parStatus As Integer) As Byte()
        Dim objMsg As New MemoryStream
        Dim bytHead(7) As Byte
        Dim blnFirst As Boolean = True
        Do
            If Not ReadAll(bytHead, 8) Then Return Nothing
            Dim intLen As Integer = bytHead(2) * 256 + bytHead(3)
            Dim bytBody(intLen - 9) As Byte
            If Not ReadAll(bytBody, intLen - 8) Then Return Nothing
            objMsg.Write(bytBody, 0, bytBody.Length)
            If blnFirst Then
                parType = bytHead(0)
                parStatus = bytHead(1)
                blnFirst = False
            End If
            If (bytHead(1) And 1) <> 0 Then Return objMsg.ToArray
        Loop
    End Function

    Private Function ReadAll(parBuf As Byte(), parCount As Integer) As Boolean
        Dim intGot As Integer = 0
        Do While intGot < parCount
            Dim n As Integer = objNet.Read(parBuf, intGot, parCount - intGot)
            If n <= 0 Then Return False
            intGot += n
        Loop
        Return True
    End Function

    Private Sub SendOut()
        Dim bytAll As Byte() = objOut.ToArray
        objOut.SetLength(0)
        Dim intPos As Integer = 0, intId As Integer = 1
        Do
            Dim intLen As Integer = Math.Min(intPacketSize - 8, bytAll.Length - intPos)
            Dim bytPkt(intLen + 7) As Byte
            bytPkt(0) = 4
            bytPkt(1) = If(intPos + intLen >= bytAll.Length, 1, 0)
            bytPkt(2) = (intLen + 8) >> 8
            bytPkt(3) = (intLen + 8) And 255
            bytPkt(6) = intId And 255
            Array.Copy(bytAll, intPos, bytPkt, 8, intLen)
            objNet.Write(bytPkt, 0, bytPkt.Length)
            intPos += intLen
            intId += 1
        Loop Until intPos >= bytAll.Length
    End Sub

    ' ---- token writing ----
    Private Sub WB(parVal As Integer)
        objOut.WriteByte(CByte(parVal And 255))
    End Sub

    Private Sub WBytes(parBytes As Byte())
        objOut.Write(parBytes, 0, parBytes.Length)
    End Sub

    Private Sub W16(parVal As Integer)
        WBytes(BitConverter.GetBytes(CUShort(parVal And &HFFFF)))
    End Sub

    Private Sub W32(parVal As Long)
        WBytes(BitConverter.GetBytes(CUInt(parVal And &HFFFFFFFFL)))
    End Sub

    Private Sub W64(parVal As Long)
        WBytes(BitConverter.GetBytes(parVal))
    End Sub

    Private Sub WBVarChar(parText As String)
        WB(parText.Length)
        WBytes(Encoding.Unicode.GetBytes(parText))
    End Sub

    ' Token with a 2-byte length before its body.
    Private Sub WriteToken(parToken As Integer, parBody As Action)
        Dim objSave As MemoryStream = objOut
        objOut = New MemoryStream
        parBody()
        Dim bytBody As Byte() = objOut.ToArray
        objOut = objSave
        WB(parToken)
        W16(bytBody.Length)
        WBytes(bytBody)
    End Sub

    Private Sub WriteEnv(parType As Integer, parNew As String, parOld As String)
        WriteToken(&HE3, Sub()
                             WB(parType)
                             WBVarChar(parNew)
                             WBVarChar(parOld)
                         End Sub)
    End Sub

    Private Sub WriteTxEnv(parType As Integer, parNew As Long, parOld As Long)
        WriteToken(&HE3, Sub()
                             WB(parType)
                             For Each lngId As Long In New Long() {parNew, parOld}
                                 If lngId = 0 Then
                                     WB(0)
                                 Else
                                     WB(8)
                                     W64(lngId)
                                 End If
                             Next
                         End Sub)
    End Sub

    Private Sub WriteDone(parToken As Integer, parStatus As Integer, parCmd As Integer, parCount As Long)
        WB(parToken)
        W16(parStatus)
        W16(parCmd)
        W64(parCount)
    End Sub

    Private Sub WriteError(parMsg As String)
        WriteToken(&HAA, Sub()
                             W32(50000)
                             WB(1)
                             WB(16)
                             W16(parMsg.Length)
                             WBytes(Encoding.Unicode.GetBytes(parMsg))
                             WBVarChar("SqlServerStandIn")
                             WBVarChar("")
                             W32(1)
                         End Sub)
    End Sub

    ' ---- login ----
    Private Sub SendPreLogin()
        ' VERSION, ENCRYPTION (2 = not supported), INSTOPT, MARS (off)
        Dim intOff As Integer = 21
        ' ENCRYPTION answers not supported and MARS is off, so clients get neither TLS nor
        ' multiple active result sets here, though SQL Server can offer both.
        For Each intOpt As Integer() In New Integer()() {New Integer() {0, 0, 6}, New Integer() {1, 6, 1}, New Integer() {2, 7, 1}, New Integer() {4, 8, 1}}
            WB(intOpt(0))
            WB(0)
            WB(intOff + intOpt(1))
            WB(0)
            WB(intOpt(2))
        Next
        WB(&HFF)
        WBytes(New Byte() {15, 0, 7, 208, 0, 0, 2, 0, 0})
    End Sub

    Private Sub DoLogin(parMsg As Byte())
        intPacketSize = Math.Max(512, Math.Min(32767, BitConverter.ToInt32(parMsg, 8)))
        ' The user name and password in the login are never read: the login succeeds whenever
        ' PostgreSQL opens with the fixed connection string, and the database named here is only
        ' echoed back in the ENVCHANGE, not used, whereas SQL Server checks the credentials and
        ' refuses a database that does not exist.
        Dim strDb As String = Encoding.Unicode.GetString(parMsg, BitConverter.ToUInt16(parMsg, 68), BitConverter.ToUInt16(parMsg, 70) * 2)
        If strDb = "" Then strDb = "master"
        Try
            OpenPg()
        Catch ex As Exception
            WriteError("Login failed: " & ex.Message)
            WriteDone(&HFD, 2, 0, 0)
            Return
        End Try
        WriteEnv(1, strDb, "master")
        WriteToken(&HE3, Sub()
                             WB(7)
                             WB(5)
                             WBytes(bytCollation)
                             WB(0)
                         End Sub)
        WriteEnv(4, intPacketSize.ToString, "4096")
        WriteToken(&HAD, Sub()
                             WB(1)
                             WBytes(New Byte() {&H74, 0, 0, 4})
                             WBVarChar("Microsoft SQL Server")
                             WBytes(New Byte() {15, 0, 7, 208})
                         End Sub)
        WriteDone(&HFD, 0, 0, 0)
    End Sub

    ' A session of its own, not pooled; opened again when PostgreSQL was restarted meanwhile.
    Private Sub OpenPg()
        If objPg IsNot Nothing Then
            If objPg.FullState = Data.ConnectionState.Open Then Return
            objPg.Dispose()
            blnInTx = False
        End If
        Dim objB As New NpgsqlConnectionStringBuilder(PgConnString)
        objB.Pooling = False
        objPg = New NpgsqlConnection(objB.ConnectionString)
        objPg.Open()
    End Sub

    Private Sub ResetSession()
        If objPg Is Nothing Then Return
        Try
            If blnInTx Then Exec("ROLLBACK")
            blnInTx = False
            Exec("DISCARD TEMP")
        Catch ex As Exception
            objPg.Dispose()
            objPg = Nothing
            blnInTx = False
            OpenPg()
        End Try
    End Sub

    Private Sub Exec(parSql As String)
        Using objCm As New NpgsqlCommand(parSql, objPg)
            objCm.ExecuteNonQuery()
        End Using
    End Sub

    ' ---- requests ----
    Private Sub DoBatch(parMsg As Byte())
        Dim intHead As Integer = BitConverter.ToInt32(parMsg, 0)
        RunSql(Encoding.Unicode.GetString(parMsg, intHead, parMsg.Length - intHead), New List(Of Object()), False)
    End Sub

    Private Sub DoTransaction(parMsg As Byte())
        Dim p As Integer = BitConverter.ToInt32(parMsg, 0)
        Dim intReq As Integer = BitConverter.ToUInt16(parMsg, p)
        p += 2
        ' The isolation level byte is skipped, so BEGIN runs at PostgreSQL's default level,
        ' whereas SQL Server applies the level the client asks for.
        If intReq = 5 Then p += 1 ' isolation level
        Dim strName As String = Encoding.Unicode.GetString(parMsg, p + 1, parMsg(p) * 2)
        Try
            Select Case intReq
                Case 5
                    Exec("BEGIN")
                    blnInTx = True
                    lngTxId = Threading.Interlocked.Increment(lngLastTxId)
                    WriteTxEnv(8, lngTxId, 0)
                Case 7
                    blnInTx = False
                    Exec("COMMIT")
                    WriteTxEnv(9, 0, lngTxId)
                Case 8
                    If strName <> "" Then
                        Exec("ROLLBACK TO SAVEPOINT """ & strName & """")
                    Else
                        blnInTx = False
                        Exec("ROLLBACK")
                        WriteTxEnv(10, 0, lngTxId)
                    End If
                Case 9
                    Exec("SAVEPOINT """ & strName & """")
            End Select
            WriteDone(&HFD, 0, 0, 0)
        Catch ex As Exception
            WriteError(ErrorText(ex))
            WriteDone(&HFD, 2, 0, 0)
        End Try
    End Sub

    Private Sub DoRpc(parMsg As Byte())
        Dim p As Integer = BitConverter.ToInt32(parMsg, 0)
        Dim intNameLen As Integer = BitConverter.ToUInt16(parMsg, p)
        Dim strProc As String
        p += 2
        If intNameLen = &HFFFF Then
            strProc = "#" & BitConverter.ToUInt16(parMsg, p)
            p += 2
        Else
            strProc = Encoding.Unicode.GetString(parMsg, p, intNameLen * 2).ToLowerInvariant
            p += intNameLen * 2
        End If
        p += 2 ' option flags
        Dim lstPar As New List(Of Object())
        Try
            Do While p < parMsg.Length AndAlso parMsg(p) <> &H80 AndAlso parMsg(p) <> &HFF
                Dim strName As String = Encoding.Unicode.GetString(parMsg, p + 1, parMsg(p) * 2)
                p += 1 + parMsg(p) * 2 + 1
                Dim objType As NpgsqlDbType
                Dim objVal As Object = ReadValue(parMsg, p, objType)
                lstPar.Add(New Object() {strName, objType, objVal})
            Loop
        Catch ex As Exception
            WriteError(ex.Message)
            WriteDone(&HFE, 2, 0, 0)
            Return
        End Try
        ' Only sp_executesql, by name or by its procedure id, is run, whereas SQL Server executes
        ' any stored procedure; prepared-statement calls such as sp_prepexec also end in the error
        ' below.
        If (strProc = "#10" OrElse strProc.EndsWith("sp_executesql")) AndAlso lstPar.Count > 0 Then
            Dim strSql As String = lstPar(0)(2) & ""
            lstPar.RemoveAt(0)
            If lstPar.Count > 0 AndAlso (lstPar(0)(0) = "" OrElse lstPar(0)(0).ToString.ToLower = "@params") Then lstPar.RemoveAt(0)
            RunSql(strSql, lstPar, True)
        Else
            WriteError("The SQL Server stand-in runs only sp_executesql, not " & strProc)
            WriteDone(&HFE, 2, 0, 0)
        End If
    End Sub

    ' TYPE_INFO + value of one RPC parameter. Text goes to PostgreSQL untyped, the rest typed.
    Private Function ReadValue(b As Byte(), ByRef p As Integer, ByRef parType As NpgsqlDbType) As Object
        Dim intType As Integer = b(p)
        Dim intMax As Integer, intLen As Integer, intScale As Integer
        p += 1
        Select Case intType
            Case &H30, &H32 : intMax = 1 : intLen = 1
            Case &H34 : intMax = 2 : intLen = 2
            Case &H38, &H3A, &H3B, &H7A : intMax = 4 : intLen = 4
            Case &H3C, &H3D, &H3E, &H7F : intMax = 8 : intLen = 8
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                intMax = b(p)
                intLen = b(p + 1)
                p += 2
            Case &H6A, &H6C, &H37, &H3F
                intScale = b(p + 2)
                intLen = b(p + 3)
                p += 4
            Case &H28
                intLen = b(p)
                p += 1
            Case &H29, &H2A, &H2B
                intScale = b(p)
                intLen = b(p + 1)
                p += 2
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD, &H23, &H63, &H22
                Dim bytData As Byte() = Nothing
                If intType = &H23 OrElse intType = &H63 OrElse intType = &H22 Then
                    p += If(intType = &H22, 4, 9)
                    Dim n As Integer = BitConverter.ToInt32(b, p)
                    p += 4
                    If n >= 0 Then bytData = b.Skip(p).Take(n).ToArray
                    If n > 0 Then p += n
                Else
                    Dim intMaxLen As Integer = BitConverter.ToUInt16(b, p)
                    p += If(intType = &HA5 OrElse intType = &HAD, 2, 7)
                    If intMaxLen = &HFFFF Then
                        Dim lngTotal As Long = BitConverter.ToInt64(b, p)
                        p += 8
                        If lngTotal <> -1 Then
                            Dim objData As New MemoryStream
                            Do
                                Dim n As Integer = BitConverter.ToInt32(b, p)
                                p += 4
                                If n = 0 Then Exit Do
                                objData.Write(b, p, n)
                                p += n
                            Loop
                            bytData = objData.ToArray
                        End If
                    Else
                        Dim n As Integer = BitConverter.ToUInt16(b, p)
                        p += 2
                        If n <> &HFFFF Then
                            bytData = b.Skip(p).Take(n).ToArray
                            p += n
                        End If
                    End If
                End If
                If intType = &HA5 OrElse intType = &HAD OrElse intType = &H22 Then
                    parType = NpgsqlDbType.Bytea
                    Return bytData
                End If
                parType = NpgsqlDbType.Unknown
                If bytData Is Nothing Then Return Nothing
                If intType = &HE7 OrElse intType = &HEF OrElse intType = &H63 Then Return Encoding.Unicode.GetString(bytData)
                Return objAnsi.GetString(bytData)
            Case Else
                ' Types not listed, such as XML or table-valued parameters, are refused here,
                ' while SQL Server accepts them.
                Throw New Exception("The SQL Server stand-in does not take parameters of TDS type 0x" & Hex(intType))
        End Select
        Select Case intType
            Case &H30, &H34 : parType = NpgsqlDbType.Smallint
            Case &H38 : parType = NpgsqlDbType.Integer
            Case &H7F : parType = NpgsqlDbType.Bigint
            Case &H26 : parType = If(intMax = 8, NpgsqlDbType.Bigint, If(intMax = 4, NpgsqlDbType.Integer, NpgsqlDbType.Smallint))
            Case &H32, &H68 : parType = NpgsqlDbType.Integer
            Case &H3B : parType = NpgsqlDbType.Real
            Case &H3E : parType = NpgsqlDbType.Double
            Case &H6D : parType = If(intMax = 4, NpgsqlDbType.Real, NpgsqlDbType.Double)
            Case &H3A, &H3D, &H6F, &H2A, &H2B : parType = NpgsqlDbType.Timestamp
            Case &H28 : parType = NpgsqlDbType.Date
            Case &H29 : parType = NpgsqlDbType.Time
            Case &H24 : parType = NpgsqlDbType.Uuid
            Case Else : parType = NpgsqlDbType.Numeric
        End Select
        If intLen = 0 Then Return Nothing
        Dim bytV As Byte() = b.Skip(p).Take(intLen).ToArray
        p += intLen
        Select Case intType
            Case &H30 : Return CShort(bytV(0))
            Case &H32, &H68 : Return CInt(bytV(0))
            Case &H34, &H38, &H7F, &H26
                If intLen = 1 Then Return CShort(bytV(0))
                If intLen = 2 Then Return BitConverter.ToInt16(bytV, 0)
                If intLen = 4 Then Return BitConverter.ToInt32(bytV, 0)
                Return BitConverter.ToInt64(bytV, 0)
            Case &H3B, &H3E, &H6D
                If intLen = 4 Then Return CDbl(BitConverter.ToSingle(bytV, 0))
                Return BitConverter.ToDouble(bytV, 0)
            Case &H3C, &H7A, &H6E
                If intLen = 4 Then Return BitConverter.ToInt32(bytV, 0) / 10000D
                Return ((CLng(BitConverter.ToInt32(bytV, 0)) << 32) Or BitConverter.ToUInt32(bytV, 4)) / 10000D
            Case &H3A, &H3D, &H6F
                If intLen = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(bytV, 0)).AddMinutes(BitConverter.ToUInt16(bytV, 2))
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(bytV, 0)).AddTicks(CLng(BitConverter.ToUInt32(bytV, 4)) * 100000L \ 3)
            Case &H28 : Return New DateTime(1, 1, 1).AddDays(Int24(bytV, 0))
            Case &H29 : Return TimeSpan.FromTicks(TimeTicks(bytV, intLen, intScale))
            Case &H2A, &H2B
                Dim intTimeLen As Integer = If(intScale <= 2, 3, If(intScale <= 4, 4, 5))
                Return New DateTime(1, 1, 1).AddDays(Int24(bytV, intTimeLen)).AddTicks(TimeTicks(bytV, intTimeLen, intScale))
            Case &H24 : Return New Guid(bytV)
        End Select
        ' DECIMAL / NUMERIC: sign byte, then the integer little-endian
        Dim bytMant(15) As Byte
        Array.Copy(bytV, 1, bytMant, 0, Math.Min(16, intLen - 1))
        Dim decVal As New Decimal(BitConverter.ToInt32(bytMant, 0), BitConverter.ToInt32(bytMant, 4), BitConverter.ToInt32(bytMant, 8), bytV(0) = 0, CByte(intScale))
        Return decVal
    End Function

    Private Function Int24(parBytes As Byte(), parAt As Integer) As Integer
        Return parBytes(parAt) Or (CInt(parBytes(parAt + 1)) << 8) Or (CInt(parBytes(parAt + 2)) << 16)
    End Function

    Private Function TimeTicks(parBytes As Byte(), parLen As Integer, parScale As Integer) As Long
        Dim lngVal As Long = 0
        For k As Integer = parLen - 1 To 0 Step -1
            lngVal = (lngVal << 8) Or parBytes(k)
        Next
        Return lngVal * CLng(Math.Pow(10, 7 - parScale))
    End Function

    ' ---- running statements ----
    Private Sub RunSql(parSql As String, parPars As List(Of Object()), parRpc As Boolean)
        Dim intDone As Integer = If(parRpc, &HFF, &HFD)
        Dim blnError As Boolean = False
        Dim lstStmt As List(Of TsqlStatement)
        Try
            lstStmt = TsqlText.Rewrite(parSql)
        Catch ex As Exception
            lstStmt = New List(Of TsqlStatement)
            WriteError("T-SQL not understood by the stand-in: " & ex.Message)
            blnError = True
        End Try
        For i As Integer = 0 To lstStmt.Count - 1
            If Not RunStatement(lstStmt(i), parPars, intDone, If(parRpc OrElse i < lstStmt.Count - 1, 1, 0)) Then
                blnError = True
                Exit For
            End If
        Next
        If parRpc Then
            If blnError Then WriteDone(&HFF, 3, 0, 0)
            WB(&H79)
            W32(0)
            WriteDone(&HFE, If(blnError, 2, 0), 0, 0)
        ElseIf blnError OrElse lstStmt.Count = 0 Then
            WriteDone(&HFD, If(blnError, 2, 0), 0, 0)
        End If
    End Sub

    Private Function ErrorText(parEx As Exception) As String
        If TypeOf parEx Is PostgresException Then Return CType(parEx, PostgresException).MessageText
        Return parEx.Message
    End Function

    Private Function RunStatement(parStmt As TsqlStatement, parPars As List(Of Object()), parDone As Integer, parMore As Integer) As Boolean
        Dim lstRows As New List(Of Object())
        Dim lstNames As New List(Of String)
        Dim lstTypes As New List(Of Type)
        Dim lngCount As Long
        Try
            If blnInTx Then Exec("SAVEPOINT ts_stmt")
            Using objBatch As New NpgsqlBatch(objPg)
                Dim objCmd As New NpgsqlBatchCommand(parStmt.Sql)
                For Each objPar As Object() In parPars
                    Dim objP As New NpgsqlParameter(objPar(0).ToString, CType(objPar(1), NpgsqlDbType))
                    objP.Value = If(objPar(2), DBNull.Value)
                    objCmd.Parameters.Add(objP)
                Next
                objBatch.BatchCommands.Add(objCmd)
                ' An ATTENTION packet arriving meanwhile cancels the running statement.
                Using objWatch As New Threading.Timer(Sub(o)
                                                          If objNet.DataAvailable Then objBatch.Cancel()
                                                      End Sub, Nothing, 100, 100)
                Using objRdr As NpgsqlDataReader = objBatch.ExecuteReader()
                    For c As Integer = 0 To objRdr.FieldCount - 1
                        lstNames.Add(parStmt.OutName(objRdr.GetName(c)))
                        lstTypes.Add(objRdr.GetFieldType(c))
                    Next
                    Do While objRdr.Read()
                        Dim objRow(objRdr.FieldCount - 1) As Object
                        objRdr.GetValues(objRow)
                        lstRows.Add(objRow)
                    Loop
                End Using
                End Using
                ' Rows written by INSERT/UPDATE/DELETE/SELECT INTO; none for DDL.
                lngCount = If(objCmd.StatementType = StatementType.Other OrElse objCmd.StatementType = StatementType.Unknown, -1, CLng(objCmd.Rows))
            End Using
            If blnInTx Then Exec("RELEASE SAVEPOINT ts_stmt")
        Catch ex As Exception
            If blnInTx AndAlso TypeOf ex Is PostgresException Then
                Try
                    Exec("ROLLBACK TO SAVEPOINT ts_stmt")
                    Exec("RELEASE SAVEPOINT ts_stmt")
                Catch
                End Try
            End If
            WriteError(ErrorText(ex))
            Return False
        End Try
        If lstNames.Count > 0 Then
            WriteRows(lstNames, lstTypes, lstRows)
            WriteDone(parDone, parMore Or &H10, &HC1, lstRows.Count)
        Else
            WriteDone(parDone, parMore Or If(lngCount >= 0, &H10, 0), 0, Math.Max(lngCount, 0))
        End If
        Return True
    End Function

    ' COLMETADATA + ROW tokens: text as NVARCHAR(MAX), numbers as INTN/DECIMALN/FLTN, BITN, DATETIMEN.
    Private Sub WriteRows(parNames As List(Of String), parTypes As List(Of Type), parRows As List(Of Object()))
        Dim intCols As Integer = parNames.Count
        Dim strKind(intCols - 1) As String
        Dim intScale(intCols - 1) As Integer
        WB(&H81)
        W16(intCols)
        For c As Integer = 0 To intCols - 1
            Select Case parTypes(c)
                Case GetType(Short) : strKind(c) = "i2"
                Case GetType(Integer) : strKind(c) = "i4"
                Case GetType(Long) : strKind(c) = "i8"
                Case GetType(Boolean) : strKind(c) = "bit"
                Case GetType(Single) : strKind(c) = "f4"
                Case GetType(Double) : strKind(c) = "f8"
                Case GetType(Decimal) : strKind(c) = "dec"
                Case GetType(DateTime), GetType(DateOnly), GetType(DateTimeOffset) : strKind(c) = "dt"
                Case GetType(Byte()) : strKind(c) = "bin"
                Case Else : strKind(c) = "str"
            End Select
            ' Every column goes out with user type 0 and only the nullable flag, and DECIMAL
            ' always with precision 38, whereas SQL Server reports each column's declared type,
            ' length, precision and nullability, so schema reads by clients differ.
            W32(0)
            W16(1)
            Select Case strKind(c)
                Case "i2", "i4", "i8"
                    WB(&H26)
                    WB(Val(strKind(c).Substring(1)))
                Case "bit"
                    WB(&H68)
                    WB(1)
                Case "f4", "f8"
                    WB(&H6D)
                    WB(Val(strKind(c).Substring(1)))
                Case "dec"
                    For Each objRow In parRows
                        If TypeOf objRow(c) Is Decimal Then intScale(c) = Math.Max(intScale(c), (Decimal.GetBits(objRow(c))(3) >> 16) And 255)
                    Next
                    WB(&H6A)
                    WB(17)
                    WB(38)
                    WB(intScale(c))
                Case "dt"
                    WB(&H6F)
                    WB(8)
                Case "bin"
                    WB(&HA5)
                    W16(&HFFFF)
                Case Else
                    WB(&HE7)
                    W16(&HFFFF)
                    WBytes(bytCollation)
            End Select
            WBVarChar(parNames(c))
        Next
        For Each objRow In parRows
            WB(&HD1)
            For c As Integer = 0 To intCols - 1
                WriteValue(strKind(c), intScale(c), objRow(c))
            Next
        Next
    End Sub

    Private Sub WriteValue(parKind As String, parScale As Integer, parVal As Object)
        Dim blnNull As Boolean = parVal Is Nothing OrElse TypeOf parVal Is DBNull
        Select Case parKind
            Case "str", "bin"
                If blnNull Then
                    W64(-1)
                    Return
                End If
                Dim bytData As Byte()
                If parKind = "bin" Then
                    bytData = parVal
                ElseIf TypeOf parVal Is TimeSpan OrElse TypeOf parVal Is String Then
                    bytData = Encoding.Unicode.GetBytes(parVal.ToString)
                Else
                    bytData = Encoding.Unicode.GetBytes(Convert.ToString(parVal, Globalization.CultureInfo.InvariantCulture))
                End If
                W64(bytData.Length)
                If bytData.Length > 0 Then
                    W32(bytData.Length)
                    WBytes(bytData)
                End If
                W32(0)
                Return
        End Select
        If blnNull Then
            WB(0)
            Return
        End If
        Select Case parKind
            Case "i2"
                WB(2)
                WBytes(BitConverter.GetBytes(CShort(parVal)))
            Case "i4"
                WB(4)
                WBytes(BitConverter.GetBytes(CInt(parVal)))
            Case "i8"
                WB(8)
                WBytes(BitConverter.GetBytes(CLng(parVal)))
            Case "bit"
                WB(1)
                WB(If(CBool(parVal), 1, 0))
            Case "f4"
                WB(4)
                WBytes(BitConverter.GetBytes(CSng(parVal)))
            Case "f8"
                WB(8)
                WBytes(BitConverter.GetBytes(CDbl(parVal)))
            Case "dec"
                Dim decVal As Decimal = Decimal.Round(CDec(parVal), parScale)
                Dim objInt As BigInteger = BigInteger.Parse(Math.Abs(decVal).ToString("F" & parScale, Globalization.CultureInfo.InvariantCulture).Replace(".", ""))
                Dim bytMant(15) As Byte
                Dim bytInt As Byte() = objInt.ToByteArray
                Array.Copy(bytInt, bytMant, Math.Min(16, bytInt.Length))
                WB(17)
                WB(If(decVal < 0, 0, 1))
                WBytes(bytMant)
            Case "dt"
                Dim datVal As DateTime
                If TypeOf parVal Is DateOnly Then
                    datVal = CType(parVal, DateOnly).ToDateTime(TimeOnly.MinValue)
                ElseIf TypeOf parVal Is DateTimeOffset Then
                    ' The offset is dropped and the value goes out as a local DATETIME, where SQL
                    ' Server would send DATETIMEOFFSET with its offset.
                    datVal = CType(parVal, DateTimeOffset).LocalDateTime
                Else
                    datVal = parVal
                End If
                Dim objTime As TimeSpan = datVal - New DateTime(1900, 1, 1)
                WB(8)
                W32(CInt(Math.Floor(objTime.TotalDays)))
                W32(CLng(Math.Round(datVal.TimeOfDay.Ticks * 3 / 100000.0)))
        End Select
    End Sub
End Class
