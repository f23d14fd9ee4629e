''' <summary>
''' SELECT over the catalog views the program reads (sys.databases, syslogins, sysdatabases,
''' msdb's backup history, the database statistics over sys.master_files) and BACKUP DATABASE.
''' </summary>
Partial Public Class Session

    ''' <summary>The catalog view a SELECT reads, built from the state; Nothing when unknown.</summary>
    Private Function Source(name As String, s As List(Of Tok)) As DataTable
        Dim t As New DataTable
        Select Case name.ToLowerInvariant()
            Case "databases"
                Columns(t, "name", "database_id:I", "create_date:D", "compatibility_level:I", "state_desc", "recovery_model_desc", "is_auto_close_on:B")
                For Each d In Databases.Values
                    ' Every database is reported ONLINE in this stub, whereas SQL Server reports
                    ' each database's actual state, such as OFFLINE or RESTORING.
                    t.Rows.Add(d.Name, d.Id, d.Created, d.CompatibilityLevel, "ONLINE", d.RecoveryModel, d.AutoClose)
                Next
            Case "syslogins"
                Columns(t, "name", "dbname", "language", "denylogin:I", "hasaccess:I", "sysadmin:I", "bulkadmin:I", "loginname", "createdate:D")
                For Each l In Logins.Values
                    ' denylogin is always 0 and hasaccess always 1 in this stub, whereas SQL
                    ' Server reports each login's actual deny and access settings.
                    t.Rows.Add(l.Name, l.DefaultDatabase, l.Language, 0, 1, If(l.ServerRoles.Contains("sysadmin"), 1, 0), If(l.ServerRoles.Contains("bulkadmin"), 1, 0), l.Name, l.Created)
                Next
            Case "sysdatabases"
                Columns(t, "name", "dbid:I", "filename", "cmptlevel:I", "crdate:D")
                For Each d In Databases.Values
                    t.Rows.Add(d.Name, d.Id, d.Files(0).Path, d.CompatibilityLevel, d.Created)
                Next
            Case "backupset"
                Columns(t, "database_name", "name", "backup_start_date:D", "backup_finish_date:D", "backup_size:F", "media_set_id:I", "type", "physical_device_name")
                For Each b In Backups
                    t.Rows.Add(b.DatabaseName, b.Name, b.Started, b.Finished, CDbl(b.SizeBytes), b.MediaSetId, "D", b.Device)
                Next
            Case Else
                Return Nothing
        End Select
        Return t
    End Function

    ''' <summary>Adds columns written name or name:type (I int, L bigint, F float, D datetime, B bit; else text).</summary>
    Private Shared Sub Columns(t As DataTable, ParamArray names As String())
        For Each n In names
            Dim parts = n.Split(":"c)
            Dim type = If(parts.Length = 1, GetType(String), If(parts(1) = "I", GetType(Integer), If(parts(1) = "L", GetType(Long), If(parts(1) = "F", GetType(Double), If(parts(1) = "D", GetType(Date), GetType(Boolean))))))
            t.Columns.Add(parts(0), type)
        Next
    End Sub

    ''' <summary>Each database's status, recovery model and sizes in MB, worked out from its files and what is in use.</summary>
    Private Shared Function Statistics() As DataTable
        Dim t As New DataTable
        Columns(t, "Dbname", "Dbstatus", "Recovery_model", "Dbsize:F", "file_size_mb:F", "space_used_mb:F", "free_space_mb:F", "log_file_size_mb:F", "log_space_used_mb:F", "log_free_space_mb:F", "db_freespace:F")
        For Each d In Databases.Values
            Dim data = d.SizeKB(False) / 1024, log = d.SizeKB(True) / 1024
            Dim used = Math.Min(d.DataUsedKB, d.SizeKB(False)) / 1024, logUsed = Math.Min(d.LogUsedKB, d.SizeKB(True)) / 1024
            t.Rows.Add(d.Name, "ONLINE", d.RecoveryModel, Math.Round(data + log, 2), Math.Round(data, 2), Math.Round(used, 2), Math.Round(data - used, 2),
                       Math.Round(log, 2), Math.Round(logUsed, 2), Math.Round(log - logUsed, 2), Math.Round((data - used) / data * 100, 2))
        Next
        Return t
    End Function

    Private Function [Select](s As List(Of Tok)) As Long
        ' Any statement that names master_files gets the fixed statistics table, whatever its
        ' select list, WHERE or ORDER BY say; SQL Server would evaluate the query itself.
        If s.Any(Function(x) x.Is("master_files")) Then
            Dim stats = Statistics()
            WriteRows(stats)
            Return stats.Rows.Count
        End If
        Dim parts = Clauses(s, "FROM", "JOIN", "WHERE", "ORDER")
        ' A SELECT without FROM fails here with error 208, although SQL Server accepts one, as in
        ' SELECT 1.
        If Not parts.ContainsKey("FROM") Then Fail(208, "Invalid object name.")
        Dim from = parts("FROM")
        Dim table = Source(NameAt(from, 0), s)
        If table Is Nothing Then
            Dim name = from(0).Text
            For i = 1 To from.Count - 2 Step 2
                If from(i).Text <> "." Then Exit For
                name &= "." & from(i + 1).Text
            Next
            Fail(208, "Invalid object name '" & name & "'.")
        End If
        Dim rows = table.Rows.Cast(Of DataRow)().Where(Function(r) Matches(parts, r)).ToList()
        If parts.ContainsKey("ORDER") Then
            Dim order = parts("ORDER").Skip(1).ToList()
            Dim keyed = rows.Select(Function(r) New With {.Row = r, .Key = Eval(order.TakeWhile(Function(t) Not t.Is("ASC", "DESC")).ToList(), r)})
            ' Only the first ORDER BY key sorts the rows, because Eval stops at the comma, and the
            ' last word alone picks the direction; SQL Server sorts by every key, each with its
            ' own ASC or DESC.
            rows = If(order.Last.Is("DESC"), keyed.OrderByDescending(Function(k) k.Key), keyed.OrderBy(Function(k) k.Key)).Select(Function(k) k.Row).ToList()
        End If
        Dim result As New DataTable
        Dim items As New List(Of List(Of Tok))
        For Each item In SplitAt(parts("SELECT").Skip(1).ToList(), ",")
            If item.Count = 1 AndAlso item(0).Text = "*" Then
                For Each c As DataColumn In table.Columns
                    result.Columns.Add(c.ColumnName, c.DataType)
                    items.Add(New List(Of Tok) From {New Tok With {.Kind = "W"c, .Text = c.ColumnName}})
                Next
                Continue For
            End If
            Dim asAt = item.FindIndex(Function(t) t.Is("AS"))
            Dim expr = If(asAt >= 0, item.Take(asAt).ToList(), item)
            Dim columnName = If(asAt >= 0, item(asAt + 1).Text, If(expr.Count = 1 OrElse expr(expr.Count - 2).Text = ".", expr.Last.Text, ""))
            Dim type As Type = If(expr.Count <= 3 AndAlso table.Columns.Contains(expr.Last.Text), table.Columns(expr.Last.Text).DataType, GetType(Double))
            result.Columns.Add(If(result.Columns.Contains(columnName), "", columnName), type)
            items.Add(expr)
        Next
        For Each r In rows
            result.Rows.Add(items.Select(Function(e) Eval(e, r)).ToArray())
        Next
        WriteRows(result)
        Return rows.Count
    End Function

    ''' <summary>The statement's clauses by their opening word, each from that word on, at depth 0.</summary>
    Private Shared Function Clauses(s As List(Of Tok), ParamArray words As String()) As Dictionary(Of String, List(Of Tok))
        Dim result As New Dictionary(Of String, List(Of Tok))(StringComparer.OrdinalIgnoreCase)
        Dim cur = "SELECT", depth = 0
        result(cur) = New List(Of Tok)
        For Each t In s
            If t.Text = "(" Then depth += 1
            If t.Text = ")" Then depth -= 1
            If depth = 0 AndAlso t.Is(words) Then
                cur = t.Text.ToUpperInvariant()
                result(cur) = New List(Of Tok)
                Continue For
            End If
            result(cur).Add(t)
        Next
        Return result
    End Function

    Private Shared Function SplitAt(s As List(Of Tok), separator As String) As List(Of List(Of Tok))
        Dim result As New List(Of List(Of Tok)) From {New List(Of Tok)}
        Dim depth = 0
        For Each t In s
            If t.Text = "(" Then depth += 1
            If t.Text = ")" Then depth -= 1
            If depth = 0 AndAlso (t.Text = separator OrElse t.Is(separator)) Then
                result.Add(New List(Of Tok))
            Else
                result.Last.Add(t)
            End If
        Next
        Return result
    End Function

    ''' <summary>WHERE: conditions joined by AND, each a = b, a &lt;&gt; b, a IN (...) or a NOT IN (...).</summary>
    Private Function Matches(clauses As Dictionary(Of String, List(Of Tok)), r As DataRow) As Boolean
        If Not clauses.ContainsKey("WHERE") Then Return True
        For Each c In SplitAt(clauses("WHERE"), "AND")
            Dim inAt = c.FindIndex(Function(t) t.Is("IN"))
            If inAt >= 0 Then
                Dim negate = inAt > 0 AndAlso c(inAt - 1).Is("NOT")
                Dim value = Eval(c.Take(If(negate, inAt - 1, inAt)).ToList(), r)
                Dim list = SplitAt(c.Skip(inAt + 2).Take(c.Count - inAt - 3).ToList(), ",").Select(Function(e) Eval(e, r))
                If list.Any(Function(v) Same(v, value)) = negate Then Return False
            Else
                ' Only equality, inequality and IN tests joined by AND are handled here; SQL
                ' Server also takes OR, LIKE, < and >.
                Dim opAt = c.FindIndex(Function(t) t.Kind = "P"c AndAlso {"=", "<>", "!="}.Contains(t.Text))
                Dim equal = Same(Eval(c.Take(opAt).ToList(), r), Eval(c.Skip(opAt + 1).ToList(), r))
                If equal <> (c(opAt).Text = "=") Then Return False
            End If
        Next
        Return True
    End Function

    Private Shared Function Same(a As Object, b As Object) As Boolean
        If TypeOf a Is String OrElse TypeOf b Is String Then Return String.Equals(CStr(a), CStr(b), StringComparison.OrdinalIgnoreCase)
        Return CDbl(a) = CDbl(b)
    End Function

    ''' <summary>Evaluates an expression: numbers, strings, @parameters, columns, round(), + - * / and brackets.</summary>
    Private Function Eval(e As List(Of Tok), r As DataRow) As Object
        Dim pos = 0
        Return Sum(e, pos, r)
    End Function

    Private Function Sum(e As List(Of Tok), ByRef pos As Integer, r As DataRow) As Object
        Dim v = Product(e, pos, r)
        While pos < e.Count AndAlso (e(pos).Text = "+" OrElse e(pos).Text = "-")
            Dim op = e(pos).Text : pos += 1
            Dim w = Product(e, pos, r)
            v = If(op = "+", If(TypeOf v Is String, CStr(v) & CStr(w), CDbl(v) + CDbl(w)), CDbl(v) - CDbl(w))
        End While
        Return v
    End Function

    Private Function Product(e As List(Of Tok), ByRef pos As Integer, r As DataRow) As Object
        Dim v = Factor(e, pos, r)
        While pos < e.Count AndAlso (e(pos).Text = "*" OrElse e(pos).Text = "/")
            Dim op = e(pos).Text : pos += 1
            Dim w = Factor(e, pos, r)
            v = If(op = "*", CDbl(v) * CDbl(w), CDbl(v) / CDbl(w))
        End While
        Return v
    End Function

    Private Function Factor(e As List(Of Tok), ByRef pos As Integer, r As DataRow) As Object
        Dim t = e(pos) : pos += 1
        If t.Text = "(" Then
            Dim v = Sum(e, pos, r) : pos += 1
            Return v
        End If
        If t.Kind = "S"c Then Return t.Text
        If t.Text.StartsWith("@") Then
            If Not params.ContainsKey(t.Text) Then Fail(137, "Must declare the scalar variable """ & t.Text & """.")
            Return params(t.Text)
        End If
        If IsNumeric(t.Text) Then Return CDbl(t.Text)
        If pos < e.Count AndAlso e(pos).Text = "(" AndAlso t.Is("round") Then
            pos += 1
            Dim v = Sum(e, pos, r) : pos += 1
            Dim digits = CInt(Sum(e, pos, r)) : pos += 1
            Return Math.Round(CDbl(v), digits, MidpointRounding.AwayFromZero)
        End If
        While pos + 1 < e.Count AndAlso e(pos).Text = "."
            t = e(pos + 1) : pos += 2
        End While
        If Not r.Table.Columns.Contains(t.Text) Then Fail(207, "Invalid column name '" & t.Text & "'.")
        Return r(t.Text)
    End Function

    Private Function Backup(s As List(Of Tok)) As Long
        Try
            Dim db = Me.Db(s(2).Text)
            Dim device = OptionValue(s, "DISK")
            If Not (device.StartsWith("\") OrElse device.StartsWith("/") OrElse device Like "?:*") Then device = InstanceRoot & "\Backup\" & device
            Dim folder = Path.GetDirectoryName(LocalPath(device))
            If folder = "" OrElse Not Directory.Exists(folder) Then Fail(3201, "Cannot open backup device '" & device & "'. Operating system error 3(The system cannot find the path specified.).")
            Dim started = Now
            Dim pages = (db.DataUsedKB + db.LogUsedKB) \ 8
            Dim name = If(OptionValue(s, "NAME"), "")
            Dim header = Encoding.Unicode.GetBytes("BACKUP SET" & vbTab & db.Name & vbTab & name & vbTab & started.ToString("s") & vbTab & pages & vbCrLf)
            Using f As New FileStream(LocalPath(device), If(s.Any(Function(t) t.Is("INIT")), FileMode.Create, FileMode.Append))
                f.Write(header, 0, header.Length)
                ' The file holds a text header followed by zero bytes in place of the pages, so it
                ' cannot be restored, unlike a SQL Server backup, which holds the database's
                ' pages.
                f.Write(New Byte(CInt(pages * 8192) - 1) {}, 0, CInt(pages * 8192))
            End Using
            Backups.Add(New BackupRecord With {.DatabaseName = db.Name, .Device = device, .Name = name, .Started = started, .Finished = Now,
                                               .SizeBytes = pages * 8192 + header.Length, .MediaSetId = Backups.Count + 1})
            For Each f In db.Files
                ' The message always says "on file 1", even when a backup without INIT appends a
                ' later set to the device; SQL Server gives that set's position in the media, such
                ' as file 2.
                Info(4035, "Processed " & If(f.IsLog, db.LogUsedKB, db.DataUsedKB) \ 8 & " pages for database '" & db.Name & "', file '" & f.LogicalName & "' on file 1.")
            Next
            Info(3014, "BACKUP DATABASE successfully processed " & pages & " pages in " & (Now - started).TotalSeconds.ToString("0.000") & " seconds.")
        Catch ex As SqlError
            [Error](ex.Number, 16, ex.Message)
            Fail(3013, "BACKUP DATABASE is terminating abnormally.")
        End Try
        Return -1
    End Function
End Class
