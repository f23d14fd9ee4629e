Imports ObtaRia

Public Class InstallTests
    Private Shared ReadOnly Host As String = Environment.MachineName
    Private Shared ReadOnly Folder As String = Application.StartupPath

    ''' <summary>Searches, chooses Installeer MS SQL and pumps messages until the install has run; gives the message boxes shown.</summary>
    Private Shared Function Install(sql As SqlControl) As String
        Return Shown(Sub()
                         sql.Bzoekdb_Click(Nothing, EventArgs.Empty)
                         sql.CBSQLservers.SelectedItem = "Installeer MS SQL"
                         Dim until = Now.AddSeconds(60)
                         While sql.Lsqlstatus.Visible AndAlso Now < until
                             Application.DoEvents()
                             Threading.Thread.Sleep(20)
                         End While
                     End Sub)
    End Function

    ''' <summary>Removes what an earlier install left: the packages, what they extracted, and the running SQLEXPRESS instance.</summary>
    Private Shared Sub Clean()
        For Each file In {"sqlexpr_x64_enu.exe", "sqlexpr_x86_enu.exe", "sqlexpr/setup.exe", "sqlexpr/SqlServer.exe"}
            IO.File.Delete(Path.Combine(Folder, file))
        Next
        Dim instance = Path.Combine(Path.GetTempPath(), "Microsoft SQL Server", "Instances", "SQLEXPRESS")
        If IO.File.Exists(instance) Then
            Try
                Process.GetProcessById(CInt(IO.File.ReadAllText(instance).Split(" "c)(1))).Kill()
            Catch ex As ArgumentException
            End Try
            IO.File.Delete(instance)
        End If
    End Sub

    <Fact>
    Public Sub InstallsSqlExpressThenSetupRefusesTheSecondInstall()
        Using New SqlServerStandIn()
            Clean()
            Try
                Dim sql = NewMainWindow("", "").SqlControl1
                Assert.Equal("", Install(sql))
                Assert.True(IO.File.Exists(Path.Combine(Folder, "sqlexpr_x64_enu.exe")))
                Assert.False(IO.File.Exists(Path.Combine(Folder, "sqlexpr_x86_enu.exe")))
                Assert.Equal(100, sql.ProgressBarDownload.Value)
                Assert.Contains(Host & "\SQLEXPRESS", sql.CBSQLservers.Items.Cast(Of String))
                sql.TSQLResult.Text = ""
                sql.CBSQLservers.SelectedItem = Host & "\SQLEXPRESS"
                Assert.Equal("Verbinding met standaard gegevens|Server versie: 10.50.1600|Geen database gevonden|", sql.TSQLResult.Text.Split({vbCrLf}, StringSplitOptions.None).Take(3).Aggregate("", Function(a, l) a & l & "|"))

                ' The package is there now: no download, and setup refuses the instance that runs already.
                Dim package = New FileInfo(Path.Combine(Folder, "sqlexpr_x64_enu.exe")).LastWriteTimeUtc
                ' Setup exits with SQL Server setup's code for an instance name in use; Linux passes its low byte on.
                Dim code = CStr(&H84B40003 And &HFF)
                sql = NewMainWindow("", "").SqlControl1
                Assert.Equal("Fout (" & code & ") in SQL installatie. Neem contact op met de Helpdesk", Install(sql))
                Assert.Equal(package, New FileInfo(Path.Combine(Folder, "sqlexpr_x64_enu.exe")).LastWriteTimeUtc)
                Assert.Equal(code, modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "installerror", ""))
            Finally
                Clean()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ThirtyTwoBitSystemGetsTheX86PackageInTheProgramFolder()
        Using New SqlServerStandIn()
            Clean()
            ' Started from another folder: the package still goes beside the program.
            Environment.CurrentDirectory = Path.GetTempPath()
            Try
                Dim sql = NewMainWindow("", "").SqlControl1
                modINI.writeIni(FHelpdeskTool.IniFile, "os", "64bit", "False")
                Assert.Equal("", Install(sql))
                Assert.True(IO.File.Exists(Path.Combine(Folder, "sqlexpr_x86_enu.exe")))
                Assert.False(IO.File.Exists(Path.Combine(Folder, "sqlexpr_x64_enu.exe")))
            Finally
                Environment.CurrentDirectory = Folder
                Clean()
            End Try
        End Using
    End Sub
End Class
