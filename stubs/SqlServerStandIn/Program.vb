' Stand-in for SQL Server: TDS listener on 127.0.0.1 that runs each statement on PostgreSQL, and --init for T-SQL scripts.
Module Program
    Public PgConnString As String

    Function Main(args As String()) As Integer
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        PgConnString = If(Environment.GetEnvironmentVariable("PG_CONN"), "Host=127.0.0.1;Port=54330;Username=postgres;Database=beltalor")
        Dim intPort As Integer = Val(If(Environment.GetEnvironmentVariable("TDS_PORT"), "14330"))
        Dim strSchema As String = If(Environment.GetEnvironmentVariable("SCHEMA_FILE"), "db/schema.sql")
        Dim strInit As String = Nothing
        Dim i As Integer = 0
        Do While i < args.Length
            Select Case args(i)
                Case "--init" : i += 1 : strInit = args(i)
                Case "--schema" : i += 1 : strSchema = args(i)
                Case "--port" : i += 1 : intPort = Val(args(i))
                Case Else : intPort = Val(args(i))
            End Select
            i += 1
        Loop
        If strInit IsNot Nothing Then Return InitDatabase(strInit)
        TsqlText.LoadSchemaNames(strSchema)
        Try
            Using objCn As New NpgsqlConnection(PgConnString)
                objCn.Open()
                CreateHelpers(objCn)
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("PostgreSQL helpers not created now (run --init): " & ex.Message)
        End Try
        Dim objListener As New TcpListener(IPAddress.Loopback, intPort)
        objListener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & intPort)
        Do
            Dim objSession As New TdsSession(objListener.AcceptTcpClient())
            Dim objThread As New Threading.Thread(AddressOf objSession.Run)
            objThread.IsBackground = True
            objThread.Start()
        Loop
    End Function

    ' Creates the database when missing, recreates schema public and runs the T-SQL script.
    Function InitDatabase(parFile As String) As Integer
        Dim strStmt As String = ""
        Try
            Dim objB As New NpgsqlConnectionStringBuilder(PgConnString)
            Dim strDb As String = objB.Database
            objB.Database = "postgres"
            objB.Pooling = False
            Using objCn As New NpgsqlConnection(objB.ConnectionString)
                objCn.Open()
                Dim objCm As New NpgsqlCommand("Select 1 From pg_database Where datname=@db", objCn)
                objCm.Parameters.AddWithValue("db", strDb)
                If objCm.ExecuteScalar() Is Nothing Then Exec(objCn, "Create Database """ & strDb & """")
            End Using
            objB.Database = strDb
            Using objCn As New NpgsqlConnection(objB.ConnectionString)
                objCn.Open()
                Exec(objCn, "Drop Schema If Exists public Cascade; Create Schema public")
                CreateHelpers(objCn)
                For Each objStmt In TsqlText.Rewrite(File.ReadAllText(parFile))
                    strStmt = objStmt.Sql
                    Exec(objCn, strStmt)
                Next
            End Using
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message & vbLf & strStmt)
            Return 1
        End Try
    End Function

    Sub Exec(parCn As NpgsqlConnection, parSql As String)
        Using objCm As New NpgsqlCommand(parSql, parCn)
            objCm.ExecuteNonQuery()
        End Using
    End Sub

    ' T-SQL built-ins and implicit conversions the site leans on: IsNull (also integer, float or date with ''),
    ' LTrim of a number, string +, number or date compared with text, Len, GetDate.
    Sub CreateHelpers(parCn As NpgsqlConnection)
        Dim objSql As New StringBuilder
        With objSql
            .AppendLine("CREATE OR REPLACE FUNCTION ts_num(text) RETURNS numeric LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN btrim($1)='' THEN 0 ELSE btrim($1)::numeric END $$;")
            .AppendLine("CREATE OR REPLACE FUNCTION ts_date(text) RETURNS timestamp LANGUAGE sql IMMUTABLE AS $$ SELECT CASE WHEN btrim($1)='' THEN timestamp '1900-01-01' ELSE btrim($1)::timestamp END $$;")
            ' This returns the coalesced text at its full length, whereas SQL Server's IsNull
            ' returns the first argument's type, so a longer replacement is cut to that length
            ' there.
            .AppendLine("CREATE OR REPLACE FUNCTION ts_isnull(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT coalesce($1, $2) $$;")
            For Each strType In New String() {"smallint", "integer", "bigint", "numeric", "double precision", "timestamp"}
                Dim strConv As String = If(strType = "timestamp", "ts_date($2)", If(strType = "numeric", "$2::numeric", "ts_num($2)::" & strType))
                .AppendLine("CREATE OR REPLACE FUNCTION ts_isnull(" & strType & ", " & strType & ") RETURNS " & strType & " LANGUAGE sql IMMUTABLE AS $$ SELECT coalesce($1, $2) $$;")
                .AppendLine("CREATE OR REPLACE FUNCTION ts_isnull(" & strType & ", text) RETURNS " & strType & " LANGUAGE sql IMMUTABLE AS $$ SELECT coalesce($1, " & strConv & ") $$;")
            Next
            .AppendLine("CREATE OR REPLACE FUNCTION ltrim(numeric) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1::text $$;")
            .AppendLine("CREATE OR REPLACE FUNCTION ts_add(text, text) RETURNS text LANGUAGE sql IMMUTABLE AS $$ SELECT $1 || $2 $$;")
            ' Blank text counts as 0 here for any numeric value, whereas SQL Server raises a
            ' conversion error when blank text meets a decimal value.
            .AppendLine("CREATE OR REPLACE FUNCTION ts_eq(numeric, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$ SELECT $1 = ts_num($2) $$;")
            .AppendLine("CREATE OR REPLACE FUNCTION ts_ne(numeric, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$ SELECT $1 <> ts_num($2) $$;")
            .AppendLine("CREATE OR REPLACE FUNCTION ts_eq(text, numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$ SELECT ts_num($1) = $2 $$;")
            .AppendLine("CREATE OR REPLACE FUNCTION ts_ne(text, numeric) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$ SELECT ts_num($1) <> $2 $$;")
            .AppendLine("CREATE OR REPLACE FUNCTION ts_eq(timestamp, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$ SELECT $1 = ts_date($2) $$;")
            .AppendLine("CREATE OR REPLACE FUNCTION ts_ne(timestamp, text) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$ SELECT $1 <> ts_date($2) $$;")
            .AppendLine("DO $$ BEGIN")
            .AppendLine("  CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = ts_add);")
            For Each strPair In New String() {"numeric, text", "text, numeric", "timestamp, text"}
                Dim strArgs As String() = strPair.Split(","c)
                .AppendLine("  CREATE OPERATOR = (LEFTARG = " & strArgs(0) & ", RIGHTARG = " & strArgs(1) & ", FUNCTION = ts_eq);")
                .AppendLine("  CREATE OPERATOR <> (LEFTARG = " & strArgs(0) & ", RIGHTARG = " & strArgs(1) & ", FUNCTION = ts_ne);")
            Next
            .AppendLine("EXCEPTION WHEN duplicate_function OR duplicate_object THEN NULL; END $$;")
        End With
        Exec(parCn, objSql.ToString)
    End Sub
End Module
