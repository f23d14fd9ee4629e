Imports System.Data.SqlClient
Imports ObtaRia

Public Class BackupPanelTests
    Private Shared ReadOnly Host As String = Environment.MachineName

    ''' <summary>Generates the database through the SQL panel, then builds the window anew with the backup tab shown.</summary>
    Private Shared Function WindowOnGeneratedDatabase() As BackupRestore
        ' The selection handler is called directly so the server is checked before Bgendb is
        ' clicked, the same order GenereerDatabaseThenGatewayThenCheckOnStart uses; that click
        ' creates the Brivator database the backup tab then works on.
        Dim sql = NewMainWindow(Host, "").SqlControl1
        sql.CBSQLservers_SelectedIndexChanged(Nothing, EventArgs.Empty)
        sql.Bgendb.PerformClick()
        Return BackupTab()
    End Function

    Private Shared Function BackupTab() As BackupRestore
        ' NewMainWindow drops the earlier window, so the backup panel returned here is a fresh one
        ' built on an ini naming the Brivator database, with "False" as the brivator server flag.
        Dim main = NewMainWindow(Host, "Brivator", "False")
        main.TabControl1.SelectedTab = main.TabBackup
        Return main.BackupRestore1
    End Function

    ''' <summary>
    ''' Gives the texts of the message boxes Button1 opens, joined by "|"; an empty string means the
    ''' overview opened without any box.
    ''' </summary>
    Private Shared Function Overview(panel As BackupRestore, password As String) As String
        panel.tBackupPassword.Text = password
        Return Shown(Sub() panel.Button1.PerformClick())
    End Function

    <Fact>
    Public Sub StatisticsBackupsOverviewAndPassword()
        Using New SqlServerStandIn()
            Dim panel = WindowOnGeneratedDatabase()
            panel.Statistieken.PerformClick()
            ' Used plus free must add up to the file size of 9.77 to two decimals for both data
            ' and log; the free percentage is only held between 1 and 99 because the used amount
            ' grows with what has been done in the database.
            Assert.Equal("Brivator|ONLINE|FULL|19.53|9.77", String.Join("|", panel.ldatabase.Text, panel.lstatus.Text, panel.lherstel.Text, panel.ldbsize.Text, panel.lbestandomvang.Text))
            Assert.Equal(9.77, CDbl(panel.lingebruik.Text) + CDbl(panel.lvrij.Text), 2)
            Assert.Equal(9.77, CDbl(panel.lloggebruik.Text) + CDbl(panel.llogvrij.Text), 2)
            Assert.InRange(CDbl(panel.ldbvrij.Text), 1, 99)

            ' A new folder for each run, so no older Brivator.bak can change the length measured
            ' below.
            Dim folder = Path.Combine(Path.GetTempPath(), "obtaria-backup-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            ' The trailing slash is needed because the panel puts the file name straight after
            ' this text, as the grid's path folder & "/Brivator.bak" shows.
            panel.backuplocatie.Text = folder & "/"
            panel.BtnBackup.PerformClick()
            Dim once = New FileInfo(Path.Combine(folder, "Brivator.bak")).Length
            panel.BtnBackup.PerformClick()
            ' A second backup to the same file doubles its length, so backups are added to the
            ' file rather than replacing it.
            Assert.Equal(2 * once, New FileInfo(Path.Combine(folder, "Brivator.bak")).Length)

            panel.tBackupPassword.Text = ""
            ' Button2 refuses an empty password with a message box; a filled one is accepted and
            ' confirmed.
            Assert.Equal("Er moet een wachtwoord worden ingevuld!", Shown(Sub() panel.Button2.PerformClick()))
            panel.tBackupPassword.Text = "Nieuw1!"
            Assert.Equal("Wachtwoord succesvol aangepast", Shown(Sub() panel.Button2.PerformClick()))

            ' The password just set opens the overview with no message box.
            Assert.Equal("", Overview(panel, "Nieuw1!"))
            Dim grid = CType(panel.GridBackups.DataSource, DataTable)
            Assert.Equal({"Backupbestand", "Startdatum", "Eindedatum", "BackupOmvang"}, grid.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
            Assert.Equal(2, grid.Rows.Count)
            Assert.Equal(folder & "/Brivator.bak", grid.Rows(0)("Backupbestand"))
            ' The newest backup comes first: the first row's end date is never earlier than the
            ' second's.
            Assert.True(CDate(grid.Rows(0)("Eindedatum")) >= CDate(grid.Rows(1)("Eindedatum")))
            ' The size is shown in MB to two decimals; for example once = 1048576 bytes gives
            ' 1048576 / 1024 / 1024 = 1.00.
            Assert.Equal(Math.Round(once / 1024 / 1024, 2), CDbl(grid.Rows(0)("BackupOmvang")), 2)

            ' Any other password is now refused for the BrivatorBackup login.
            Assert.Contains("Login failed for user 'BrivatorBackup'.", Overview(panel, "YOUR_BACKUP_LOGIN_PASSWORD"))
        End Using
    End Sub

    <Fact>
    Public Sub BackupMakesTheMissingLoginAndUsesTheDefaultFolder()
        Using New SqlServerStandIn()
            ' The database is made with a bare CREATE DATABASE, outside the SQL panel, so nothing
            ' else the panel would set up exists before the backup.
            Using c As New SqlConnection("Server=" & Host & ";User ID=sa;Password=YOUR_SA_PASSWORD")
                c.Open()
                Dim command As New SqlCommand("CREATE DATABASE [Brivator]", c)
                command.ExecuteNonQuery()
            End Using
            Dim panel = BackupTab()
            ' With backuplocatie left empty, the file lands in the instance's Backup folder under
            ' the temp path.
            panel.BtnBackup.PerformClick()
            Assert.True(File.Exists(Path.Combine(Path.GetTempPath(), "Microsoft SQL Server", "MSSQL10_50.MSSQLSERVER", "MSSQL", "Backup", "Brivator.bak")))
            Assert.Equal("", Overview(panel, ""))
            ' The grid keeps the backslash path as the server reports it, while File.Exists above
            ' used slashes, matching how the server's LocalPath maps backslashes to slashes.
            Assert.EndsWith("\MSSQL10_50.MSSQLSERVER\MSSQL\Backup\Brivator.bak", CStr(CType(panel.GridBackups.DataSource, DataTable).Rows(0)(0)))
        End Using
    End Sub

    <Fact>
    Public Sub EmptyPasswordIsRefusedAndARefusedLoginIsShown()
        ' The server's sa password differs from the one the panel connects with, so the panel's sa
        ' login fails.
        Using New SqlServerStandIn("Geheim1!")
            Dim panel = BackupTab()
            panel.tBackupPassword.Text = ""
            Assert.Equal("Er moet een wachtwoord worden ingevuld!", Shown(Sub() panel.Button2.PerformClick()))
            Assert.Contains("Login failed for user 'Sa'.", Shown(Sub() panel.BtnBackup.PerformClick()))
            ' After the failed backup the button is enabled again and has its normal text back.
            Assert.True(panel.BtnBackup.Enabled)
            Assert.Equal("Maak Nieuwe Backup", panel.BtnBackup.Text)
            panel.tBackupPassword.Text = "Nieuw1!"
            ' Changing the password also needs the sa connection, so a filled password fails the
            ' same way.
            Assert.Contains("Login failed for user 'Sa'.", Shown(Sub() panel.Button2.PerformClick()))
        End Using
    End Sub
End Class
