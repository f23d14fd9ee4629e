Imports System.Data.SqlClient
Imports ObtaRia

''' <summary>
''' Starts the SQL Server stand-in (the default instance) for one test and stops it again.
''' </summary>
Public Class SqlServerStandIn
    Implements IDisposable
    ''' <summary>
    ''' The server process for one test; it is started in the constructor and killed in Dispose.
    ''' </summary>
    Private ReadOnly server As Process

    Public Sub New(Optional saPassword As String = "YOUR_SA_PASSWORD")
        ' Pooled connections to an earlier server process would otherwise be reused against the
        ' new one.
        SqlConnection.ClearAllPools()
        server = Process.Start(New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.exe"), "MSSQLSERVER " & saPassword) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Blocks until the server writes its first line, so the test does not connect before the
        ' server is listening.
        server.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill, then wait for the exit before clearing the pools, so the next test's server does
        ' not start while this one still runs.
        server.Kill()
        server.WaitForExit()
        SqlConnection.ClearAllPools()
    End Sub
End Class

Public Module Helpers
    ''' <summary>Writes the ini as given and builds the main window anew, as the program does, and shows it.</summary>
    Public Function NewMainWindow(server As String, database As String, Optional brivatorServer As String = "True") As FHelpdeskTool
        ' Clearing the default instance makes My.Forms build a new window on the next access,
        ' which then reads the ini written below.
        ObtaRia.My.MyProject.Forms.FHelpdeskTool = Nothing
        modINI.writeIni(FHelpdeskTool.IniFile, "sql", "server", server)
        modINI.writeIni(FHelpdeskTool.IniFile, "sql", "database", database)
        ' A new data folder each time, so one window's database files never meet another's.
        modINI.writeIni(FHelpdeskTool.IniFile, "sql", "brivatordata", Path.Combine(Path.GetTempPath(), "obtaria-" & Guid.NewGuid().ToString("N")) & "/")
        modINI.writeIni(FHelpdeskTool.IniFile, "brivator", "server", brivatorServer)
        ' Windows are built as 64-bit; the 32-bit install test rewrites this after the window
        ' exists.
        modINI.writeIni(FHelpdeskTool.IniFile, "os", "64bit", "True")
        Dim main = ObtaRia.My.MyProject.Forms.FHelpdeskTool
        main.Show()
        Return main
    End Function
End Module

Public Module MessageBoxes
    ''' <summary>Runs the action, closing each message box it opens; gives the texts those boxes held.</summary>
    Public Function Shown(action As Action) As String
        Dim texts As New List(Of String)
        ' A Windows Forms timer: its ticks still fire while a modal message box pumps messages,
        ' and closing the box lets the action go on.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' Boxes are found by their runtime type name; ToList takes a
                                   ' copy first because closing a box changes OpenForms.
                                   For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                       ' The text is read by reflection from the box's non-public
                                       ' string fields, skipping empty ones.
                                       texts.AddRange(box.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(box))).Where(Function(t) t <> ""))
                                       box.Close()
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        Return String.Join("|", texts)
    End Function
End Module
