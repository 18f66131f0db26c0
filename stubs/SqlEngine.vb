' Part of the SQL Server stand-in: runs the T-SQL of one connection on SQLite (Mono.Data.Sqlite),
' rewriting the T-SQL forms CommonModule uses, and runs the stored procedures the scripts create.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace SqlServerStandIn
    Friend Class StoredProcedure
        Public Body As String
        Public ReadOnly Parameters As New List(Of String())  ' name and default ("" for none)
    End Class

    Friend Class SqlEngine
        Private ReadOnly _server As TdsServer
        Private ReadOnly _db As SqliteConnection
        Private _fmtOnly As Boolean
        Private _browse As Boolean
        Private _transactionId As Long

        Public Sub New(ByVal server As TdsServer)
            _server = server
            _db = New SqliteConnection("Data Source=" & server.DatabaseFile & ";Default Timeout=10")
            _db.Open()
        End Sub

        Public Sub Close()
            _db.Close()
        End Sub

        ''' <summary>
        ''' A script: batches split by GO lines.
        ''' </summary>
        Public Sub RunScript(ByVal script As String)
            For Each batch As String In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                RunStatements(batch, New Dictionary(Of String, Object), New TdsWriter, &HFD)
            Next
        End Sub

        Public Sub RunBatch(ByVal text As String, ByVal w As TdsWriter)
            Try
                RunStatements(text, New Dictionary(Of String, Object), w, &HFD)
                w.Done(&HFD, 0, 0, 0)
            Catch ex As Exception
                Fail(w, ex, &HFD)
            End Try
        End Sub

        ''' <summary>
        ''' An RPC: sp_executesql (procedure id 10) or a stored procedure by name, with its parameters.
        ''' </summary>
        Public Sub RunRpc(ByVal r As TdsReader, ByVal w As TdsWriter)
            Dim nameLength As Integer = r.U16()
            Dim name As String = If(nameLength = &HFFFF, "#" & r.U16(), r.Chars(nameLength))
            r.U16()
            Dim names As New List(Of String), outputs As New List(Of Boolean), kinds As New List(Of Char)
            Dim vars As New Dictionary(Of String, Object)
            Dim values As New List(Of Object)
            While Not r.AtEnd
                Dim length As Integer = r.U8()
                If length = &HFF OrElse length = &H80 Then Exit While
                Dim pname As String = r.Chars(length)
                outputs.Add((r.U8() And 1) = 1)
                Dim kind As Char
                values.Add(r.Value(kind))
                kinds.Add(kind)
                names.Add(pname)
                If pname <> "" Then vars(pname.ToLower()) = values(values.Count - 1)
            End While
            Try
                If name = "#10" Then
                    RunStatements(CStr(values(0)), vars, w, &HFF)
                Else
                    Dim proc As StoredProcedure = FindProcedure(name)
                    vars = RunProcedure(proc, vars, w, &HFF)
                End If
                w.U8(&H79) : w.Bytes(BitConverter.GetBytes(0))
                For i As Integer = 0 To names.Count - 1
                    If Not outputs(i) Then Continue For
                    w.U8(&HAC) : w.U16(i) : w.BVarchar(names(i)) : w.U8(1) : w.Bytes(BitConverter.GetBytes(0)) : w.U16(9)
                    w.TypeInfo(kinds(i))
                    w.Value(kinds(i), If(vars.ContainsKey(names(i).ToLower()), vars(names(i).ToLower()), DBNull.Value))
                Next
                w.Done(&HFE, 0, 0, 0)
            Catch ex As Exception
                Fail(w, ex, &HFE)
            End Try
        End Sub

        ''' <summary>
        ''' Transaction requests: begin (5), commit (7), rollback (8).
        ''' </summary>
        Public Sub RunTransactionRequest(ByVal r As TdsReader, ByVal w As TdsWriter)
            Dim request As Integer = r.U16()
            Dim descriptor As Byte() = BitConverter.GetBytes(_transactionId)
            Select Case request
                Case 5
                    Execute("BEGIN")
                    _transactionId += 1
                    w.U8(&HE3) : w.U16(11) : w.U8(8) : w.U8(8) : w.Bytes(BitConverter.GetBytes(_transactionId)) : w.U8(0)
                Case 7, 8
                    Execute(If(request = 7, "COMMIT", "ROLLBACK"))
                    w.U8(&HE3) : w.U16(11) : w.U8(If(request = 7, 9, 10)) : w.U8(0) : w.U8(8) : w.Bytes(descriptor)
            End Select
            w.Done(&HFD, 0, 0, 0)
        End Sub

        ' A failed request: the error, then its DONE with the error bit.
        Private Shared Sub Fail(ByVal w As TdsWriter, ByVal ex As Exception, ByVal doneToken As Integer)
            ' Every failure is sent as error 50000 at severity 16 with the exception's message,
            ' whereas SQL Server sends each error with its own number and severity.
            w.ErrorToken(50000, 16, ex.Message)
            w.Done(doneToken, 2, 0, 0)
        End Sub

        Private Sub Execute(ByVal sql As String)
            Using c As SqliteCommand = _db.CreateCommand()
                c.CommandText = sql
                c.ExecuteNonQuery()
            End Using
        End Sub

        ' A procedure's own name, without brackets and without its catalog and schema.
        Private Shared Function ProcedureName(ByVal name As String) As String
            name = Regex.Replace(name, "[\[\]]", "")
            Return name.Substring(name.LastIndexOf("."c) + 1)
        End Function

        Private Function FindProcedure(ByVal name As String) As StoredProcedure
            name = ProcedureName(name)
            If Not _server.Procedures.ContainsKey(name) Then Throw New Exception("Could not find stored procedure '" & name & "'.")
            Return _server.Procedures(name)
        End Function

        Private Function RunProcedure(ByVal proc As StoredProcedure, ByVal given As Dictionary(Of String, Object), ByVal w As TdsWriter, ByVal doneToken As Integer) As Dictionary(Of String, Object)
            Dim vars As New Dictionary(Of String, Object)
            For Each p As String() In proc.Parameters
                ' A parameter that is neither passed nor defaulted gets NULL here, where SQL
                ' Server stops with an error that the procedure expects it.
                vars(p(0)) = If(given.ContainsKey(p(0)), given(p(0)), If(p(1) = "", DBNull.Value, Literal(p(1), vars)))
            Next
            RunStatements(proc.Body, vars, w, doneToken)
            Return vars
        End Function

        Private Sub RunStatements(ByVal text As String, ByVal vars As Dictionary(Of String, Object), ByVal w As TdsWriter, ByVal doneToken As Integer)
            Dim create As Match = Regex.Match(text, "^(?:\s*--[^\n]*)*\s*CREATE\s+PROC(?:EDURE)?\s+([\w.\[\]]+)\s*(.*?)\s+AS\s+(?:BEGIN\s+(.*)\bEND\s*;?\s*$|(.*))", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            If create.Success Then
                Dim proc As New StoredProcedure With {.Body = create.Groups(3).Value & create.Groups(4).Value}
                For Each part As String In SplitTop(create.Groups(2).Value, ","c)
                    ' The declared type is matched but dropped, so arguments keep the type they
                    ' arrive with rather than being converted to it as SQL Server does.
                    Dim p As Match = Regex.Match(part, "^\s*(@\w+)\s+\w+(?:\s*\([^)]*\))?\s*(?:=\s*(.*?))?\s*(?:OUT|OUTPUT)?\s*$", RegexOptions.IgnoreCase)
                    If p.Success Then proc.Parameters.Add({p.Groups(1).Value.ToLower(), p.Groups(2).Value})
                Next
                ' CREATE PROCEDURE runs nothing here: the body is kept under the bare name, and a
                ' second CREATE of the same name replaces it, where SQL Server refuses an existing
                ' name.
                _server.Procedures(ProcedureName(create.Groups(1).Value)) = proc
                Return
            End If
            ' SqlClient appends its SET options to the statement without a semicolon.
            text = Regex.Replace(text, "\s(SET\s+(FMTONLY|NO_BROWSETABLE)\s)", ";$1", RegexOptions.IgnoreCase)
            ' Statements are split only at semicolons outside quotes, brackets and parentheses, so
            ' T-SQL statements parted just by line breaks, which SQL Server accepts, arrive as one
            ' statement.
            For Each statement As String In SplitTop(text, ";"c)
                RunStatement(statement.Trim(), vars, w, doneToken)
            Next
        End Sub

        Private Sub RunStatement(ByVal statement As String, ByVal vars As Dictionary(Of String, Object), ByVal w As TdsWriter, ByVal doneToken As Integer)
            If statement = "" Then Return
            Dim m As Match = Regex.Match(statement, "^SET\s+(@\w+)\s*=\s*(.*)$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            If m.Success Then
                Dim result As List(Of Object()) = Query("SELECT " & m.Groups(2).Value, vars, Nothing)
                vars(m.Groups(1).Value.ToLower()) = If(result.Count > 0, result(0)(0), DBNull.Value)
                Return
            End If
            m = Regex.Match(statement, "^SET\s+(\w+)\s+(ON|OFF)", RegexOptions.IgnoreCase)
            If m.Success Then
                ' Any other SET option, NOCOUNT among them, is accepted and changes nothing, so
                ' row counts are still sent where SQL Server would leave them out.
                If m.Groups(1).Value.ToUpper() = "FMTONLY" Then _fmtOnly = m.Groups(2).Value.ToUpper() = "ON"
                If m.Groups(1).Value.ToUpper() = "NO_BROWSETABLE" Then _browse = m.Groups(2).Value.ToUpper() = "ON"
                Return
            End If
            m = Regex.Match(statement, "^DECLARE\s+(@\w+)", RegexOptions.IgnoreCase)
            ' Only the first variable is declared, as NULL; an initial value and further
            ' comma-separated variables, which SQL Server declares and assigns, are ignored.
            If m.Success Then vars(m.Groups(1).Value.ToLower()) = DBNull.Value : Return
            m = Regex.Match(statement, "^EXEC(?:UTE)?\s+([\w.\[\]]+)\s*(.*)$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            If m.Success Then
                Dim proc As StoredProcedure = FindProcedure(m.Groups(1).Value)
                Dim given As New Dictionary(Of String, Object)
                Dim position As Integer = 0
                For Each arg As String In SplitTop(m.Groups(2).Value, ","c)
                    Dim named As Match = Regex.Match(arg, "^\s*(@\w+)\s*=\s*(.*)$", RegexOptions.Singleline)
                    If named.Success Then
                        given(named.Groups(1).Value.ToLower()) = Literal(named.Groups(2).Value, vars)
                    ElseIf position < proc.Parameters.Count AndAlso arg.Trim() <> "" Then
                        given(proc.Parameters(position)(0)) = Literal(arg, vars)
                    End If
                    position += 1
                Next
                RunProcedure(proc, given, w, doneToken)
                Return
            End If
            If _fmtOnly AndAlso Not Regex.IsMatch(statement, "^SELECT\b", RegexOptions.IgnoreCase) Then Return
            Dim rowsAffected As Integer
            Dim rows As List(Of Object()) = Query(statement, vars, w, rowsAffected)
            If rows Is Nothing Then
                w.Done(doneToken, &H11, &HC5, rowsAffected)
            Else
                w.Done(doneToken, &H11, &HC1, rows.Count)
            End If
        End Sub

        ''' <summary>
        ''' Runs one statement on SQLite. A statement with columns gives its rows, and when w is
        ''' given they are written as a result set; other statements give Nothing and their count.
        ''' </summary>
        Private Function Query(ByVal statement As String, ByVal vars As Dictionary(Of String, Object), ByVal w As TdsWriter, Optional ByRef rowsAffected As Integer = 0) As List(Of Object())
            Using c As SqliteCommand = _db.CreateCommand()
                c.CommandText = Translate(statement)
                For Each pair As KeyValuePair(Of String, Object) In vars
                    If Regex.IsMatch(c.CommandText, Regex.Escape(pair.Key) & "\b") Then c.Parameters.Add(New SqliteParameter(pair.Key, ToSqlite(pair.Value)))
                Next
                Using reader As SqliteDataReader = c.ExecuteReader(If(_browse, CommandBehavior.KeyInfo, CommandBehavior.Default))
                    If reader.FieldCount = 0 Then
                        rowsAffected = reader.RecordsAffected
                        Return Nothing
                    End If
                    Dim rows As New List(Of Object())
                    While Not _fmtOnly AndAlso reader.Read()
                        Dim values(reader.FieldCount - 1) As Object
                        reader.GetValues(values)
                        rows.Add(values)
                    End While
                    If w IsNot Nothing Then WriteResult(reader, rows, w)
                    Return rows
                End Using
            End Using
        End Function

        Private Sub WriteResult(ByVal reader As SqliteDataReader, ByVal rows As List(Of Object()), ByVal w As TdsWriter)
            Dim count As Integer = reader.FieldCount
            Dim kinds(count - 1) As Char
            For i As Integer = 0 To count - 1
                kinds(i) = KindOf(reader.GetDataTypeName(i))
                ' SQLite gives no declared type for an expression column, so the kind comes from
                ' its first non-null value, or is string when there is none, where SQL Server
                ' reports the expression's own type.
                If kinds(i) = " "c Then
                    kinds(i) = "s"c
                    For Each row As Object() In rows
                        If TypeOf row(i) Is DBNull Then Continue For
                        kinds(i) = KindOf(row(i).GetType().Name.Replace("Int32", "int").Replace("Int64", "bigint").Replace("Boolean", "bit"))
                        Exit For
                    Next
                End If
            Next
            Dim schema As DataTable = If(_browse, reader.GetSchemaTable(), Nothing)
            w.U8(&H81) : w.U16(count)
            For i As Integer = 0 To count - 1
                w.Bytes(BitConverter.GetBytes(0)) : w.U16(If(schema Is Nothing OrElse Not IsDBNull(schema.Rows(i)("BaseTableName")) AndAlso CStr(schema.Rows(i)("BaseTableName")) <> "", 9, 1))
                w.TypeInfo(kinds(i))
                w.BVarchar(reader.GetName(i))
            Next
            If schema IsNot Nothing Then WriteBrowseInfo(schema, w)
            For Each row As Object() In rows
                w.U8(&HD1)
                For i As Integer = 0 To count - 1
                    w.Value(kinds(i), row(i))
                Next
            Next
        End Sub

        ' Browse mode (SET NO_BROWSETABLE ON): the base table of each column and its key, for SqlCommandBuilder.
        Private Shared Sub WriteBrowseInfo(ByVal schema As DataTable, ByVal w As TdsWriter)
            Dim tables As New List(Of String)
            Dim info As New TdsWriter
            For i As Integer = 0 To schema.Rows.Count - 1
                Dim row As DataRow = schema.Rows(i)
                Dim table As String = If(IsDBNull(row("BaseTableName")), "", CStr(row("BaseTableName")))
                If table <> "" AndAlso Not tables.Contains(table) Then tables.Add(table)
                Dim baseColumn As String = If(IsDBNull(row("BaseColumnName")), "", CStr(row("BaseColumnName")))
                Dim status As Integer = If(table = "", 4, 0) Or If(CBool(row("IsKey")), 8, 0) Or If(Not IsDBNull(row("IsHidden")) AndAlso CBool(row("IsHidden")), &H10, 0)
                Dim different As Boolean = table <> "" AndAlso String.Compare(baseColumn, CStr(row("ColumnName")), True) <> 0
                info.U8(i + 1) : info.U8(tables.IndexOf(table) + 1) : info.U8(status Or If(different, &H20, 0))
                If different Then info.BVarchar(baseColumn)
            Next
            Dim names As New TdsWriter
            For Each table As String In tables
                names.U8(1) : names.UsVarchar(table)
            Next
            w.U8(&HA4) : w.U16(names.Length) : w.Bytes(names.ToArray())
            w.U8(&HA5) : w.U16(info.Length) : w.Bytes(info.ToArray())
        End Sub

        ''' <summary>
        ''' The kind of a declared type, as TdsWriter.TypeInfo takes it; " " when there is none.
        ''' </summary>
        Friend Shared Function KindOf(ByVal declared As String) As Char
            Dim d As String = If(declared, "").ToLower()
            If d = "" Then Return " "c
            If d.Contains("bigint") Then Return "l"c
            If d.StartsWith("bit") OrElse d = "boolean" Then Return "b"c
            If d.Contains("int") Then Return "i"c
            If Regex.IsMatch(d, "float|real|numeric|decimal|money|double|single") Then Return "f"c
            If d.Contains("date") OrElse d.Contains("time") Then Return "d"c
            Return "s"c
        End Function

        Private Shared Function ToSqlite(ByVal v As Object) As Object
            If v Is Nothing Then Return DBNull.Value
            ' Values reach SQLite as other types than SQL Server keeps: dates as yyyy-MM-dd
            ' HH:mm:ss text, Booleans as 1 or 0, decimals as Double, which can lose exact decimal
            ' digits.
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
            If TypeOf v Is Decimal Then Return CDbl(v)
            Return v
        End Function

        ' A literal argument of EXEC or a parameter default: a number, a string, NULL or a variable.
        Private Shared Function Literal(ByVal text As String, ByVal vars As Dictionary(Of String, Object)) As Object
            text = text.Trim()
            If text.StartsWith("@") Then Return vars(text.ToLower())
            If text.ToUpper() = "NULL" Then Return DBNull.Value
            Dim s As Match = Regex.Match(text, "^N?'(.*)'$", RegexOptions.Singleline)
            If s.Success Then Return s.Groups(1).Value.Replace("''", "'")
            Return Double.Parse(text, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Splits at a separator outside quotes, brackets and parentheses.
        ''' </summary>
        Private Shared Function SplitTop(ByVal text As String, ByVal separator As Char) As List(Of String)
            Dim parts As New List(Of String)
            Dim start As Integer = 0, depth As Integer = 0
            Dim quote As Char = Nothing
            For i As Integer = 0 To text.Length - 1
                Dim c As Char = text(i)
                If quote <> Nothing Then
                    If c = quote Then quote = Nothing
                ElseIf c = "'"c OrElse c = """"c Then
                    quote = c
                ElseIf c = "["c Then
                    quote = "]"c
                ElseIf c = "("c Then
                    depth += 1
                ElseIf c = ")"c Then
                    depth -= 1
                ElseIf c = separator AndAlso depth = 0 Then
                    parts.Add(text.Substring(start, i - start))
                    start = i + 1
                End If
            Next
            parts.Add(text.Substring(start))
            Return parts
        End Function

        Private Shared ReadOnly TokenPattern As New Regex("--[^\n]*|/\*.*?\*/|N?'(?:[^']|'')*'|\[[^\]]*\]|""[^""]*""|@?[A-Za-z_#][\w$#]*|\d+(?:\.\d+)?|<>|!=|<=|>=|\|\||\s+|.", RegexOptions.Singleline)

        ''' <summary>
        ''' T-SQL to SQLite: catalog prefixes, ISNULL, GETDATE(), CONVERT of GETDATE() to text
        ''' (styles 103 and 108), + between strings, (nolock), keywords as column names after a dot.
        ''' </summary>
        Friend Shared Function Translate(ByVal sql As String) As String
            ' Only CONVERT of GETDATE() to text in styles 103 and 108 is rewritten; SQL Server's
            ' other CONVERT forms reach SQLite unchanged.
            sql = Regex.Replace(sql, "convert\s*\(\s*n?(?:var)?char\s*(?:\(\s*\d+\s*\))?\s*,\s*getdate\s*\(\s*\)\s*,\s*(103|108)\s*\)", Function(m) If(m.Groups(1).Value = "103", "strftime('%d/%m/%Y','now','localtime')", "strftime('%H:%M:%S','now','localtime')"), RegexOptions.IgnoreCase)
            Dim tokens As New List(Of String)
            For Each m As Match In TokenPattern.Matches(sql)
                Dim t As String = m.Value
                If t.StartsWith("--") OrElse t.StartsWith("/*") Then t = " "
                If t.StartsWith("N'") Then t = t.Substring(1)
                If t.StartsWith("@") Then t = t.ToLower()
                tokens.Add(t)
            Next
            Dim result As New Text.StringBuilder
            Dim i As Integer = 0
            While i < tokens.Count
                Dim t As String = tokens(i)
                Dim u As String = t.ToUpper()
                If Char.IsLetter(t(0)) AndAlso Peek(tokens, i, 1) = "." AndAlso (Peek(tokens, i, 2) = "." OrElse Peek(tokens, i, 2).ToUpper() = "DBO" AndAlso Peek(tokens, i, 3) = ".") Then
                    i = NextIndex(tokens, i, If(Peek(tokens, i, 2) = ".", 3, 4))
                    Continue While
                ElseIf u = "DBO" AndAlso Peek(tokens, i, 1) = "." Then
                    i = NextIndex(tokens, i, 2)
                    Continue While
                ElseIf u = "ISNULL" AndAlso Peek(tokens, i, 1) = "(" Then
                    t = "IFNULL"
                ElseIf u = "GETDATE" AndAlso Peek(tokens, i, 1) = "(" AndAlso Peek(tokens, i, 2) = ")" Then
                    t = "datetime('now','localtime')"
                    i = NextIndex(tokens, i, 2)
                ElseIf t = "+" AndAlso (Peek(tokens, i, -1).StartsWith("'") OrElse Peek(tokens, i, 1).StartsWith("'")) Then
                    t = "||"
                ElseIf u = "WITH" AndAlso Peek(tokens, i, 1) = "(" AndAlso Peek(tokens, i, 2).ToUpper() = "NOLOCK" Then
                    t = ""
                ElseIf t = "(" AndAlso Peek(tokens, i, 1).ToUpper() = "NOLOCK" AndAlso Peek(tokens, i, 2) = ")" Then
                    t = ""
                    i = NextIndex(tokens, i, 2)
                ElseIf Char.IsLetter(t(0)) AndAlso Peek(tokens, i, -1) = "." AndAlso i > 0 AndAlso tokens(i - 1) = "." Then
                    t = "[" & t & "]"
                End If
                result.Append(t)
                i += 1
            End While
            Return result.ToString()
        End Function

        ' The index of the n-th token after i that is not white space (n below 0 looks back).
        Private Shared Function NextIndex(ByVal tokens As List(Of String), ByVal i As Integer, ByVal n As Integer) As Integer
            Dim stepBy As Integer = Math.Sign(n)
            While n <> 0
                i += stepBy
                If i < 0 OrElse i >= tokens.Count Then Return i
                If tokens(i).Trim() <> "" Then n -= stepBy
            End While
            Return i
        End Function

        Private Shared Function Peek(ByVal tokens As List(Of String), ByVal i As Integer, ByVal n As Integer) As String
            Dim j As Integer = NextIndex(tokens, i, n)
            Return If(j < 0 OrElse j >= tokens.Count, "", tokens(j))
        End Function
    End Class
End Namespace
