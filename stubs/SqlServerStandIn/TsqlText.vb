' Stand-in for SQL Server: turns the T-SQL the site sends into PostgreSQL SQL, one statement at a time.
Public Class TsqlToken
    Public Kind As Char   ' W word, S string, N number, P punctuation, _ space
    Public Text As String

    Public Sub New(parKind As Char, parText As String)
        Kind = parKind
        Text = parText
    End Sub

    Public ReadOnly Property Low As String
        Get
            Return Text.ToLowerInvariant
        End Get
    End Property
End Class

Public Class TsqlStatement
    Public Sql As String
    Public Aliases As New Dictionary(Of String, String)
    Public SelectWords As New Dictionary(Of String, String)
    Public Words As New Dictionary(Of String, String)

    ' Result column name in the case the query (alias), the schema or the query text wrote it.
    Public Function OutName(parPgName As String) As String
        Dim strName As String = Nothing
        If parPgName = "?column?" Then Return ""
        If Aliases.TryGetValue(parPgName, strName) Then Return strName
        If SelectWords.TryGetValue(parPgName, strName) Then Return strName
        If TsqlText.SchemaNames.TryGetValue(parPgName, strName) Then Return strName
        If Words.TryGetValue(parPgName, strName) Then Return strName
        Return parPgName
    End Function
End Class

