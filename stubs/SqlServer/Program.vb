' Stand-in for SQL Server, used only because SQL Server can't be had on this machine: it speaks enough of
' the TDS protocol for Mono's SqlClient and keeps each catalog (database) in a SQLite file.
' This file: command line, listener, catalogs (SQLite files built from the T-SQL scripts) and running batches.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module Program
    Public User As String = "sa"
    Public Password As String = ""
    Public DataDir As String = "."
    Public ScriptDirs As String() = {}

    Sub Main(args As String())
        Dim port = 1433
        For i = 0 To args.Length - 2 Step 2
            Select Case args(i).ToLowerInvariant()
                Case "--port" : port = Integer.Parse(args(i + 1), CultureInfo.InvariantCulture)
                Case "--data" : DataDir = args(i + 1)
                Case "--user" : User = args(i + 1)
                Case "--password" : Password = args(i + 1)
                Case "--scripts" : ScriptDirs = args(i + 1).Split(","c, StringSplitOptions.RemoveEmptyEntries)
                Case Else : Console.Error.WriteLine("unknown option " & args(i)) : Environment.Exit(2)
            End Select
        Next
        Directory.CreateDirectory(DataDir)
        ' It listens only on the loopback address, so unlike a SQL Server instance it takes no
        ' connections from other machines.
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Console.Out.Flush()
        Dim spid = 50
        Do
            Dim client = listener.AcceptTcpClient()
            client.NoDelay = True
            spid = If(spid >= 30000, 51, spid + 1)
            Dim session As New TdsSession(client, spid)
            Dim t As New Thread(AddressOf session.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub
End Module

''' <summary>Outcome of one statement: a result set, an affected-row count, or an error.</summary>
Class StmtResult
    Public Verb As String = ""
    Public Columns As String()
    Public Rows As New List(Of Object())
    Public Affected As Integer
    Public ErrorNumber As Integer
    Public ErrorMessage As String
End Class

''' <summary>One catalog = one SQLite file; one SQLite connection per catalog, used under a lock.</summary>
Class Catalog
    Private Shared ReadOnly Opened As New Dictionary(Of String, Catalog)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly Tr As CultureInfo = CultureInfo.GetCultureInfo("tr-TR")
    Public ReadOnly Name As String
    Private ReadOnly conn As SqliteConnection

    Private Sub New(name As String, file As String)
        Me.Name = name
        conn = New SqliteConnection("Data Source=" & file & ";Pooling=False")
        conn.Open()
        conn.CreateFunction(Of Object, Object, Object)("FORMAT", AddressOf TSql.Format, True)
        conn.CreateFunction(Of Object, String, String, Object)("TO_NUMBER", AddressOf TSql.ToNumber, True)
        conn.CreateFunction(Of Object, Long, Object)("TO_TEXT", AddressOf TSql.ToText, True)
        conn.CreateCollation("Turkish_CI_AS", Function(a, b) String.Compare(a, b, Tr, CompareOptions.IgnoreCase))
        Using cmd = conn.CreateCommand()
            cmd.CommandText = "PRAGMA busy_timeout=5000"
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The catalog named in LOGIN7; its SQLite file is built from NAME.sql when missing.</summary>
    Public Shared Function Open(name As String) As Catalog
        If name = "" OrElse name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 OrElse name.Contains("..") Then
            Throw New FileNotFoundException("bad catalog name")
        End If
        SyncLock Opened
            Dim cat As Catalog = Nothing
            If Opened.TryGetValue(name, cat) Then Return cat
            Dim file = FindFile(DataDir, name & ".db")
            If file Is Nothing Then
                Dim script = ScriptDirs.Select(Function(d) FindFile(d, name & ".sql")).FirstOrDefault(Function(f) f IsNot Nothing)
                If script Is Nothing Then Throw New FileNotFoundException("no " & name & ".db and no " & name & ".sql")
                file = Path.Combine(DataDir, Path.GetFileNameWithoutExtension(script) & ".db")
                Build(name, file, script)
            End If
            cat = New Catalog(Path.GetFileNameWithoutExtension(file), file)
            Opened(name) = cat
            Return cat
        End SyncLock
    End Function

    Private Shared Function FindFile(dir As String, fileName As String) As String
        If Not Directory.Exists(dir) Then Return Nothing
        Return Directory.GetFiles(dir).FirstOrDefault(Function(f) String.Equals(Path.GetFileName(f), fileName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Runs the script's batches (split on GO lines) into a fresh file; the file appears only on success.</summary>
    Private Shared Sub Build(name As String, file As String, script As String)
        Dim tmp = file & ".tmp"
        IO.File.Delete(tmp)
        Dim cat As New Catalog(name, tmp)
        Dim batch As New Text.StringBuilder, failure As String = Nothing
        For Each line In IO.File.ReadAllLines(script).Append("GO")
            If Not line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then batch.AppendLine(line) : Continue For
            Dim results = cat.Execute(batch.ToString(), Nothing)
            batch.Clear()
            If results.Count > 0 AndAlso results.Last().ErrorMessage IsNot Nothing Then failure = results.Last().ErrorMessage : Exit For
        Next
        cat.conn.Close()
        cat.conn.Dispose()
        If failure IsNot Nothing Then
            IO.File.Delete(tmp)
            Console.Error.WriteLine(script & ": " & failure)
            Throw New InvalidDataException(script & ": " & failure)
        End If
        IO.File.Move(tmp, file)
        Console.Error.WriteLine("created " & file & " from " & script)
    End Sub

    ''' <summary>A transaction holds the catalog for its session (its own thread) until COMMIT or ROLLBACK.</summary>
    Public Sub BeginTran()
        ' The whole catalog stays locked until COMMIT or ROLLBACK, so every other session on it
        ' waits. SQL Server instead locks rows, pages or tables as the statements need.
        Monitor.Enter(conn)
        Using cmd = conn.CreateCommand()
            cmd.CommandText = "BEGIN"
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub EndTran(verb As String)
        Try
            Using cmd = conn.CreateCommand()
                cmd.CommandText = verb
                cmd.ExecuteNonQuery()
            End Using
        Finally
            Monitor.Exit(conn)
        End Try
    End Sub

    ''' <summary>Runs a T-SQL batch statement by statement; stops at the first error.</summary>
    Public Function Execute(sql As String, params As Dictionary(Of String, Object)) As List(Of StmtResult)
        Dim results As New List(Of StmtResult)
        SyncLock conn
            For Each part In TSql.Split(sql)
                Dim res As New StmtResult
                results.Add(res)
                Try
                    Dim st = TSql.Translate(part, AddressOf TableColumns)
                    res.Verb = st.Verb
                    If st.Verb = "SET" Then Continue For ' session options: nothing to do here
                    Using cmd = conn.CreateCommand()
                        cmd.CommandText = st.Sql
                        For Each p In st.Params
                            Dim v As Object = Nothing
                            If params Is Nothing OrElse Not params.TryGetValue(p, v) Then
                                Throw New TSqlException(137, "Must declare the scalar variable """ & p & """.")
                            End If
                            cmd.Parameters.AddWithValue(p, If(v, DBNull.Value))
                        Next
                        Using rd = cmd.ExecuteReader()
                            If rd.FieldCount > 0 Then
                                res.Columns = Enumerable.Range(0, rd.FieldCount).Select(Function(c) rd.GetName(c)).ToArray()
                                While rd.Read()
                                    Dim row(rd.FieldCount - 1) As Object
                                    rd.GetValues(row)
                                    res.Rows.Add(row)
                                End While
                            Else
                                res.Affected = Math.Max(rd.RecordsAffected, 0)
                            End If
                        End Using
                    End Using
                Catch ex As TSqlException
                    res.ErrorNumber = ex.Number : res.ErrorMessage = ex.Message
                Catch ex As SqliteException
                    Dim msg = Text.RegularExpressions.Regex.Replace(ex.Message, "^SQLite Error \d+: '(.*)'\.$", "$1", Text.RegularExpressions.RegexOptions.Singleline)
                    res.ErrorMessage = msg
                    res.ErrorNumber = If(msg.StartsWith("no such table"), 208, If(msg.StartsWith("no such column"), 207,
                        If(msg.Contains("syntax error"), 102, If(msg.StartsWith("UNIQUE constraint"), 2627,
                        If(msg.StartsWith("Conversion failed"), 245, If(msg.StartsWith("Error converting"), 8114, If(msg.StartsWith("String or binary"), 8152, 50000)))))))
                Catch ex As Exception
                    ' Errors not recognised here get number 50000, where SQL Server would report
                    ' the error's own number.
                    res.ErrorNumber = 50000 : res.ErrorMessage = ex.Message
                End Try
                If res.ErrorMessage IsNot Nothing Then Exit For
            Next
        End SyncLock
        Return results
    End Function

    ''' <summary>The table's columns with their declared types; the identity is a first column that is the only key and INTEGER.</summary>
    Private Function TableColumns(table As String) As TSql.Column()
        Dim cols As New List(Of TSql.Column), pks = 0
        Using cmd = conn.CreateCommand()
            cmd.CommandText = "PRAGMA table_info(""" & table.Replace("""", "") & """)"
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    Dim isPk = Convert.ToInt32(rd("pk")) > 0, type = CStr(rd("type"))
                    If isPk Then pks += 1
                    cols.Add(New TSql.Column With {.Name = CStr(rd("name")), .Type = type,
                        .Identity = isPk AndAlso cols.Count = 0 AndAlso String.Equals(type, "INTEGER", StringComparison.OrdinalIgnoreCase)})
                End While
            End Using
        End Using
        ' Identity is inferred from the first INTEGER column being the only key. SQL Server marks
        ' an identity column explicitly, and it may be any column.
        If pks > 1 Then cols(0).Identity = False
        Return cols.ToArray()
    End Function
End Class

Class TSqlException
    Inherits Exception
    Public ReadOnly Number As Integer
    Sub New(number As Integer, message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class
