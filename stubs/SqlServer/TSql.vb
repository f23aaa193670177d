' Stand-in for SQL Server, used only because SQL Server can't be had on this machine.
' This file: turns the T-SQL that the site and the schema scripts use into SQLite SQL. It is a small rewriter
' over tokens (string literals, comments and parenthesis depth respected), not a SQL parser; and the FORMAT()
' function that SQLite lacks, done with .NET formatting in the server's language (tr-TR).
Imports System.Globalization
Imports System.Text

Module TSql
    Private ReadOnly Tr As CultureInfo = CultureInfo.GetCultureInfo("tr-TR")
    Private ReadOnly TableHints As New HashSet(Of String)({"NOLOCK", "READUNCOMMITTED", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "READPAST", "TABLOCK", "PAGLOCK", "NOWAIT"}, StringComparer.OrdinalIgnoreCase)
    Private ReadOnly ListEnd As New HashSet(Of String)({"FROM", "WHERE", "ORDER", "GROUP", "HAVING", "UNION", "INTO"}, StringComparer.OrdinalIgnoreCase)

    ''' <summary>Kind: w = blank/comment, s = string literal, i = word or quoted name, p = @parameter, n = number, o = operator, e = end.</summary>
    Class Tok
        Public Kind As Char
        Public Text As String
        Public Pre As String = ""
        Public Post As String = ""
        Function [Is](word As String) As Boolean
            Return Kind = "i"c AndAlso String.Equals(Text, word, StringComparison.OrdinalIgnoreCase)
        End Function
        Function IsOp(op As String) As Boolean
            Return Kind = "o"c AndAlso Text = op
        End Function
    End Class

    Class Stmt
        Public Sql As String
        Public Params As New List(Of String)
        Public Verb As String = ""
    End Class

    ''' <summary>Parameter names compare case-insensitively, also after a Turkish upper-casing (i → İ).</summary>
    Function NormName(name As String) As String
        Return name.Replace("İ"c, "I"c).Replace("ı"c, "I"c).ToUpperInvariant()
    End Function

    Private Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "$"c OrElse c = "#"c
    End Function

    Function Tokenize(sql As String) As List(Of Tok)
        Dim toks As New List(Of Tok), i = 0, n = sql.Length
        Dim at = Function(k As Integer) If(k < n, sql(k), ChrW(0))
        While i < n
            Dim c = sql(i), start = i, kind = "o"c
            If Char.IsWhiteSpace(c) Then
                While i < n AndAlso Char.IsWhiteSpace(sql(i)) : i += 1 : End While
                kind = "w"c
            ElseIf c = "-"c AndAlso at(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf : i += 1 : End While
                kind = "w"c
            ElseIf c = "/"c AndAlso at(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(e < 0, n, e + 2) : kind = "w"c
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso at(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1 : start = i ' N'...' is just '...' in SQLite
                i += 1
                While i < n
                    If sql(i) = "'"c Then
                        If at(i + 1) <> "'"c Then Exit While
                        i += 1
                    End If
                    i += 1
                End While
                i = Math.Min(i + 1, n) : kind = "s"c
            ElseIf c = "["c OrElse c = """"c Then
                Dim e = sql.IndexOf(If(c = "["c, "]"c, """"c), i + 1)
                i = If(e < 0, n, e + 1) : kind = "i"c
            ElseIf c = "@"c OrElse (IsWordChar(c) AndAlso Not Char.IsDigit(c)) Then
                i += 1
                While i < n AndAlso (IsWordChar(sql(i)) OrElse sql(i) = "@"c) : i += 1 : End While
                kind = If(c = "@"c, "p"c, "i"c)
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(at(i + 1))) Then
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                kind = "n"c
            Else
                i += 1
                If i < n AndAlso {"<>", "<=", ">=", "!=", "||", "!<", "!>"}.Contains(sql.Substring(start, 2)) Then i += 1
            End If
            Dim text = sql.Substring(start, i - start)
            If kind = "p"c Then text = NormName(text)
            If kind = "i"c Then text = text.Replace("İ"c, "I"c).Replace("ı"c, "i"c)
            toks.Add(New Tok With {.Kind = kind, .Text = text})
        End While
        toks.Add(New Tok With {.Kind = "e"c, .Text = ""})
        Return toks
    End Function

    ''' <summary>The statements of a batch (split on ';' outside parentheses), blank ones left out.</summary>
    Function Split(sql As String) As List(Of List(Of Tok))
        Dim result As New List(Of List(Of Tok)), cur As New List(Of Tok), depth = 0
        Dim flush = Sub()
                        If cur.Any(Function(t) t.Kind <> "w"c) Then
                            cur.Add(New Tok With {.Kind = "e"c, .Text = ""})
                            result.Add(cur)
                        End If
                        cur = New List(Of Tok)
                    End Sub
        For Each t In Tokenize(sql)
            If t.Kind = "e"c Then Exit For
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If t.IsOp(";") AndAlso depth <= 0 Then flush() : Continue For
            cur.Add(t)
        Next
        flush()
        Return result
    End Function

    Private Function Concat(t As List(Of Tok), a As Integer, b As Integer) As String
        Dim sb As New StringBuilder()
        For x = Math.Max(a, 0) To Math.Min(b, t.Count - 1)
            sb.Append(t(x).Pre).Append(t(x).Text).Append(t(x).Post)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>Index of the next token after i that is not blank (the end token at worst).</summary>
    Private Function Nx(t As List(Of Tok), i As Integer) As Integer
        Dim j = i + 1
        While j < t.Count - 1 AndAlso t(j).Kind = "w"c : j += 1 : End While
        Return Math.Min(j, t.Count - 1)
    End Function

    Private Function Pv(t As List(Of Tok), i As Integer) As Integer
        Dim j = i - 1
        While j > 0 AndAlso t(j).Kind = "w"c : j -= 1 : End While
        Return j
    End Function

    ''' <summary>Index of the parenthesis closing the one at i.</summary>
    Private Function Closing(t As List(Of Tok), i As Integer) As Integer
        Dim depth = 0
        For x = i To t.Count - 1
            If t(x).IsOp("(") Then depth += 1
            If t(x).IsOp(")") Then depth -= 1 : If depth = 0 Then Return x
        Next
        Return t.Count - 1
    End Function

    Private Sub Blank(t As List(Of Tok), a As Integer, b As Integer)
        For x = a To b : t(x).Kind = "w"c : t(x).Text = " " : Next
    End Sub

    Private Function Unquote(name As String) As String
        Return name.Trim("["c, "]"c, """"c)
    End Function

    ''' <summary>A table's column: its name, declared type and whether it is the identity column.</summary>
    Class Column
        Public Name As String
        Public Type As String
        Public Identity As Boolean
    End Class

    ''' <summary>One statement in T-SQL → SQLite. tableColumns(table) gives the table's columns (none when there is no such table).</summary>
    Function Translate(toks As List(Of Tok), tableColumns As Func(Of String, Column())) As Stmt
        DropTableHints(toks)
        toks = OuterApply(toks)
        AliasEquals(toks)
        For i = 0 To toks.Count - 1 ' functions with other names in SQLite
            If toks(i).Kind = "i"c AndAlso toks(Nx(toks, i)).IsOp("(") Then
                If toks(i).Is("ISNULL") Then toks(i).Text = "IFNULL"
                If toks(i).Is("SUBSTRING") Then toks(i).Text = "SUBSTR"
            End If
        Next
        Identity(toks)
        TextCollation(toks)
        InsertColumns(toks, tableColumns)
        UpdateValues(toks, tableColumns)
        Top(toks)
        Dim st As New Stmt With {.Sql = Concat(toks, 0, toks.Count - 1)}
        st.Params = toks.Where(Function(x) x.Kind = "p"c AndAlso Not x.Text.StartsWith("@@")).Select(Function(x) x.Text).Distinct().ToList()
        Dim first = toks.FirstOrDefault(Function(x) x.Kind = "i"c)
        If first IsNot Nothing Then st.Verb = first.Text.ToUpperInvariant()
        Return st
    End Function

    ''' <summary>WITH(NOLOCK) and other table hints: dropped.</summary>
    Private Sub DropTableHints(t As List(Of Tok))
        For i = 0 To t.Count - 1
            If t(i).Is("WITH") Then
                Dim o = Nx(t, i)
                If t(o).IsOp("(") AndAlso TableHints.Contains(t(Nx(t, o)).Text) Then Blank(t, i, Closing(t, o))
            End If
        Next
    End Sub

    ''' <summary>OUTER APPLY (SELECT [TOP n] ... FROM table alias WHERE cond) AS a → LEFT JOIN table a ON ...
    ''' With TOP: ON a.rowid IN (SELECT TOP n x.rowid FROM table x WHERE cond-on-x); without: ON cond-on-a.</summary>
    Private Function OuterApply(t As List(Of Tok)) As List(Of Tok)
        Dim counter = 0
        Do
            Dim i = Enumerable.Range(0, t.Count).FirstOrDefault(Function(x) t(x).Is("OUTER") AndAlso t(Nx(t, x)).Is("APPLY"), -1)
            If i < 0 Then Return t
            Dim o = Nx(t, Nx(t, i)), p = Nx(t, o)
            If Not t(o).IsOp("(") OrElse Not t(p).Is("SELECT") Then Return t
            Dim c = Closing(t, o)
            p = Nx(t, p)
            Dim top As String = Nothing
            If t(p).Is("TOP") Then
                p = Nx(t, p)
                If t(p).IsOp("(") Then
                    Dim q = Closing(t, p)
                    top = Concat(t, p + 1, q - 1) : p = Nx(t, q)
                Else
                    top = t(p).Text : p = Nx(t, p)
                End If
            End If
            Dim depth = 0
            While p < c AndAlso Not (depth = 0 AndAlso t(p).Is("FROM"))
                If t(p).IsOp("(") Then depth += 1
                If t(p).IsOp(")") Then depth -= 1
                p += 1
            End While
            If p >= c Then Return t
            Dim tableStart = Nx(t, p), tableEnd = tableStart
            While t(Nx(t, tableEnd)).IsOp(".") : tableEnd = Nx(t, Nx(t, tableEnd)) : End While
            Dim table = Concat(t, tableStart, tableEnd), inner = t(tableEnd).Text
            p = Nx(t, tableEnd)
            If t(p).Is("AS") Then p = Nx(t, p)
            If t(p).Kind = "i"c AndAlso Not t(p).Is("WHERE") AndAlso Not t(p).Is("ORDER") Then inner = t(p).Text : p = Nx(t, p)
            Dim a = Nx(t, c)
            If t(a).Is("AS") Then a = Nx(t, a)
            If t(a).Kind <> "i"c Then Return t
            Dim outer = t(a).Text, join As String
            If top IsNot Nothing Then
                counter += 1
                Dim x = "_apply" & counter
                join = "LEFT JOIN " & table & " " & outer & " ON " & outer & ".rowid IN (SELECT TOP " & top & " " & x & ".rowid FROM " & table & " " & x & " " & Rename(t, p, c - 1, inner, x) & ")"
            ElseIf t(p).Is("WHERE") Then
                join = "LEFT JOIN " & table & " " & outer & " ON " & Rename(t, Nx(t, p), c - 1, inner, outer)
            Else
                join = "LEFT JOIN " & table & " " & outer & " ON 1"
            End If
            t = Tokenize(Concat(t, 0, i - 1) & " " & join & " " & Concat(t, a + 1, t.Count - 1))
        Loop
    End Function

    ''' <summary>Tokens a..b as text, with the qualifier "from." renamed to "to.".</summary>
    Private Function Rename(t As List(Of Tok), a As Integer, b As Integer, from As String, [to] As String) As String
        Dim sb As New StringBuilder()
        For x = a To b
            Dim isQualifier = t(x).Kind = "i"c AndAlso String.Equals(Unquote(t(x).Text), Unquote(from), StringComparison.OrdinalIgnoreCase) AndAlso t(x + 1).IsOp(".")
            sb.Append(If(isQualifier, [to], t(x).Text))
        Next
        Return sb.ToString()
    End Function

    ''' <summary>SELECT NO='', ... → SELECT '' AS "NO", ...</summary>
    Private Sub AliasEquals(t As List(Of Tok))
        For i = 0 To t.Count - 1
            If Not t(i).Is("SELECT") Then Continue For
            Dim depth = 0, itemStart = i
            For x = i + 1 To t.Count - 1
                Dim k = t(x)
                Dim atEnd = k.Kind = "e"c OrElse (depth = 0 AndAlso (ListEnd.Contains(If(k.Kind = "i"c, k.Text, "")) OrElse k.IsOp(",") OrElse k.IsOp(")")))
                If atEnd Then
                    Dim f = Nx(t, itemStart), eq = Nx(t, f)
                    If f < x AndAlso eq < x AndAlso t(f).Kind = "i"c AndAlso t(eq).IsOp("=") Then
                        Dim name = t(f).Text
                        Blank(t, f, eq)
                        t(Pv(t, x)).Post &= " AS " & If(name.StartsWith("[") OrElse name.StartsWith(""""), name, """" & name & """")
                    End If
                    If Not k.IsOp(",") Then Exit For
                    itemStart = x
                End If
                If k.IsOp("(") Then depth += 1
                If k.IsOp(")") Then depth -= 1
            Next
        Next
    End Sub

    ''' <summary>CREATE TABLE: INT IDENTITY(1,1) ... PRIMARY KEY → INTEGER ... PRIMARY KEY AUTOINCREMENT.</summary>
    Private Sub Identity(t As List(Of Tok))
        For i = 0 To t.Count - 1
            If Not t(i).Is("IDENTITY") OrElse Not t(Nx(t, i)).IsOp("(") Then Continue For
            Dim c = Closing(t, Nx(t, i))
            Blank(t, i, c)
            Dim type = Pv(t, i)
            If type >= 0 AndAlso t(type).Kind = "i"c Then t(type).Text = "INTEGER"
            Dim depth = 0, last = type, key = -1
            For x = c + 1 To t.Count - 1
                If t(x).Kind = "e"c OrElse (depth = 0 AndAlso (t(x).IsOp(",") OrElse t(x).IsOp(")"))) Then Exit For
                If t(x).IsOp("(") Then depth += 1
                If t(x).IsOp(")") Then depth -= 1
                If t(x).Is("KEY") AndAlso t(Pv(t, x)).Is("PRIMARY") Then key = x
                If t(x).Kind <> "w"c Then last = x
            Next
            If key >= 0 Then t(key).Post &= " AUTOINCREMENT" Else t(last).Post &= " PRIMARY KEY AUTOINCREMENT"
        Next
    End Sub

    ''' <summary>CREATE TABLE: text columns take the database's collation, Turkish_CI_AS, as on the real server.</summary>
    Private Sub TextCollation(t As List(Of Tok))
        If Not t(Nx(t, -1)).Is("CREATE") Then Return
        For i = 0 To t.Count - 1
            If {"NVARCHAR", "VARCHAR", "NCHAR", "CHAR"}.Any(Function(n) t(i).Is(n)) AndAlso t(Nx(t, i)).IsOp("(") Then t(Closing(t, Nx(t, i))).Post &= " COLLATE Turkish_CI_AS"
        Next
    End Sub

    ''' <summary>INSERT INTO T VALUES(...): with one value less than T has columns, T having an identity column, the column
    ''' list without the identity column is added. Values going into number columns convert.</summary>
    Private Sub InsertColumns(t As List(Of Tok), tableColumns As Func(Of String, Column()))
        Dim p = Nx(t, -1)
        If Not t(p).Is("INSERT") Then Return
        p = Nx(t, p)
        If t(p).Is("INTO") Then p = Nx(t, p)
        While t(Nx(t, p)).IsOp(".") : p = Nx(t, Nx(t, p)) : End While
        Dim v = Nx(t, p), o = Nx(t, v)
        If t(p).Kind <> "i"c OrElse Not t(v).Is("VALUES") OrElse Not t(o).IsOp("(") Then Return
        Dim values = Items(t, o + 1, Closing(t, o) - 1), cols = tableColumns(Unquote(t(p).Text))
        Dim targets = cols.Where(Function(col) Not col.Identity).ToArray()
        If targets.Length = values.Count AndAlso targets.Length < cols.Length Then
            t(p).Post &= " (" & String.Join(",", targets.Select(Function(col) """" & col.Name & """")) & ")"
        Else
            targets = cols
        End If
        For k = 0 To Math.Min(values.Count, targets.Length) - 1
            ToNumberColumn(t, values(k), targets(k))
        Next
    End Sub

    ''' <summary>UPDATE T SET column = value, ...: values going into number columns convert.</summary>
    Private Sub UpdateValues(t As List(Of Tok), tableColumns As Func(Of String, Column()))
        Dim p = Nx(t, -1)
        If Not t(p).Is("UPDATE") Then Return
        p = Nx(t, p)
        While t(Nx(t, p)).IsOp(".") : p = Nx(t, Nx(t, p)) : End While
        Dim s = Nx(t, p), e = s, depth = 0
        If t(p).Kind <> "i"c OrElse Not t(s).Is("SET") Then Return
        While t(e + 1).Kind <> "e"c AndAlso Not (depth = 0 AndAlso (t(e + 1).Is("WHERE") OrElse t(e + 1).Is("FROM")))
            e += 1
            If t(e).IsOp("(") Then depth += 1
            If t(e).IsOp(")") Then depth -= 1
        End While
        Dim cols = tableColumns(Unquote(t(p).Text))
        For Each it In Items(t, s + 1, e)
            Dim eq = Nx(t, it.Item1)
            If Not t(eq).IsOp("=") OrElse eq >= it.Item2 Then Continue For
            Dim name = Unquote(t(it.Item1).Text)
            ToNumberColumn(t, (Nx(t, eq), it.Item2), cols.FirstOrDefault(Function(col) String.Equals(col.Name, name, StringComparison.OrdinalIgnoreCase)))
        Next
    End Sub

    ''' <summary>The comma-separated items (outside parentheses) of tokens a..b, each as its first and last non-blank token.</summary>
    Private Function Items(t As List(Of Tok), a As Integer, b As Integer) As List(Of (Integer, Integer))
        Dim result As New List(Of (Integer, Integer)), first = -1, last = -1, depth = 0
        For x = a To b + 1
            If x > b OrElse (depth = 0 AndAlso t(x).IsOp(",")) Then
                If first >= 0 Then result.Add((first, last))
                first = -1
                Continue For
            End If
            If t(x).IsOp("(") Then depth += 1
            If t(x).IsOp(")") Then depth -= 1
            If t(x).Kind <> "w"c Then
                If first < 0 Then first = x
                last = x
            End If
        Next
        Return result
    End Function

    ''' <summary>A value (tokens it) going into an int or float column is wrapped in TO_NUMBER. A string literal is varchar
    ''' to SQL Server; any other value here comes from a parameter, which SqlClient sends as nvarchar. One going into a
    ''' (n)(var)char(n) column is wrapped in TO_TEXT, which refuses text longer than n.</summary>
    Private Sub ToNumberColumn(t As List(Of Tok), it As (Integer, Integer), col As Column)
        Dim type = If(col Is Nothing, "", col.Type.ToLowerInvariant())
        Dim size = Text.RegularExpressions.Regex.Match(type, "^n?(var)?char\((\d+)\)$")
        If size.Success Then
            t(it.Item1).Pre &= "TO_TEXT("
            t(it.Item2).Post = ", " & size.Groups(2).Value & ")" & t(it.Item2).Post
        End If
        If Not {"int", "bigint", "smallint", "tinyint", "float", "real"}.Contains(type) Then Return
        Dim source = If(it.Item1 = it.Item2 AndAlso t(it.Item1).Kind = "s"c, "varchar", "nvarchar")
        t(it.Item1).Pre &= "TO_NUMBER("
        t(it.Item2).Post = ", '" & type & "', '" & source & "')" & t(it.Item2).Post
    End Sub

    ''' <summary>SELECT [DISTINCT] TOP n ... → SELECT ... LIMIT n, the LIMIT at the end of that SELECT
    ''' (before the parenthesis closing its sub-query, or the end of the statement), so after its ORDER BY.</summary>
    Private Sub Top(t As List(Of Tok))
        For i = 0 To t.Count - 1
            If Not t(i).Is("SELECT") Then Continue For
            Dim p = Nx(t, i)
            If t(p).Is("DISTINCT") Then p = Nx(t, p)
            If Not t(p).Is("TOP") Then Continue For
            Dim n = Nx(t, p), last = n, count As String
            If t(n).IsOp("(") Then
                last = Closing(t, n)
                count = Concat(t, n + 1, last - 1)
            Else
                count = t(n).Text
            End If
            Blank(t, p, last)
            Dim depth = 0, x = last + 1
            While t(x).Kind <> "e"c
                If t(x).IsOp("(") Then depth += 1
                If t(x).IsOp(")") Then
                    If depth = 0 Then Exit While
                    depth -= 1
                End If
                x += 1
            End While
            t(x).Pre = " LIMIT " & count & " " & t(x).Pre
        Next
    End Sub

    ''' <summary>FORMAT(value, format): numbers (or numeric text) as Double.ToString(format, tr-TR),
    ''' dates (text such as '2026-10-05 00:00:00') as DateTime.ToString(format, tr-TR); NULL stays NULL.</summary>
    Function Format(value As Object, fmt As Object) As Object
        If value Is Nothing OrElse TypeOf value Is DBNull OrElse fmt Is Nothing OrElse TypeOf fmt Is DBNull Then Return DBNull.Value
        Dim f = Convert.ToString(fmt, CultureInfo.InvariantCulture)
        If TypeOf value Is Long Then Return DirectCast(value, Long).ToString(f, Tr)
        If TypeOf value Is Double Then Return DirectCast(value, Double).ToString(f, Tr)
        Dim s = Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
        Dim d As Double, dt As DateTime
        If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d.ToString(f, Tr)
        If DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then Return dt.ToString(f, Tr)
        Return DBNull.Value
    End Function

    ''' <summary>TO_TEXT(value, size): text longer than the column's size is refused with SQL Server's error 8152.</summary>
    Function ToText(value As Object, size As Long) As Object
        Dim s = TryCast(value, String)
        If s IsNot Nothing AndAlso s.Length > size Then Throw New TSqlException(8152, "String or binary data would be truncated.")
        Return value
    End Function

    ''' <summary>TO_NUMBER(value, type, source): a value written into a number column, converted as SQL Server converts it.
    ''' Empty text becomes 0 and text that is a number becomes that number; other text is refused with SQL Server's error
    ''' (245 for the integer types, 8114 for float and real). A value that is not text stays as it is.</summary>
    Function ToNumber(value As Object, type As String, source As String) As Object
        Dim s = TryCast(value, String), d As Double, l As Long
        If s Is Nothing Then Return value
        If type = "float" OrElse type = "real" Then
            If s.Trim() = "" Then Return 0.0
            If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) AndAlso Double.IsFinite(d) Then Return d
            Throw New TSqlException(8114, "Error converting data type " & source & " to " & type & ".")
        End If
        If s.Trim() = "" Then Return 0L
        If Long.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, l) Then Return l
        Throw New TSqlException(245, "Conversion failed when converting the " & source & " value '" & s & "' to data type " & type & ".")
    End Function
End Module
