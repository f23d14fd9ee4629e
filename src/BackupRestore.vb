' Shows space and status figures for the Brivator database, runs a full backup to disk, lists
' earlier backups from msdb and changes the password of a dedicated backup login. All handlers
' share one command, adapter, reader and connection field; each sets the command's text and
' connection again before running it and closes the reader before the next command. The backup and
' password handlers connect as sa, look for a BrivatorBackup login in syslogins and create it when
' it is missing. The backup list instead connects as that login, so it works only once the login
' exists with the password typed or the default one.
Imports System.Data.SqlClient

Public Class BackupRestore

    Dim sConstring
    Dim sUserok
    Dim sConn As SqlConnection
    Dim sCommand As New SqlCommand
    Dim sAdapter As New SqlDataAdapter
    Dim sData As SqlDataReader
    ''' <summary>
    ''' Field initializers run when the form is constructed, so server and database are read from
    ''' the ini file once and later ini edits take effect only on a new form instance.
    ''' </summary>
    Dim sServer = modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "server", "")
    Dim sDatabase = modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "database", "")
    ''' <summary>
    ''' Stays Nothing until a backup runs with a non-empty location, then keeps the last non-empty
    ''' location for later clicks.
    ''' </summary>
    Dim sBackupPath

    ''' <summary>
    ''' Runs the Dbstatus resource query over an sa connection and copies the figures of the row
    ''' named Brivator into the labels, showing a waiting label while it runs.
    ''' </summary>
    Private Sub Databasestats()

        lwachten.Visible = True
        ' Refresh and DoEvents paint the waiting label before the query blocks the UI thread.
        Me.Refresh()
        Application.DoEvents()

        Try
            Me.Refresh()
            sConstring = "Server=" & sServer & ";User ID=sa;Password=YOUR_SA_PASSWORD;Trusted_Connection=False;"
            sConn = New SqlConnection(sConstring)
            sConn.Open()

            sCommand.CommandText = My.Resources.Dbstatus
            sCommand.Connection = sConn
            sAdapter.SelectCommand = sCommand
            sData = sCommand.ExecuteReader
            While sData.Read
                ' Only the Brivator row is shown. The column names read below must match those
                ' returned by the Dbstatus resource query.
                If sData.Item("Dbname").ToString = "Brivator" Then
                    ldatabase.Text = sData.Item("Dbname")
                    lstatus.Text = sData.Item("Dbstatus")
                    lherstel.Text = sData.Item("Recovery_model")
                    ldbsize.Text = sData.Item("Dbsize")
                    lbestandomvang.Text = sData.Item("file_size_mb")
                    lingebruik.Text = sData.Item("space_used_mb")
                    lvrij.Text = sData.Item("free_space_mb")
                    llogomvang.Text = sData.Item("log_file_size_mb")
                    lloggebruik.Text = sData.Item("log_space_used_mb")
                    llogvrij.Text = sData.Item("log_free_space_mb")
                    ldbvrij.Text = sData.Item("db_freespace")
                    Me.Refresh()
                    Application.DoEvents()
                End If
            End While
            sData.Close()

        Catch ex As Exception
            MsgBox("Fout bij opvragen statistieken: " & ex.Message)
        End Try

        ' Placed after the Try block so the waiting label is hidden even when the query failed.
        lwachten.Visible = False
        Me.Refresh()
        Application.DoEvents()
        sConn.Close()
    End Sub
    Private Sub BtnBackup_Click(sender As Object, e As EventArgs) Handles BtnBackup.Click
        ' The button is disabled and relabelled so a second click cannot start another backup
        ' while this one blocks the form.
        BtnBackup.Enabled = False
        BtnBackup.Text = "Backup is bezig ...."
        Me.Refresh()
        Application.DoEvents()
        ' An empty location box leaves sBackupPath as it was, so the previous location or Nothing
        ' is used.
        If backuplocatie.Text <> "" Then
            sBackupPath = backuplocatie.Text
        End If

        Try
            ' Connection Timeout and CommandTimeout are both 1200 seconds so that large backups
            ' are not cut off.
            sConstring = "Server=" & sServer & ";User ID=Sa;Password=YOUR_SA_PASSWORD;Trusted_Connection=False;Connection Timeout=1200"
            sConn = New SqlConnection(sConstring)
            sConn.Open()

            sCommand.CommandText = "select * from master.dbo.syslogins; "
            sCommand.Connection = sConn
            sCommand.CommandTimeout = 1200
            sAdapter.SelectCommand = sCommand
            sData = sCommand.ExecuteReader
            ' Reset before the scan; names are uppercased so the login is found whatever its case.
            sUserok = False
            While sData.Read
                If sData.Item("name").ToString.ToUpper = "BRIVATORBACKUP" Then
                    sUserok = True
                End If
            End While
            sData.Close()

            If sUserok = False Then
                ' Creates the login and maps it into Brivator with only the db_backupoperator role,
                ' which is enough to run BACKUP DATABASE.
                sCommand.CommandText = "Use [Master];
