Imports System.Text.RegularExpressions

''' <summary>
''' The statements the stand-in acts on, recognised by their verbs. A failing statement answers
''' with SQL Server's error and the batch goes on with the next one, as SQL Server does for
''' statement-level errors.
''' </summary>
Partial Public Class Session

    Private Class Tok
        Public Text As String
        ''' <summary>W word, Q quoted name, S string, P punctuation.</summary>
        Public Kind As Char
        Public Function [Is](ParamArray words As String()) As Boolean
            Return Kind = "W"c AndAlso words.Any(Function(w) String.Equals(w, Text, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Private Shared ReadOnly Lexer As New Regex("\s+|--[^\n]*|/\*.*?\*/|(?<S>N?'(?:[^']|'')*')|(?<Q>\[(?:[^\]]|\]\])*\])|(?<W>[\w@#$]+)|(?<P><>|<=|>=|!=|.)", RegexOptions.Singleline)
    Private Shared ReadOnly StartWords As String() = {"CREATE", "ALTER", "DROP", "GRANT", "USE", "EXEC", "EXECUTE", "SELECT", "BACKUP", "RECONFIGURE"}

    Private Shared Function Tokenize(sql As String) As List(Of Tok)
        Dim list As New List(Of Tok)
        For Each m As Match In Lexer.Matches(sql)
            If m.Groups("S").Success Then
                Dim s = m.Value.Substring(m.Value.IndexOf("'"c))
                list.Add(New Tok With {.Kind = "S"c, .Text = s.Substring(1, s.Length - 2).Replace("''", "'")})
            ElseIf m.Groups("Q").Success Then
                list.Add(New Tok With {.Kind = "Q"c, .Text = m.Value.Substring(1, m.Value.Length - 2).Replace("]]", "]")})
            ElseIf m.Groups("W").Success Then
                list.Add(New Tok With {.Kind = "W"c, .Text = m.Value})
            ElseIf m.Groups("P").Success Then
                list.Add(New Tok With {.Kind = "P"c, .Text = m.Value})
            End If
        Next
        Return list
    End Function

    ''' <summary>Splits a batch into statements: at a semicolon, or where a statement's verb begins. A label (name:) is left out.</summary>
    Private Shared Function Statements(tokens As List(Of Tok)) As List(Of List(Of Tok))
        Dim result As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        Dim depth = 0
        For Each t In tokens
            If t.Text = ":" AndAlso cur.Count = 1 AndAlso cur(0).Kind = "W"c Then
                cur.Clear()
                Continue For
            End If
            If t.Text = "(" Then depth += 1
            If t.Text = ")" Then depth -= 1
            Dim isView = cur.Count > 1 AndAlso cur(0).Is("CREATE") AndAlso cur(1).Is("VIEW")
            Dim afterGrant = cur.Count > 0 AndAlso (cur.Last.Is("GRANT", "DENY", "REVOKE") OrElse cur.Last.Text = ",")
            If (t.Text = ";" AndAlso Not isView) OrElse (depth = 0 AndAlso cur.Count > 0 AndAlso t.Is(StartWords) AndAlso Not isView AndAlso Not afterGrant) Then
                If cur.Count > 0 Then result.Add(cur)
                cur = New List(Of Tok)
            End If
            If t.Text <> ";" Then cur.Add(t)
        Next
        If cur.Count > 0 Then result.Add(cur)
        Return result
    End Function

    Private Sub Batch(sql As String)
        Dim list = Statements(Tokenize(sql))
        For i = 0 To list.Count - 1
            ' An error 156 here stops only its own statement and the rest still run, whereas SQL
            ' Server rejects a batch with a syntax error before running any of it.
            Dim count = Execute(list(i))
            Done(If(inProc, &HFF, &HFD), If(i < list.Count - 1 OrElse inProc, 1, 0) Or If(failed, 2, 0) Or If(count >= 0, &H10, 0), Math.Max(count, 0))
        Next
        If list.Count = 0 Then Done(&HFD, 0, 0)
    End Sub

    ''' <summary>Runs one statement; gives the row count, or -1 where none is reported.</summary>
    Private Function Execute(s As List(Of Tok)) As Long
        failed = False
        Try
            Dim verb = s(0).Text.ToUpperInvariant()
            Dim what = If(s.Count > 1, s(1).Text.ToUpperInvariant(), "")
            Select Case verb
                Case "USE" : Use(NameAt(s, 1))
                Case "CREATE"
                    Select Case what
                        Case "DATABASE" : CreateDatabase(s)
                        Case "LOGIN" : CreateLogin(s)
                        Case "USER" : CreateUser(s)
                        Case "VIEW" : CreateView(s)
                        Case Else
                            If s.Any(Function(t) t.Is("INDEX")) Then CreateIndex(s) Else Syntax(s(1))
                    End Select
                Case "ALTER"
                    If what = "DATABASE" Then
                        AlterDatabase(s)
                    ElseIf what = "LOGIN" Then
                        AlterLogin(s)
                    Else
                        Syntax(s(1))
                    End If
                Case "DROP"
                    ' Only DROP LOGIN is acted on here, so DROP DATABASE, DROP TABLE and the like,
                    ' which SQL Server supports, give error 156.
                    If what <> "LOGIN" Then Syntax(s(1))
                    Dim name = NameAt(s, 2)
                    If Not Logins.ContainsKey(name) Then Fail(15151, "Cannot drop the login '" & name & "', because it does not exist or you do not have permission.")
                    Logins.Remove(name)
                Case "GRANT" : Grant(s)
                Case "EXEC", "EXECUTE" : Exec(s)
                Case "RECONFIGURE"
                    For Each v In Config.Values
                        ' Every configured value is copied to the running value here at once,
                        ' whereas in SQL Server some options take effect only after a restart.
                        v(1) = v(0)
                    Next
                Case "SELECT" : Return [Select](s)
                Case "BACKUP" : Return Backup(s)
                Case Else : Syntax(s(0))
            End Select
        Catch ex As SqlError
            ' Every statement error is reported here at severity 16 and state 1, whereas SQL
            ' Server gives error 156, for one, severity 15.
            [Error](ex.Number, 16, ex.Message)
        End Try
        Return -1
    End Function

    Private Class SqlError
        Inherits Exception
        Public Number As Integer
        Public Sub New(number As Integer, message As String)
            MyBase.New(message)
            Me.Number = number
        End Sub
    End Class

    Private Shared Sub Fail(number As Integer, message As String)
        Throw New SqlError(number, message)
    End Sub

    Private Shared Sub Syntax(t As Tok)
        Fail(156, "Incorrect syntax near the keyword '" & t.Text & "'.")
    End Sub

    ''' <summary>The last part of the (possibly dotted) name at position i.</summary>
    Private Shared Function NameAt(s As List(Of Tok), i As Integer) As String
        While i + 2 < s.Count AndAlso s(i + 1).Text = "."
            i += 2
        End While
        Return s(i).Text
    End Function

    ''' <summary>The token after the first occurrence of the word, or Nothing.</summary>
    Private Shared Function After(s As List(Of Tok), word As String, Optional skip As Integer = 1) As Tok
        Dim i = s.FindIndex(Function(t) t.Is(word))
        Return If(i >= 0 AndAlso i + skip < s.Count, s(i + skip), Nothing)
    End Function

    ''' <summary>The value of an option written NAME = value.</summary>
    Private Shared Function OptionValue(s As List(Of Tok), name As String) As String
        Dim t = After(s, name, 2)
        Return If(t Is Nothing, Nothing, t.Text)
    End Function

    Private Function CurrentDb() As Database
        Return Databases(database)
    End Function

    Private Function Db(name As String) As Database
        If Not Databases.ContainsKey(name) Then Fail(911, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
        Return Databases(name)
    End Function

    Private Sub Use(name As String)
        Dim old = database
        database = Db(name).Name
        EnvChange(1, database, old)
        Info(5701, "Changed database context to '" & database & "'.")
    End Sub

    Private Sub CreateDatabase(s As List(Of Tok))
        Dim name = s(2).Text
        If Databases.ContainsKey(name) Then Fail(1801, "Database '" & name & "' already exists. Choose a different database name.")
        Dim db As New Database With {.Name = name, .Id = Databases.Values.Max(Function(d) d.Id) + 1}
        Dim isLog = False
        For i = 3 To s.Count - 1
            If s(i).Is("LOG") Then isLog = True
            If s(i).Is("FILENAME") Then
                Dim size = OptionValue(s.Skip(i).ToList(), "SIZE")
                Dim kb = CLng(Val(size)) * If(size.ToUpper.EndsWith("MB"), 1024, If(size.ToUpper.EndsWith("GB"), 1048576, 1))
                db.Files.Add(New DbFile With {.LogicalName = s(i - 2).Text, .Path = s(i + 2).Text, .SizeKB = If(kb > 0, kb, 3072), .IsLog = isLog})
            End If
        Next
        If db.Files.Count = 0 Then
            db.Files.Add(New DbFile With {.LogicalName = name, .Path = InstanceRoot & "\DATA\" & name & ".mdf", .SizeKB = 3072})
            db.Files.Add(New DbFile With {.LogicalName = name & "_log", .Path = InstanceRoot & "\DATA\" & name & "_log.ldf", .SizeKB = 1024, .IsLog = True})
        End If
        For Each f In db.Files
            If Not Directory.Exists(Path.GetDirectoryName(LocalPath(f.Path))) Then
                [Error](5123, 16, "CREATE FILE encountered operating system error 3(The system cannot find the path specified.) while attempting to open or create the physical file '" & f.Path & "'.")
                Fail(1802, "CREATE DATABASE failed. Some file names listed could not be created. Check related errors.")
            End If
        Next
        For Each f In db.Files
            Using fs As New FileStream(LocalPath(f.Path), FileMode.Create)
                fs.SetLength(f.SizeKB * 1024)
            End Using
        Next
        Databases.Add(name, db)
    End Sub

    Private Sub AlterDatabase(s As List(Of Tok))
        Dim name = s(2).Text
        If Not Databases.ContainsKey(name) Then Fail(5011, "User does not have permission to alter database '" & name & "', the database does not exist, or the database is not in a state that allows access checks.")
        Dim db = Databases(name)
        If OptionValue(s, "COMPATIBILITY_LEVEL") IsNot Nothing Then db.CompatibilityLevel = CInt(OptionValue(s, "COMPATIBILITY_LEVEL"))
        If After(s, "AUTO_CLOSE") IsNot Nothing Then db.AutoClose = After(s, "AUTO_CLOSE").Is("ON")
        If After(s, "RECOVERY") IsNot Nothing Then db.RecoveryModel = After(s, "RECOVERY").Text.ToUpperInvariant()
        Touch(db)
    End Sub

    Private Sub Touch(db As Database)
        ' Used space grows here by a fixed 64 KB of data and 16 KB of log per change, not by what
        ' the change writes as in SQL Server.
        db.DataUsedKB = Math.Min(db.DataUsedKB + 64, db.SizeKB(False))
        db.LogUsedKB = Math.Min(db.LogUsedKB + 16, db.SizeKB(True))
    End Sub

    Private Sub CreateLogin(s As List(Of Tok))
        Dim name = s(2).Text
        If Logins.ContainsKey(name) Then Fail(15025, "The server principal '" & name & "' already exists.")
        Dim l As New Login With {.Name = name, .Password = OptionValue(s, "PASSWORD")}
        If OptionValue(s, "DEFAULT_DATABASE") IsNot Nothing Then
            l.DefaultDatabase = OptionValue(s, "DEFAULT_DATABASE")
            If Not Databases.ContainsKey(l.DefaultDatabase) Then Fail(15010, "The database '" & l.DefaultDatabase & "' does not exist. Supply a valid database name. To see available databases, use sys.databases.")
        End If
        If OptionValue(s, "DEFAULT_LANGUAGE") IsNot Nothing Then l.Language = OptionValue(s, "DEFAULT_LANGUAGE")
        Logins.Add(name, l)
    End Sub

    Private Sub AlterLogin(s As List(Of Tok))
        Dim name = s(2).Text
        If Not Logins.ContainsKey(name) Then Fail(15151, "Cannot alter the login '" & name & "', because it does not exist or you do not have permission.")
        Dim l = Logins(name)
        If s(3).Is("ENABLE") Then l.Enabled = True
        If s(3).Is("DISABLE") Then l.Enabled = False
        If OptionValue(s, "PASSWORD") IsNot Nothing Then l.Password = OptionValue(s, "PASSWORD")
    End Sub

    Private Sub CreateUser(s As List(Of Tok))
        Dim name = s(2).Text
        Dim loginName = If(After(s, "LOGIN") Is Nothing, name, After(s, "LOGIN").Text)
        Dim db = CurrentDb()
        If db.Users.ContainsKey(name) Then Fail(15023, "User, group, or role '" & name & "' already exists in the current database.")
        If Not Logins.ContainsKey(loginName) Then Fail(15007, "'" & loginName & "' is not a valid login or you do not have permission.")
        If db.Users.ContainsValue(Logins(loginName).Name) Then Fail(15063, "The login already has an account under a different user name.")
        db.Users.Add(name, Logins(loginName).Name)
        Touch(db)
    End Sub

    Private Sub CreateView(s As List(Of Tok))
        Dim name = NameAt(s, 2)
        Dim db = CurrentDb()
        ' Objects are keyed here by their bare name, so the same view name in two schemas clashes,
        ' unlike SQL Server, where names need only be unique within a schema.
        If db.Objects.ContainsKey(name) Then Fail(2714, "There is already an object named '" & name & "' in the database.")
        db.Objects.Add(name, "V")
        Touch(db)
    End Sub

    Private Sub CreateIndex(s As List(Of Tok))
        Dim i = s.FindIndex(Function(t) t.Is("INDEX"))
        Dim index = s(i + 1).Text, target = NameAt(s, i + 3)
        Dim db = CurrentDb()
        If Not db.Objects.ContainsKey(target) Then Fail(1088, "Cannot find the object """ & target & """ because it does not exist or you do not have permissions.")
        ' Index names must be unique across the whole database here, whereas SQL Server needs them
        ' unique only on their table, so it allows a name that this stub refuses.
        If db.Indexes.ContainsKey(index) Then Fail(1913, "The operation failed because an index or statistics with name '" & index & "' already exists on table 'dbo." & target & "'.")
        db.Indexes.Add(index, target)
        Touch(db)
    End Sub

    Private Sub Grant(s As List(Of Tok))
        Dim toAt = s.FindIndex(Function(t) t.Is("TO"))
        Dim principal = s(toAt + 1).Text
        Dim permission = String.Join(" ", s.Skip(1).TakeWhile(Function(t) Not t.Is("ON", "TO")).Select(Function(t) t.Text.ToUpperInvariant()))
        Dim onAt = s.FindIndex(Function(t) t.Is("ON"))
        If onAt < 0 Then
            If Not Logins.ContainsKey(principal) Then Fail(15151, "Cannot find the login '" & principal & "', because it does not exist or you do not have permission.")
            Logins(principal).Permissions.Add(permission)
            Return
        End If
        Dim db = CurrentDb()
        Dim target = NameAt(s, onAt + 1)
        If Not db.Objects.ContainsKey(target) Then Fail(15151, "Cannot find the object '" & target & "', because it does not exist or you do not have permission.")
        If Not db.Users.ContainsKey(principal) Then Fail(15151, "Cannot find the user '" & principal & "', because it does not exist or you do not have permission.")
        db.Permissions.Add(permission & " " & target & " " & principal)
    End Sub

    ''' <summary>The arguments of an EXEC, by name (@x = value) or by position (#0, #1 ...).</summary>
    Private Function Arguments(s As List(Of Tok)) As Dictionary(Of String, String)
        Dim args As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim i = 2, n = 0
        While i < s.Count
            If i + 2 < s.Count AndAlso s(i + 1).Text = "=" Then
                args(s(i).Text) = s(i + 2).Text : i += 3
            ElseIf s(i).Text <> "," Then
                args("#" & n) = s(i).Text : n += 1 : i += 1
            Else
                i += 1
            End If
        End While
        Return args
    End Function

    Private Shared Function Arg(args As Dictionary(Of String, String), name As String, position As Integer) As String
        Return If(args.ContainsKey(name), args(name), If(args.ContainsKey("#" & position), args("#" & position), Nothing))
    End Function

    Private Sub Exec(s As List(Of Tok))
        Dim proc = NameAt(s, 1).ToLowerInvariant()
        Dim args = Arguments(s)
        Select Case proc
            Case "sp_addrolemember"
                Dim role = Arg(args, "@rolename", 0), member = Arg(args, "@membername", 1)
                Dim db = CurrentDb()
                If Not db.Users.ContainsKey(member) Then Fail(15410, "User or role '" & member & "' does not exist in this database.")
                If Not role.StartsWith("db_", StringComparison.OrdinalIgnoreCase) AndAlso Not db.Roles.ContainsKey(role) Then Fail(15014, "The role '" & role & "' does not exist in the current database.")
                ' Any role name starting with db_ is created on demand here, whereas SQL Server
                ' needs the role to exist already, whether fixed or created.
                If Not db.Roles.ContainsKey(role) Then db.Roles(role) = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                db.Roles(role).Add(member)
                Touch(db)
            Case "sp_addsrvrolemember"
                Dim member = Arg(args, "@loginame", 0), role = Arg(args, "@rolename", 1)
                If Not Logins.ContainsKey(member) Then Fail(15007, "'" & member & "' is not a valid login or you do not have permission.")
                Logins(member).ServerRoles.Add(role)
            Case "sp_configure"
                Dim name = Arg(args, "@configname", 0), value = Arg(args, "@configvalue", 1)
                If Not Config.ContainsKey(name) Then Fail(15123, "The configuration option '" & name & "' does not exist, or it may be an advanced option.")
                If value IsNot Nothing Then
                    Info(15457, "Configuration option '" & name & "' changed from " & Config(name)(0) & " to " & value & ". Run the RECONFIGURE statement to install.")
                    Config(name)(0) = CInt(value)
                End If
            ' Only these three procedures are known here, so any other system procedure that SQL
            ' Server has gives error 2812.
            Case Else
                Fail(2812, "Could not find stored procedure '" & proc & "'.")
        End Select
    End Sub
End Class
