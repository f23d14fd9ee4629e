' The SQL Server stand-in's state, kept in memory: databases with their files, users, role
' members and objects; logins; server configuration; the backup history of msdb.

Public Class DbFile
    Public LogicalName As String
    Public Path As String
    Public SizeKB As Long
    Public IsLog As Boolean
End Class

Public Class Database
    Public Name As String
    Public Id As Integer
    Public Created As Date = Now
    Public Files As New List(Of DbFile)
    Public RecoveryModel As String = "FULL"
    Public CompatibilityLevel As Integer = 100
    Public AutoClose As Boolean
    ''' <summary>User name to login name.</summary>
    Public Users As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Role name to its members.</summary>
    Public Roles As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Object name to its type (V for a view).</summary>
    Public Objects As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Index name to the object it is on.</summary>
    Public Indexes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Permissions As New List(Of String)
    ''' <summary>KB in use in the data files and in the log, grown by what is done in the database.</summary>
    Public DataUsedKB As Long = 1536
    Public LogUsedKB As Long = 512

    Public Function SizeKB(isLog As Boolean) As Long
        Return Files.Where(Function(f) f.IsLog = isLog).Sum(Function(f) f.SizeKB)
    End Function
End Class

Public Class Login
    Public Name As String
    Public Password As String
    Public Enabled As Boolean = True
    Public DefaultDatabase As String = "master"
    Public Language As String = "us_english"
    Public Created As Date = Now
    Public ServerRoles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Permissions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
End Class

Public Class BackupRecord
    Public DatabaseName As String
    Public Device As String
    Public Name As String
    Public Started As Date
    Public Finished As Date
    Public SizeBytes As Long
    Public MediaSetId As Integer
End Class

Public Module State
    Public Instance As String
    Public Port As Integer
    ''' <summary>The instance's folder, as SQL Server lays it out: ...\MSSQL10_50.INSTANCE\MSSQL.</summary>
    Public InstanceRoot As String
    Public Databases As New Dictionary(Of String, Database)(StringComparer.OrdinalIgnoreCase)
    Public Logins As New Dictionary(Of String, Login)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Configuration option to its configured and its running value.</summary>
    Public Config As New Dictionary(Of String, Integer())(StringComparer.OrdinalIgnoreCase) From {
        {"remote access", {1, 1}}, {"show advanced options", {0, 0}}}
    Public Backups As New List(Of BackupRecord)
    Public ReadOnly Lock As New Object

    Public Sub Init(instanceName As String, saPassword As String)
        Instance = instanceName
        InstanceRoot = IO.Path.Combine(IO.Path.GetTempPath(), "Microsoft SQL Server") & "\MSSQL10_50." & instanceName & "\MSSQL"
        For Each folder In {"DATA", "Backup"}
            Directory.CreateDirectory(LocalPath(InstanceRoot & "\" & folder))
        Next
        For Each name In {"master", "tempdb", "model", "msdb"}
            Dim dataName = If(name = "tempdb", "tempdb", name & If(name = "msdb", "data", ""))
            Dim logName = If(name = "master", "mastlog", If(name = "model", "modellog", If(name = "msdb", "msdblog", "templog")))
            Dim db As New Database With {.Name = name, .Id = Databases.Count + 1, .RecoveryModel = If(name = "master" OrElse name = "tempdb", "SIMPLE", "FULL")}
            db.Files.Add(New DbFile With {.LogicalName = If(name = "master", "master", dataName), .Path = InstanceRoot & "\DATA\" & dataName & ".mdf", .SizeKB = 4096})
            db.Files.Add(New DbFile With {.LogicalName = logName, .Path = InstanceRoot & "\DATA\" & logName & ".ldf", .SizeKB = 1024, .IsLog = True})
            Databases.Add(name, db)
        Next
        Dim sa As New Login With {.Name = "sa", .Password = saPassword}
        sa.ServerRoles.Add("sysadmin")
        Logins.Add("sa", sa)
    End Sub

    ''' <summary>A path as SQL Server gets it, with backslashes, made usable on this machine.</summary>
    Public Function LocalPath(path As String) As String
        Return path.Replace("\", "/")
    End Function
End Module
