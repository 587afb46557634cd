' Stands in for SQL Server's query processor: rewrites the SQL Server SQL the program sends so that
' SQLite (Mono.Data.Sqlite) gives it SQL Server's meaning, runs it and types the result columns as
' SQL Server declares them. Datetimes are kept in SQLite as sortable text 'yyyy-MM-dd HH:mm:ss'.

Imports System.Globalization
Imports System.Text
Imports Mono.Data.Sqlite

''' <summary>
''' Types come only from columnTypes, which is keyed by bare column name across all tables and
''' reloaded after CREATE, ALTER or DROP. SQL Server types each column per table, but here a name
''' shared by two tables takes the type of whichever table is read last. That single lookup decides
''' which literals and parameters become dates and how result columns are typed.
''' </summary>
Public Module SqlTranslator

    Public Class Token
        Public Kind As Char ' S string, I identifier, N number, P parameter, O operator
        Public Text As String
        Public Sub New(ByVal kind As Char, ByVal text As String)
            Me.Kind = kind
            Me.Text = text
        End Sub
        Public Function IsAny(ByVal ParamArray words As String()) As Boolean
            Return Kind <> "S"c AndAlso words.Any(Function(x) String.Equals(x, Text, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class Result
        Public Names As List(Of String) ' Nothing for a statement without a result set
        Public Types As New List(Of String)
        Public Rows As New List(Of Object())
        Public Affected As Integer
    End Class

    Private Const Stored As String = "yyyy-MM-dd HH:mm:ss"
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private db As SqliteConnection
    Private ReadOnly dbLock As New Object
    Private ReadOnly columnTypes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ' CONVERT(VARCHAR(n), x): the text of x cut to n characters; a datetime in style 0 (mon dd yyyy hh:miAM).
    <SqliteFunction(Name:="ms_varchar", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Public Class MsVarchar
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args As Object()) As Object
            If args(1) Is Nothing OrElse TypeOf args(1) Is DBNull Then Return DBNull.Value
            Dim s As String = AsText(args(1))
            If Convert.ToInt32(args(2)) = 1 Then
                Dim d As Date = StoredDate(args(1))
                ' The flag is 1 only when Translate finds a lone datetime column as the converted
                ' value. A datetime parameter or expression comes out here as the stored
                ' 'yyyy-MM-dd HH:mm:ss' text, whereas SQL Server gives the style 0 form for any
                ' datetime value.
                s = d.ToString("MMM", Inv) & d.Day.ToString().PadLeft(3) & d.ToString(" yyyy", Inv) & d.ToString("%h", Inv).PadLeft(3) & d.ToString(":mmtt", Inv)
            End If
            Dim n As Integer = Convert.ToInt32(args(0))
            Return If(s.Length > n, s.Substring(0, n), s)
        End Function
    End Class

    ' Text columns compare as under SQL Server's default collation: case and trailing spaces ignored.
    <SqliteFunction(Name:="mssql", FuncType:=FunctionType.Collation)>
    Public Class MsCollation
        Inherits SqliteFunction
        Public Overrides Function Compare(ByVal a As String, ByVal b As String) As Integer
            ' Order is by upper-cased code point, so punctuation and accented letters can sort
            ' differently than under SQL Server's collations, which use dictionary order (an
            ' accented e falls between e and f there, but after z here).
            Return String.Compare(a.TrimEnd(" "c), b.TrimEnd(" "c), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Sub Open(ByVal dbFile As String, ByVal sqlFiles As String())
        Dim isNew As Boolean = Not IO.File.Exists(dbFile)
        SqliteFunction.RegisterFunction(GetType(MsVarchar))
        SqliteFunction.RegisterFunction(GetType(MsCollation))
        db = New SqliteConnection("Data Source=" & dbFile & ";Version=3;")
        db.Open()
        LoadColumnTypes()
        If isNew Then
            Try
                Run("BEGIN")
                For Each f As String In sqlFiles
                    For Each statement As List(Of Token) In SplitStatements(IO.File.ReadAllText(f))
                        Execute(statement, Nothing)
                    Next
                Next
                Run("COMMIT")
            Catch
                db.Close()
                IO.File.Delete(dbFile)
                Throw
            End Try
        End If
    End Sub

    Private Sub Run(ByVal sql As String)
        Using cmd As New SqliteCommand(sql, db)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub LoadColumnTypes()
        columnTypes.Clear()
        Dim tables As New List(Of String)
        Using cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type='table'", db), rdr = cmd.ExecuteReader()
            While rdr.Read()
                tables.Add(rdr.GetString(0))
            End While
        End Using
        For Each t As String In tables
            Using cmd As New SqliteCommand("PRAGMA table_info(" & t & ")", db), rdr = cmd.ExecuteReader()
                While rdr.Read()
                    columnTypes(rdr.GetString(1)) = WireType(rdr.GetString(2))
                End While
            End Using
        Next
    End Sub

    ' The TDS type a declared SQL Server type is sent as.
    Private Function WireType(ByVal declared As String) As String
        Dim t As String = declared.ToLowerInvariant()
        For Each known As String In {"bigint", "smallint", "int", "datetime", "float", "real"}
            If t.StartsWith(known) Then Return If(known = "real", "float", known)
        Next
        Return "nvarchar"
    End Function

    Public Function AsText(ByVal v As Object) As String
        If TypeOf v Is Date Then Return CDate(v).ToString(Stored, Inv)
        Return Convert.ToString(v, Inv)
    End Function

    Public Function StoredDate(ByVal v As Object) As Date
        If TypeOf v Is Date Then Return CDate(v)
        Return Date.ParseExact(CStr(v), {Stored, "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd"}, Inv, DateTimeStyles.None)
    End Function

    ' A date as SQL Server reads text (us_english, mdy), in the stored form.
    Private Function ToStored(ByVal text As String) As String
        Dim d As Date
        If text.Trim() = "" Then Return New Date(1900, 1, 1).ToString(Stored, Inv)
        ' Only these forms are read, and any other text throws. SQL Server also accepts further
        ' forms, such as a month name ('Jan 15 2024').
        If Date.TryParseExact(text.Trim(), {"M/d/yyyy", "M/d/yyyy H:mm", "M/d/yyyy H:mm:ss", "M/d/yyyy h:mm tt", "M/d/yyyy h:mm:ss tt",
                                            "yyyy-MM-dd", "yyyy-MM-dd HH:mm", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFF", "yyyy-MM-ddTHH:mm:ss", "yyyyMMdd"},
                              Inv, DateTimeStyles.None, d) Then Return d.ToString(Stored, Inv)
        Throw New FormatException("Conversion failed when converting date and/or time from character string.")
    End Function

    Public Function Tokenize(ByVal sql As String) As List(Of Token)
        Dim tokens As New List(Of Token)
        Dim i As Integer = 0
        While i < sql.Length
            Dim c As Char = sql(i)
            Dim start As Integer = i
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "-"c Then
                While i < sql.Length AndAlso sql(i) <> vbLf
                    i += 1
                End While
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < sql.Length AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                Dim sb As New StringBuilder()
                i += 1
                While i < sql.Length
                    If sql(i) = "'"c Then
                        If i + 1 < sql.Length AndAlso sql(i + 1) = "'"c Then
                            sb.Append("'"c)
                            i += 2
                            Continue While
                        End If
                        Exit While
                    End If
                    sb.Append(sql(i))
                    i += 1
                End While
                i += 1
                tokens.Add(New Token("S"c, sb.ToString()))
            ElseIf c = "["c Then
                i = sql.IndexOf("]"c, i) + 1
                tokens.Add(New Token("I"c, sql.Substring(start + 1, i - start - 2)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                i += 1
                While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_$#.".IndexOf(sql(i)) >= 0)
                    i += 1
                End While
                tokens.Add(New Token(If(c = "@"c, "P"c, "I"c), sql.Substring(start, i - start)))
            ElseIf Char.IsDigit(c) Then
                While i < sql.Length AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                    i += 1
                End While
                tokens.Add(New Token("N"c, sql.Substring(start, i - start)))
            Else
                Dim two As String = If(i + 1 < sql.Length, sql.Substring(i, 2), "")
                If {"*=", "<=", ">=", "<>", "!=", "=*"}.Contains(two) Then
                    i += 2
                    tokens.Add(New Token("O"c, two))
                Else
                    i += 1
                    tokens.Add(New Token("O"c, c.ToString()))
                End If
            End If
        End While
        Return tokens
    End Function

    Public Function SplitStatements(ByVal sql As String) As List(Of List(Of Token))
        Dim statements As New List(Of List(Of Token))
        Dim current As New List(Of Token)
        For Each t As Token In Tokenize(sql)
            If t.IsAny(";") OrElse t.IsAny("GO") Then
                If current.Count > 0 Then statements.Add(current)
                current = New List(Of Token)
            Else
                current.Add(t)
            End If
        Next
        If current.Count > 0 Then statements.Add(current)
        Return statements
    End Function

    Private Function Render(ByVal tokens As IEnumerable(Of Token)) As String
        Return String.Join(" ", tokens.Select(Function(t) If(t.Kind = "S"c, "'" & t.Text.Replace("'", "''") & "'", t.Text)))
    End Function

    Private Function ColumnType(ByVal t As Token) As String
        If t.Kind <> "I"c Then Return Nothing
        Dim name As String = t.Text.Substring(t.Text.LastIndexOf("."c) + 1)
        Return If(columnTypes.ContainsKey(name), columnTypes(name), Nothing)
    End Function

    Private Function IsDateColumn(ByVal tokens As List(Of Token), ByVal i As Integer) As Boolean
        Return i >= 0 AndAlso i < tokens.Count AndAlso ColumnType(tokens(i)) = "datetime"
    End Function

    ' Index of the parenthesis closing the one at open.
    Private Function Closing(ByVal tokens As List(Of Token), ByVal open As Integer) As Integer
        Dim depth As Integer = 0
        For i As Integer = open To tokens.Count - 1
            If tokens(i).IsAny("(") Then depth += 1
            If tokens(i).IsAny(")") Then depth -= 1
            If depth = 0 Then Return i
        Next
        Return tokens.Count - 1
    End Function

    ' Splits tokens(from..upTo-1) at depth-0 separators (a comma, or AND outside BETWEEN ... AND).
    Private Function SplitTop(ByVal tokens As List(Of Token), ByVal from As Integer, ByVal upTo As Integer, ByVal separator As String) As List(Of List(Of Token))
        Dim parts As New List(Of List(Of Token)) From {New List(Of Token)}
        Dim depth As Integer = 0
        Dim inBetween As Boolean = False
        For i As Integer = from To upTo - 1
            Dim t As Token = tokens(i)
            If t.IsAny("(") Then depth += 1
            If t.IsAny(")") Then depth -= 1
            If depth = 0 AndAlso t.IsAny("BETWEEN") Then inBetween = True
            If depth = 0 AndAlso t.IsAny(separator) Then
                If separator = "AND" AndAlso inBetween Then
                    inBetween = False
                Else
                    parts.Add(New List(Of Token))
                    Continue For
                End If
            End If
            parts(parts.Count - 1).Add(t)
        Next
        Return parts
    End Function

    Private Function FindTop(ByVal tokens As List(Of Token), ByVal from As Integer, ByVal ParamArray words As String()) As Integer
        Dim depth As Integer = 0
        For i As Integer = from To tokens.Count - 1
            If depth = 0 AndAlso tokens(i).IsAny(words) Then Return i
            If tokens(i).IsAny("(") Then depth += 1
            If tokens(i).IsAny(")") Then depth -= 1
        Next
        Return -1
    End Function

    ' Rewrites one SQL Server statement for SQLite; names the parameters that meet datetime columns.
    Private Function Translate(ByVal source As List(Of Token), ByVal dateParams As HashSet(Of String)) As List(Of Token)
        Dim t As New List(Of Token)(source)
        Dim limit As String = Nothing
        Dim i As Integer = 0
        While i < t.Count
            If t(i).IsAny("dbo.offsetdate", "GETDATE") AndAlso i + 1 < t.Count AndAlso t(i + 1).IsAny("(") Then
                ' dbo.offsetdate(n): now shifted n hours.
                Dim close As Integer = Closing(t, i + 1)
                Dim hours As Double = 0
                If close > i + 2 Then hours = Double.Parse(String.Join("", t.Skip(i + 2).Take(close - i - 2).Select(Function(x) x.Text)), Inv)
                t.RemoveRange(i, close - i + 1)
                ' The time is fixed once, when the statement is translated, from this process's
                ' clock and cut to whole seconds. SQL Server's GETDATE keeps fractions of a
                ' second.
                t.Insert(i, New Token("S"c, Now.AddHours(hours).ToString(Stored, Inv)))
            ElseIf t(i).IsAny("ISNULL") AndAlso i + 1 < t.Count AndAlso t(i + 1).IsAny("(") Then
                t(i) = New Token("I"c, "ifnull")
            ElseIf t(i).IsAny("CONVERT") AndAlso i + 5 < t.Count AndAlso t(i + 2).IsAny("VARCHAR", "NVARCHAR", "CHAR") Then
                ' CONVERT ( VARCHAR ( n ) , x )  ->  ms_varchar ( n , x , isDatetime )
                Dim close As Integer = Closing(t, i + 1)
                ' A third CONVERT argument (the style) is not read: it stays inside the value
                ' tokens passed on, whereas SQL Server formats the result by it.
                Dim length As String = If(t(i + 3).IsAny("("), t(i + 4).Text, "30")
                Dim comma As Integer = FindTop(t, i + 2, ",")
                Dim x As List(Of Token) = t.GetRange(comma + 1, close - comma - 1)
                Dim isDate As String = If(x.Count = 1 AndAlso ColumnType(x(0)) = "datetime", "1", "0")
                t.RemoveRange(i, close - i + 1)
                Dim call_ As New List(Of Token) From {New Token("I"c, "ms_varchar"), New Token("O"c, "("), New Token("N"c, length), New Token("O"c, ",")}
                call_.AddRange(x)
                call_.AddRange({New Token("O"c, ","), New Token("N"c, isDate), New Token("O"c, ")")})
                t.InsertRange(i, call_)
            ElseIf t(i).IsAny("varchar", "nvarchar", "char", "nchar") AndAlso t(0).IsAny("CREATE") Then
                Dim after As Integer = If(i + 1 < t.Count AndAlso t(i + 1).IsAny("("), Closing(t, i + 1) + 1, i + 1)
                t.InsertRange(after, {New Token("I"c, "COLLATE"), New Token("I"c, "mssql")})
                i = after + 2
                Continue While
            ElseIf t(i).IsAny("TOP") AndAlso i > 0 AndAlso t(i - 1).IsAny("SELECT", "DISTINCT") Then
                ' Only a bare number right after SELECT or DISTINCT is taken as the limit. SQL
                ' Server also allows TOP (n), TOP n PERCENT and WITH TIES, which are not treated
                ' as it treats them.
                limit = t(i + 1).Text
                t.RemoveRange(i, 2)
                Continue While
            End If
            i += 1
        End While

        ' Text and parameters that meet datetime columns are dates.
        Dim insertDates As New HashSet(Of Integer)
        If t.Count > 0 AndAlso t(0).IsAny("INSERT") Then
            Dim open As Integer = FindTop(t, 0, "(")
            Dim valuesAt As Integer = FindTop(t, 0, "VALUES")
            If open >= 0 AndAlso valuesAt > open Then
                Dim columns As List(Of List(Of Token)) = SplitTop(t, open + 1, Closing(t, open), ",")
                Dim row As Integer = valuesAt + 1
                While row < t.Count AndAlso t(row).IsAny("(")
                    Dim close As Integer = Closing(t, row)
                    Dim pos As Integer = row + 1
                    Dim k As Integer = 0
                    For Each value As List(Of Token) In SplitTop(t, row + 1, close, ",")
                        If value.Count = 1 AndAlso k < columns.Count AndAlso columns(k).Count = 1 AndAlso ColumnType(columns(k)(0)) = "datetime" Then insertDates.Add(pos)
                        pos += value.Count + 1
                        k += 1
                    Next
                    row = close + 1
                    If row < t.Count AndAlso t(row).IsAny(",") Then row += 1
                End While
            End If
        End If
        Dim comparisons As String() = {"=", "<>", "!=", "<", ">", "<=", ">="}
        For i = 0 To t.Count - 1
            If t(i).Kind <> "S"c AndAlso t(i).Kind <> "P"c Then Continue For
            ' A literal or parameter counts as a date only beside a datetime column in a
            ' comparison, a BETWEEN or an INSERT value list. SQL Server converts text that meets a
            ' datetime anywhere by type precedence, so, for example, a literal in an IN list is a
            ' date there but stays text here.
            Dim meetsDate As Boolean = insertDates.Contains(i) OrElse
                (i >= 2 AndAlso t(i - 1).IsAny(comparisons) AndAlso IsDateColumn(t, i - 2)) OrElse
                (i + 2 < t.Count AndAlso t(i + 1).IsAny(comparisons) AndAlso IsDateColumn(t, i + 2)) OrElse
                (i >= 2 AndAlso t(i - 1).IsAny("BETWEEN") AndAlso IsDateColumn(t, i - 2)) OrElse
                (i >= 4 AndAlso t(i - 1).IsAny("AND") AndAlso t(i - 3).IsAny("BETWEEN") AndAlso IsDateColumn(t, i - 4))
            If Not meetsDate Then Continue For
            If t(i).Kind = "S"c Then t(i) = New Token("S"c, ToStored(t(i).Text)) Else dateParams.Add(t(i).Text)
        Next

        If t.Any(Function(x) x.IsAny("*=")) Then t = OuterJoins(t)
        If limit IsNot Nothing Then t.AddRange({New Token("I"c, "LIMIT"), New Token("N"c, limit)})
        Return t
    End Function

    ' Legacy outer joins: for a.x *= b.y every row of a is kept; b is joined with LEFT JOIN, and a
    ' WHERE predicate that names only b belongs to its join condition.
    Private Function OuterJoins(ByVal t As List(Of Token)) As List(Of Token)
        Dim fromAt As Integer = FindTop(t, 0, "FROM")
        Dim whereAt As Integer = FindTop(t, fromAt, "WHERE")
        Dim endAt As Integer = FindTop(t, whereAt, "GROUP", "ORDER", "HAVING")
        If endAt < 0 Then endAt = t.Count
        Dim tables As List(Of List(Of Token)) = SplitTop(t, fromAt + 1, whereAt, ",")
        Dim aliasOf = Function(item As List(Of Token)) item(item.Count - 1).Text
        Dim joins As New Dictionary(Of String, List(Of List(Of Token)))(StringComparer.OrdinalIgnoreCase)
        Dim conjuncts As List(Of List(Of Token)) = SplitTop(t, whereAt + 1, endAt, "AND")
        For Each c As List(Of Token) In conjuncts
            Dim op As Integer = c.FindIndex(Function(x) x.IsAny("*="))
            If op > 0 Then
                Dim inner As String = c(op + 1).Text.Split("."c)(0)
                c(op) = New Token("O"c, "=")
                If Not joins.ContainsKey(inner) Then joins(inner) = New List(Of List(Of Token))
                joins(inner).Add(c)
            End If
        Next
        Dim remaining As New List(Of List(Of Token))
        For Each c As List(Of Token) In conjuncts
            If joins.Values.Any(Function(list) list.Contains(c)) Then Continue For
            Dim named As List(Of String) = c.Where(Function(x) x.Kind = "I"c AndAlso x.Text.Contains(".")).Select(Function(x) x.Text.Split("."c)(0).ToLowerInvariant()).Distinct().ToList()
            If named.Count = 1 AndAlso joins.ContainsKey(named(0)) Then joins(named(0)).Add(c) Else remaining.Add(c)
        Next
        Dim result As New List(Of Token)(t.GetRange(0, fromAt + 1))
        Dim first As Boolean = True
        For Each item As List(Of Token) In tables.Where(Function(x) Not joins.ContainsKey(aliasOf(x)))
            If Not first Then result.Add(New Token("O"c, ","))
            result.AddRange(item)
            first = False
        Next
        For Each item As List(Of Token) In tables.Where(Function(x) joins.ContainsKey(aliasOf(x)))
            result.AddRange({New Token("I"c, "LEFT"), New Token("I"c, "JOIN")})
            result.AddRange(item)
            result.Add(New Token("I"c, "ON"))
            result.AddRange(JoinAnd(joins(aliasOf(item))))
        Next
        If remaining.Count > 0 Then
            result.Add(New Token("I"c, "WHERE"))
            result.AddRange(JoinAnd(remaining))
        End If
        result.AddRange(t.GetRange(endAt, t.Count - endAt))
        Return result
    End Function

    Private Function JoinAnd(ByVal conjuncts As List(Of List(Of Token))) As List(Of Token)
        Dim result As New List(Of Token)
        For Each c As List(Of Token) In conjuncts
            If result.Count > 0 Then result.Add(New Token("I"c, "AND"))
            result.AddRange(c)
        Next
        Return result
    End Function

    ' The declared type of each select-list item: a column, min/max of a column, count; Nothing when
    ' the values must tell.
    Private Function SelectTypes(ByVal t As List(Of Token), ByVal names As List(Of String)) As List(Of String)
        Dim types As New List(Of String)
        Dim selectAt As Integer = FindTop(t, 0, "SELECT")
        If selectAt < 0 Then Return types
        Dim fromAt As Integer = FindTop(t, selectAt, "FROM")
        If fromAt < 0 Then fromAt = t.Count
        If t(selectAt + 1).IsAny("DISTINCT") Then selectAt += 1
        For Each item As List(Of Token) In SplitTop(t, selectAt + 1, fromAt, ",")
            Dim n As Integer = item.Count
            If item(n - 1).IsAny("*") Then Return New List(Of String) ' SELECT *: the columns as SQLite names them
            If n >= 2 AndAlso item(n - 1).Kind = "I"c AndAlso (item(n - 2).Kind = "I"c OrElse item(n - 2).IsAny(")")) Then
                names.Add(item(n - 1).Text)
                n -= If(item(n - 2).IsAny("AS"), 2, 1)
            ElseIf n = 1 AndAlso item(0).Kind = "I"c Then
                names.Add(item(0).Text.Substring(item(0).Text.LastIndexOf("."c) + 1))
            Else
                names.Add("")
            End If
            If n = 1 Then
                types.Add(ColumnType(item(0)))
            ElseIf n = 4 AndAlso item(0).IsAny("MIN", "MAX") AndAlso item(1).IsAny("(") Then
                types.Add(ColumnType(item(2)))
            ElseIf item(0).IsAny("COUNT") Then
                types.Add("int")
            Else
                types.Add(Nothing)
            End If
        Next
        Return types
    End Function

    Public Function Execute(ByVal statement As List(Of Token), ByVal params As List(Of KeyValuePair(Of String, Object))) As Result
        Dim dateParams As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim t As List(Of Token) = Translate(statement, dateParams)
        Dim result As New Result()
        SyncLock dbLock
            Using cmd As New SqliteCommand(Render(t), db)
                If params IsNot Nothing Then
                    For Each p As KeyValuePair(Of String, Object) In params
                        Dim v As Object = p.Value
                        If TypeOf v Is Date Then
                            v = AsText(v)
                        ElseIf TypeOf v Is String AndAlso dateParams.Contains(p.Key) Then
                            v = ToStored(CStr(v))
                        End If
                        cmd.Parameters.Add(New SqliteParameter(p.Key, v))
                    Next
                End If
                Using rdr As SqliteDataReader = cmd.ExecuteReader()
                    If rdr.FieldCount = 0 Then
                        result.Affected = rdr.RecordsAffected
                    Else
                        result.Names = New List(Of String)
                        While rdr.Read()
                            Dim row(rdr.FieldCount - 1) As Object
                            rdr.GetValues(row)
                            result.Rows.Add(row)
                        End While
                        Dim names As New List(Of String)
                        Dim declared As List(Of String) = SelectTypes(t, names)
                        For c As Integer = 0 To rdr.FieldCount - 1
                            result.Names.Add(If(declared.Count = rdr.FieldCount, names(c), rdr.GetName(c)))
                            Dim type As String = If(declared.Count = rdr.FieldCount, declared(c), ColumnType(New Token("I"c, rdr.GetName(c))))
                            If type Is Nothing Then
                                ' Computed: typed by the values it gives.
                                Dim column As Integer = c
                                Dim values = result.Rows.Select(Function(r) r(column)).Where(Function(v) Not TypeOf v Is DBNull AndAlso v IsNot Nothing).ToList()
                                ' SQL Server types a computed column from its expression, but here
                                ' the type comes from the rows returned. Whole numbers all within
                                ' Int32 give int, so 5 and 3000000000 together give bigint. An
                                ' empty or all-null column gives nvarchar.
                                If values.Count > 0 AndAlso values.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Integer) Then
                                    type = If(values.All(Function(v) Convert.ToInt64(v) >= Integer.MinValue AndAlso Convert.ToInt64(v) <= Integer.MaxValue), "int", "bigint")
                                ElseIf values.Count > 0 AndAlso values.All(Function(v) TypeOf v Is Double) Then
                                    type = "float"
                                Else
                                    type = "nvarchar"
                                End If
                            End If
                            result.Types.Add(type)
                        Next
                    End If
                End Using
            End Using
            If statement.Count > 0 AndAlso statement(0).IsAny("CREATE", "ALTER", "DROP") Then LoadColumnTypes()
        End SyncLock
        Return result
    End Function

End Module