CREATE LOGIN [BrivatorBackup] WITH PASSWORD=N'YOUR_BACKUP_PASSWORD', DEFAULT_DATABASE=[Brivator], DEFAULT_LANGUAGE=[Nederlands], CHECK_EXPIRATION=OFF;
ALTER LOGIN [BrivatorBackup] ENABLE;
USE [Brivator];
CREATE USER [BrivatorBackup] FOR LOGIN [BrivatorBackup] WITH DEFAULT_SCHEMA=[dbo];
EXEC sp_addrolemember @rolename = N'db_backupoperator', @membername = N'BrivatorBackup';"

                sCommand.Connection = sConn
                sCommand.CommandTimeout = 1200
                sAdapter.SelectCommand = sCommand
                ' ExecuteReader runs the batch and the reader is closed at once, because the
                ' connection cannot run the next command while a reader is still open.
                sData = sCommand.ExecuteReader
                sData.Close()
            End If

            ' The path is joined directly to Brivator.bak, so it needs a trailing separator:
            ' D:\Backup\ gives D:\Backup\Brivator.bak. Closing brackets and quotes are doubled so
            ' the values stay inside the bracketed name and the N'' string. NOINIT appends a new
            ' backup set to an existing file instead of overwriting it.
            sCommand.CommandText = "BACKUP DATABASE [" & Replace(CStr(sDatabase), "]", "]]") & "] TO  DISK = N'" & Replace(CStr(sBackupPath), "'", "''") & "Brivator.bak' WITH NOFORMAT, NOINIT,  NAME = N'Brivator-Full Database Backup', SKIP, NOREWIND, NOUNLOAD,  STATS = 10"

            sCommand.Connection = sConn
            sCommand.CommandTimeout = 1200
            sAdapter.SelectCommand = sCommand
            sData = sCommand.ExecuteReader
            sData.Close()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Runs after the Try block, so the connection is closed and the button re-enabled even
        ' after an error message.
        sConn.Close()
        BtnBackup.Text = "Maak Nieuwe Backup"
        BtnBackup.Enabled = True
        Me.Refresh()
        Application.DoEvents()

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            Dim sBackupPass
            ' An empty box falls back to the same password the login is created with, so the list
            ' works before any password change.
            If tBackupPassword.Text = "" Then
                sBackupPass = "YOUR_BACKUP_PASSWORD"
            Else
                sBackupPass = tBackupPassword.Text
            End If

            sConstring = "Server=" & sServer & ";User ID=BrivatorBackup;Password=" & sBackupPass & ";Trusted_Connection=False;Connection Timeout=1200"

            ' The connection is not opened here; SqlDataAdapter.Fill opens it and closes it again
            ' itself.
            sConn = New SqlConnection(sConstring)

            Dim sDatatab As New DataTable
            Dim sOverviewCommand As New SqlCommand
            sOverviewCommand.Connection = sConn
            ' backup_size is in bytes, so dividing twice by 1024 gives MB, e.g. 52428800 bytes
            ' gives 50; rows come newest first.
            sOverviewCommand.CommandText = "SELECT          physical_device_name AS Backupbestand,backup_start_date as Startdatum, backup_finish_date as Eindedatum, round(backup_size/1024/1024,2) AS BackupOmvang FROM msdb.dbo.backupset b JOIN msdb.dbo.backupmediafamily m ON b.media_set_id = m.media_set_id WHERE database_name = 'Brivator'ORDER BY backup_finish_date DESC"

            Dim sOverviewAdapter As New SqlDataAdapter(sOverviewCommand)
            sOverviewAdapter.Fill(sDatatab)
            GridBackups.DataSource = sDatatab

            ' Columns are picked by position, which follows the select list: file path 500 wide,
            ' start, end and size 100 each.
            Dim col As DataGridViewColumn = GridBackups.Columns(0)
            col.Width = 500

            Dim col1 As DataGridViewColumn = GridBackups.Columns(1)
            col1.Width = 100

            Dim col2 As DataGridViewColumn = GridBackups.Columns(2)
            col2.Width = 100

            Dim col3 As DataGridViewColumn = GridBackups.Columns(3)
            col3.Width = 100

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' A password is required here, because the typed text becomes the login's new password.
        If tBackupPassword.Text = "" Then
            MsgBox("Er moet een wachtwoord worden ingevuld!")
            Exit Sub
        End If

        Try
            sConstring = "Server=" & sServer & ";User ID=Sa;Password=YOUR_SA_PASSWORD;Trusted_Connection=False;Connection Timeout=1200"
            sConn = New SqlConnection(sConstring)
            sConn.Open()

            sCommand.CommandText = "select * from master.dbo.syslogins; "
            sCommand.Connection = sConn
            sCommand.CommandTimeout = 1200
            sAdapter.SelectCommand = sCommand
            sData = sCommand.ExecuteReader
            sUserok = False
            While sData.Read
                If sData.Item("name").ToString.ToUpper = "BRIVATORBACKUP" Then
                    sUserok = True
                End If
            End While
            sData.Close()

            If sUserok = False Then
                sCommand.CommandText = "Use [Master];