Public Module TsqlText
    Public SchemaNames As New Dictionary(Of String, String)

    Public Sub LoadSchemaNames(parFile As String)
        If Not File.Exists(parFile) Then Return
        For Each objTok In Tokenize(File.ReadAllText(parFile))
            If objTok.Kind = "W"c AndAlso Not SchemaNames.ContainsKey(objTok.Low) Then SchemaNames(objTok.Low) = objTok.Text
        Next
    End Sub

    Private Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "@"c OrElse c = "$"c
    End Function

    Public Function Tokenize(parSql As String) As List(Of TsqlToken)
        Dim lstTok As New List(Of TsqlToken)
        Dim i As Integer = 0, n As Integer = parSql.Length
        Do While i < n
            Dim c As Char = parSql(i)
            Dim j As Integer = i + 1
            If Char.IsWhiteSpace(c) Then
                Do While j < n AndAlso Char.IsWhiteSpace(parSql(j))
                    j += 1
                Loop
                lstTok.Add(New TsqlToken("_"c, parSql.Substring(i, j - i)))
            ElseIf c = "-"c AndAlso j < n AndAlso parSql(j) = "-"c Then
                Do While j < n AndAlso parSql(j) <> vbLf
                    j += 1
                Loop
                lstTok.Add(New TsqlToken("_"c, " "))
            ElseIf c = "/"c AndAlso j < n AndAlso parSql(j) = "*"c Then
                j = parSql.IndexOf("*/", j + 1)
                j = If(j < 0, n, j + 2)
                lstTok.Add(New TsqlToken("_"c, " "))
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso j < n AndAlso parSql(j) = "'"c) Then
                If c <> "'"c Then j += 1
                Do While j < n
                    If parSql(j) = "'"c Then
                        If j + 1 < n AndAlso parSql(j + 1) = "'"c Then
                            j += 2
                        Else
                            Exit Do
                        End If
                    Else
                        j += 1
                    End If
                Loop
                j = Math.Min(j + 1, n)
                Dim strLit As String = parSql.Substring(i, j - i)
                If c <> "'"c Then strLit = strLit.Substring(1)
                lstTok.Add(New TsqlToken("S"c, strLit))
            ElseIf c = "["c Then
                j = parSql.IndexOf("]"c, j)
                If j < 0 Then j = n
                Dim strName As String = parSql.Substring(i + 1, j - i - 1)
                j = Math.Min(j + 1, n)
                ' Names with other characters become double-quoted PostgreSQL identifiers, which
                ' match case-sensitively there, whereas SQL Server under the case-insensitive
                ' collation matches them in any case.
                lstTok.Add(New TsqlToken("W"c, If(Regex.IsMatch(strName, "^[\w#@$]+$"), strName, """" & strName & """")))
            ElseIf c = """"c Then
                j = parSql.IndexOf(""""c, j)
                j = If(j < 0, n, j + 1)
                lstTok.Add(New TsqlToken("W"c, parSql.Substring(i, j - i)))
            ElseIf Char.IsDigit(c) Then
                Do While j < n AndAlso (Char.IsLetterOrDigit(parSql(j)) OrElse parSql(j) = "."c)
                    j += 1
                Loop
                lstTok.Add(New TsqlToken("N"c, parSql.Substring(i, j - i)))
            ElseIf IsWordChar(c) Then
                Do While j < n AndAlso IsWordChar(parSql(j))
                    j += 1
                Loop
                lstTok.Add(New TsqlToken("W"c, parSql.Substring(i, j - i)))
            Else
                If j < n AndAlso Array.IndexOf(New String() {"<>", "!=", "<=", ">=", "::", "||"}, parSql.Substring(i, 2)) >= 0 Then j += 1
                lstTok.Add(New TsqlToken("P"c, parSql.Substring(i, j - i)))
            End If
            i = j
        Loop
        Return lstTok
    End Function

    ' Splits at ; and GO lines; each statement comes back rewritten for PostgreSQL.
    Public Function Rewrite(parSql As String) As List(Of TsqlStatement)
        Dim strSql As String = Regex.Replace(parSql, "\bIf\s+Object_Id\s*\(\s*N?'[^']*'\s*\)\s+Is\s+Not\s+Null\s+Drop\s+Table\s+([\w#\.\[\]]+)", "Drop Table If Exists $1;", RegexOptions.IgnoreCase)
        Dim lstAll As List(Of TsqlToken) = Tokenize(strSql)
        Dim lstOut As New List(Of TsqlStatement)
        Dim lstCur As New List(Of TsqlToken)
        For i As Integer = 0 To lstAll.Count - 1
            Dim objTok As TsqlToken = lstAll(i)
            ' GO alone on its line splits statements here, whereas SQL Server itself does not
            ' accept GO, which only client tools strip out.
            Dim blnGo As Boolean = objTok.Kind = "W"c AndAlso objTok.Low = "go" _
                AndAlso (i = 0 OrElse lstAll(i - 1).Text.Contains(vbLf)) _
                AndAlso (i = lstAll.Count - 1 OrElse lstAll(i + 1).Text.Contains(vbLf))
            If blnGo OrElse (objTok.Kind = "P"c AndAlso objTok.Text = ";") Then
                AddStatement(lstOut, lstCur)
                lstCur = New List(Of TsqlToken)
            Else
                lstCur.Add(objTok)
            End If
        Next
        AddStatement(lstOut, lstCur)
        Return lstOut
    End Function

    Private Sub AddStatement(parOut As List(Of TsqlStatement), parTok As List(Of TsqlToken))
        Dim intFirst As Integer = NextSig(parTok, -1)
        If intFirst < 0 Then Return
        Dim objStmt As New TsqlStatement
        For i As Integer = 0 To parTok.Count - 1
            If parTok(i).Kind <> "W"c Then Continue For
            Dim intPrev As Integer = PrevSig(parTok, i)
            If intPrev >= 0 AndAlso parTok(intPrev).Low = "as" Then
                objStmt.Aliases(parTok(i).Low) = parTok(i).Text
            ElseIf Not objStmt.Words.ContainsKey(parTok(i).Low) Then
                objStmt.Words(parTok(i).Low) = parTok(i).Text
            End If
        Next
        ' Words of the first SELECT list win over the schema's spelling.
        Dim intSel As Integer = parTok.FindIndex(Function(t) t.Kind = "W"c AndAlso t.Low = "select")
        Dim intDepth As Integer = 0
        For i As Integer = intSel + 1 To If(intSel < 0, -1, parTok.Count - 1)
            If parTok(i).Text = "(" Then intDepth += 1
            If parTok(i).Text = ")" Then intDepth -= 1
            If intDepth = 0 AndAlso (parTok(i).Low = "from" OrElse parTok(i).Low = "into") Then Exit For
            If parTok(i).Kind = "W"c AndAlso Not objStmt.SelectWords.ContainsKey(parTok(i).Low) Then objStmt.SelectWords(parTok(i).Low) = parTok(i).Text
        Next
        Transform(parTok)
        Dim objSql As New StringBuilder
        For Each objTok In parTok
            objSql.Append(objTok.Text)
        Next
        objStmt.Sql = objSql.ToString.Trim
        parOut.Add(objStmt)
    End Sub

    Private Function NextSig(parTok As List(Of TsqlToken), parFrom As Integer) As Integer
        For i As Integer = parFrom + 1 To parTok.Count - 1
            If parTok(i).Kind <> "_"c AndAlso parTok(i).Text <> "" Then Return i
        Next
        Return -1
    End Function

    Private Function PrevSig(parTok As List(Of TsqlToken), parFrom As Integer) As Integer
        For i As Integer = parFrom - 1 To 0 Step -1
            If parTok(i).Kind <> "_"c AndAlso parTok(i).Text <> "" Then Return i
        Next
        Return -1
    End Function

    Private Function SigText(parTok As List(Of TsqlToken), parIndex As Integer) As String
        If parIndex < 0 Then Return ""
        Return parTok(parIndex).Low
    End Function

    Private Function CloseParen(parTok As List(Of TsqlToken), parOpen As Integer) As Integer
        Dim intDepth As Integer = 0
        For i As Integer = parOpen To parTok.Count - 1
            If parTok(i).Kind <> "P"c Then Continue For
            If parTok(i).Text = "(" Then intDepth += 1
            If parTok(i).Text = ")" Then
                intDepth -= 1
                If intDepth = 0 Then Return i
            End If
        Next
        Return parTok.Count - 1
    End Function

    ' Joins tokens parFrom..parTo into text and blanks them.
    Private Function TakeText(parTok As List(Of TsqlToken), parFrom As Integer, parTo As Integer) As String
        Dim objText As New StringBuilder
        For i As Integer = parFrom To parTo
            objText.Append(parTok(i).Text)
            parTok(i).Text = ""
        Next
        Return objText.ToString.Trim
    End Function

    Private Function TempName(parName As String) As String
        Dim strName As String = parName.Substring(parName.LastIndexOf("."c) + 1).ToLowerInvariant
        ' Global ## tables become session-local temporary tables, so other sessions cannot see
        ' them as they can in SQL Server.
        If strName.StartsWith("##") Then Return "gtmp_" & strName.Substring(2)
        If strName.StartsWith("#") Then Return "tmp_" & strName.Substring(1)
        Return strName
    End Function

    ' T-SQL type -> PostgreSQL type.
    Public Function MapType(parType As String) As String
        Dim objM As Match = Regex.Match(parType.Trim, "^(\w+)\s*(\((.*)\))?$")
        If Not objM.Success Then Return parType
        Dim strArg As String = objM.Groups(3).Value.Trim.ToLowerInvariant
        Select Case objM.Groups(1).Value.ToLowerInvariant
            Case "nvarchar", "varchar"
                If strArg = "max" Then Return "text"
                Return If(strArg = "", "varchar", "varchar(" & strArg & ")")
            Case "nchar", "char" : Return If(strArg = "", "char", "char(" & strArg & ")")
            Case "ntext", "text" : Return "text"
            Case "datetime" : Return "timestamp(3)"
            ' bit becomes smallint, so such columns read back as numbers, not the Boolean that a
            ' SQL Server bit column gives.
            Case "tinyint", "bit" : Return "smallint"
            Case "money" : Return "numeric(19,4)"
            Case "float" : Return "double precision"
            Case "varbinary" : Return "bytea"
        End Select
        Return parType
    End Function

    Private Sub Transform(parTok As List(Of TsqlToken))
        Dim intFirst As Integer = NextSig(parTok, -1)
        Dim blnCreate As Boolean = SigText(parTok, intFirst) = "create" AndAlso SigText(parTok, NextSig(parTok, intFirst)) = "table"
        Dim i As Integer = 0
        Do While i < parTok.Count
            Dim objTok As TsqlToken = parTok(i)
            Dim intNext As Integer = NextSig(parTok, i)
            Dim strNext As String = SigText(parTok, intNext)
            Dim strPrev As String = SigText(parTok, PrevSig(parTok, i))
            If objTok.Kind = "S"c Then
                ' T-SQL compares '' with numbers (0) and dates (1900-01-01); typed text picks the helper operators.
                If objTok.Text = "''" AndAlso (strPrev = "=" OrElse strPrev = "<>" OrElse strPrev = "!=") Then objTok.Text = "''::text"
            ElseIf objTok.Kind = "W"c Then
                Select Case objTok.Low
                    Case "isnull"
                        If strNext = "(" Then objTok.Text = "ts_isnull"
                    Case "like"
                        ' ilike handles % and _ but not T-SQL's [ ] character ranges, which
                        ' PostgreSQL matches as literal brackets.
                        objTok.Text = "ilike"
                    Case "object_id"
                        Dim intStr As Integer = NextSig(parTok, intNext)
                        If strNext = "(" AndAlso intStr > 0 AndAlso parTok(intStr).Kind = "S"c Then
                            objTok.Text = "to_regclass"
                            parTok(intStr).Text = "'" & TempName(parTok(intStr).Text.Trim("'"c)) & "'"
                        End If
                    Case "into"
                        If strNext.StartsWith("#") AndAlso strPrev <> "insert" Then objTok.Text = "into temp table"
                    Case "table"
                        If strNext.StartsWith("#") AndAlso strPrev = "create" Then objTok.Text = "temp table"
                    Case "convert"
                        ' CONVERT(type, expr[, style]) -> cast(expr as type)
                        If strNext = "(" Then
                            Dim intClose As Integer = CloseParen(parTok, intNext)
                            Dim lstComma As List(Of Integer) = TopCommas(parTok, intNext, intClose)
                            If lstComma.Count > 0 Then
                                Dim strType As String = TakeText(parTok, intNext + 1, lstComma(0))
                                Dim intEnd As Integer = If(lstComma.Count > 1, lstComma(1), intClose)
                                ' The style argument is thrown away, so date and number formats
                                ' that SQL Server picks by style are not applied here.
                                If lstComma.Count > 1 Then TakeText(parTok, lstComma(1), intClose - 1)
                                parTok(PrevSig(parTok, intEnd)).Text &= " as " & MapType(strType.TrimEnd(","c))
                                objTok.Text = "cast"
                            End If
                        End If
                    Case "order"
                        ' SQL Server sorts NULL first when ascending, last when descending.
                        If strNext = "by" Then
                            Dim intEnd As Integer = EndOfOrder(parTok, intNext)
                            Dim intDepth As Integer = 0
                            For k As Integer = intNext + 1 To intEnd - 1
                                If parTok(k).Text = "(" Then intDepth += 1
                                If parTok(k).Text = ")" Then intDepth -= 1
                                If intDepth = 0 AndAlso parTok(k).Text = "," Then AddNulls(parTok, PrevSig(parTok, k))
                            Next
                            AddNulls(parTok, PrevSig(parTok, intEnd))
                        End If
                    Case "top"
                        Dim intSel As Integer = PrevSig(parTok, i)
                        If strPrev = "distinct" OrElse strPrev = "all" Then intSel = PrevSig(parTok, intSel)
                        If SigText(parTok, intSel) = "select" AndAlso intNext > 0 Then
                            Dim strN As String
                            If strNext = "(" Then
                                strN = TakeText(parTok, intNext, CloseParen(parTok, intNext))
                            Else
                                strN = TakeText(parTok, intNext, intNext)
                            End If
                            objTok.Text = ""
                            parTok.Insert(EndOfSelect(parTok, i), New TsqlToken("_"c, " limit " & strN & " "))
                        End If
                End Select
                If objTok.Text.StartsWith("#") Then objTok.Text = TempName(objTok.Text)
                If blnCreate Then MapColumnType(parTok, i)
            End If
            i += 1
        Loop
    End Sub

    Private Sub AddNulls(parTok As List(Of TsqlToken), parIndex As Integer)
        If parIndex < 0 Then Return
        parTok(parIndex).Text &= If(parTok(parIndex).Low = "desc", " nulls last", " nulls first")
    End Sub

    ' Where an ORDER BY list ends: a closing parenthesis, LIMIT (from TOP), UNION, or the end.
    Private Function EndOfOrder(parTok As List(Of TsqlToken), parFrom As Integer) As Integer
        Dim intDepth As Integer = 0
        For k As Integer = parFrom + 1 To parTok.Count - 1
            If parTok(k).Text = "(" Then intDepth += 1
            If parTok(k).Text = ")" Then
                If intDepth = 0 Then Return k
                intDepth -= 1
            End If
            If intDepth = 0 AndAlso Array.IndexOf(New String() {"limit", "offset", "for", "union", "except", "intersect"}, parTok(k).Low.Trim.Split(" "c)(0)) >= 0 Then Return k
        Next
        Return parTok.Count
    End Function

    Private Function TopCommas(parTok As List(Of TsqlToken), parOpen As Integer, parClose As Integer) As List(Of Integer)
        Dim lstComma As New List(Of Integer)
        Dim intDepth As Integer = 0
        For k As Integer = parOpen + 1 To parClose - 1
            If parTok(k).Text = "(" Then intDepth += 1
            If parTok(k).Text = ")" Then intDepth -= 1
            If intDepth = 0 AndAlso parTok(k).Text = "," Then lstComma.Add(k)
        Next
        Return lstComma
    End Function

    ' Where a SELECT that had TOP ends: its closing parenthesis, a UNION, or the end.
    Private Function EndOfSelect(parTok As List(Of TsqlToken), parFrom As Integer) As Integer
        Dim intDepth As Integer = 0
        For k As Integer = parFrom + 1 To parTok.Count - 1
            If parTok(k).Text = "(" Then intDepth += 1
            If parTok(k).Text = ")" Then
                If intDepth = 0 Then Return k
                intDepth -= 1
            End If
            If intDepth = 0 AndAlso (parTok(k).Low = "union" OrElse parTok(k).Low = "except" OrElse parTok(k).Low = "intersect") Then Return k
        Next
        Return parTok.Count
    End Function

    ' In CREATE TABLE: the word after "(" or "," at depth 1 is a column name and the next one its type.
    Private Sub MapColumnType(parTok As List(Of TsqlToken), parIndex As Integer)
        Dim intPrev As Integer = PrevSig(parTok, parIndex)
        If intPrev < 0 OrElse (parTok(intPrev).Text <> "(" AndAlso parTok(intPrev).Text <> ",") Then Return
        Dim intDepth As Integer = 0
        For k As Integer = 0 To intPrev
            If parTok(k).Text = "(" Then intDepth += 1
            If parTok(k).Text = ")" Then intDepth -= 1
        Next
        If intDepth <> 1 Then Return
        If Array.IndexOf(New String() {"constraint", "primary", "unique", "foreign", "check", "index"}, parTok(parIndex).Low) >= 0 Then Return
        Dim intType As Integer = NextSig(parTok, parIndex)
        If intType < 0 OrElse parTok(intType).Kind <> "W"c Then Return
        Dim intLast As Integer = intType
        Dim intOpen As Integer = NextSig(parTok, intType)
        If intOpen > 0 AndAlso parTok(intOpen).Text = "(" Then intLast = CloseParen(parTok, intOpen)
        parTok(intType).Text = MapType(TakeText(parTok, intType, intLast))
    End Sub
End Module