CREATE LOGIN [BrivatorBackup] WITH PASSWORD=N'YOUR_BACKUP_PASSWORD', DEFAULT_DATABASE=[Brivator], DEFAULT_LANGUAGE=[Nederlands], CHECK_EXPIRATION=OFF;
ALTER LOGIN [BrivatorBackup] ENABLE;
USE [Brivator];
CREATE USER [BrivatorBackup] FOR LOGIN [BrivatorBackup] WITH DEFAULT_SCHEMA=[dbo];
EXEC sp_addrolemember @rolename = N'db_backupoperator', @membername = N'BrivatorBackup';"

                sCommand.Connection = sConn
                sCommand.CommandTimeout = 1200
                sAdapter.SelectCommand = sCommand
                sData = sCommand.ExecuteReader
                sData.Close()
            End If

            ' The connection is closed and a new sa connection opened before the ALTER LOGIN, so
            ' that statement runs on a connection fresh from the creation batch.
            sConn.Close()
            sConstring = "Server=" & sServer & ";User ID=Sa;Password=YOUR_SA_PASSWORD;Trusted_Connection=False;Connection Timeout=1200"
            sConn = New SqlConnection(sConstring)
            sConn.Open()

            ' Single quotes are doubled so the password stays inside the string literal, e.g. it's
            ' becomes it''s.
            sCommand.CommandText = "alter login [BrivatorBackup] WITH password='" & Replace(tBackupPassword.Text, "'", "''") & "'"
            sCommand.Connection = sConn
            sCommand.CommandTimeout = 1200
            sAdapter.SelectCommand = sCommand
            sData = sCommand.ExecuteReader
            sData.Close()

            MsgBox("Wachtwoord succesvol aangepast")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        sConn.Close()

    End Sub

    Private Sub Statistieken_Click(sender As Object, e As EventArgs) Handles Statistieken.Click
        ' Statistics are fetched only when this button is clicked, not when the form opens.
        Databasestats()
    End Sub
End Class
