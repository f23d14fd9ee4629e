Imports Microsoft.Win32
Imports System.Data.SqlClient
''' <summary>
''' Window that finds SQL Server instances, tests logins, lists databases, and can download, unpack
''' and install a local server and then create the default database, logins, view and network
''' settings; results are appended line by line to TSQLResult, and shared settings are read from and
''' written to the INI file named by FHelpdeskTool.
''' </summary>
Public Class SqlControl
    ''' <summary>
    ''' Set True only by CheckUsers when the expected login exists on the server; CheckSQL resets it
    ''' to False at the start of each check and shows AFB_OK only when it ends True.
    ''' </summary>
    Public sqlok As Boolean = False
    Public dbfound As Boolean = False
    ''' <summary>
    ''' Text of an extra entry in the server list; choosing it in CBSQLservers starts the download
    ''' and install path instead of a connection test, so it must not equal a real server name.
    ''' </summary>
    Private Const sInstallSQL As String = "Installeer MS SQL"
    ''' <summary>
    ''' Base location that StartDownload joins with one of the two file names below; the same file
    ''' name is used for the local copy in the startup folder, which is how Checkinstall recognises
    ''' a finished download.
    ''' </summary>
    Private Downloadlink = "http://downloads.example/download/"
    Private Downloadfile32 = "sqlexpr_x86_enu.exe"
    Private Downloadfile64 = "sqlexpr_x64_enu.exe"
    ''' <summary>
    ''' Full local path of the installer package; Checkinstall sets it before StartDownload uses it
    ''' as the download target, and client_DownloadCompleted deletes it after a failed download.
    ''' </summary>
    Private sLocalfile As String
    Public Sub New()
        ' Reads the saved server and database before the form loads. CheckSQL runs only when both
        ' are set, and because CheckSQL clears the database box and refills it from the INI, the
        ' database value here only acts as a gate.
        Try
            InitializeComponent()
            TSQLResult.Text = ""
            CBSQLservers.Text = modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "server", "")
            CBSQLcatalogs.Text = modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "database", "")
            If CBSQLservers.Text <> "" And CBSQLcatalogs.Text <> "" Then
                CheckSQL()
            End If
        Catch ex As Exception
            ' Any failure while initialising components or checking the server ends here in a
            ' message box, so the control is still created.
            MsgBox("Fout bij inti SQLControl" & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Repeats the constructor's reading and check on every Load, so a saved server is tested again
    ''' when the form is shown. The wait cursor and repaint come first because CheckSQL blocks the
    ''' UI thread while it connects.
    ''' </summary>
    Private Sub SqlControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Cursor.Current = Cursors.WaitCursor
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
        TSQLResult.Text = ""
        CBSQLservers.Text = modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "server", "")
        CBSQLcatalogs.Text = modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "database", "")
        If CBSQLservers.Text <> "" And CBSQLcatalogs.Text <> "" Then
            CheckSQL()
        End If
        Cursor.Current = Cursors.Default
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Rescans the network for SQL Server instances. The combo box is emptied and disabled first so
    ''' no stale entry can be chosen while the blocking scan runs, and DoEvents lets the status text
    ''' and cursor appear before it starts.
    ''' </summary>
    Public Sub Bzoekdb_Click(sender As Object, e As EventArgs) Handles Bzoekdb.Click
        FHelpdeskTool.LStatusbalk.Text = "Zoeken SQL servers"
        CBSQLservers.Items.Clear()
        CBSQLservers.Text = ""
        CBSQLservers.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
        GetServerList(CBSQLservers)
        CBSQLservers.Enabled = True
        FHelpdeskTool.LStatusbalk.Text = ""
        Cursor.Current = Cursors.Default
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Fills the given combo box with one entry per discovered instance, as the server name alone
    ''' or as "server\instance" when an instance name is reported; for example, ServerName PC01 with
    ''' InstanceName SQLEXPRESS gives "PC01\SQLEXPRESS".
    ''' </summary>
    Public Shared Sub GetServerList(ByVal cmbServers As ComboBox)
        Dim sName As String = String.Empty
        Dim serverEnum As Sql.SqlDataSourceEnumerator
        ' The shared enumerator returns a DataTable with ServerName and InstanceName columns, and
        ' GetDataSources blocks until its network scan is done.
        serverEnum = Sql.SqlDataSourceEnumerator.Instance
        Dim dt As DataTable = serverEnum.GetDataSources()
        For Each row As DataRow In dt.Rows
            sName = String.Empty
            sName = row("ServerName")
            ' An empty InstanceName means the default instance, which is addressed by the server
            ' name alone.
            If row("InstanceName").ToString().Length > 0 Then
                sName &= "\" & row("InstanceName")
            End If
            cmbServers.Items.Add(sName)
        Next
        Try
            ' Preselects the first entry starting with this machine's name. FindString returns -1
            ' when none matches, which clears the selection. Setting the index raises
            ' SelectedIndexChanged, so a match immediately triggers CheckSQL against it.
            cmbServers.SelectedIndex = cmbServers.FindString(System.Environment.MachineName)
        Catch
        End Try
        ' The install entry is offered only when the INI marks this machine as the server, and it
        ' is added last, after the preselection above.
        If modINI.ReadIni(FHelpdeskTool.IniFile, "brivator", "server", "") = "True" Then
            cmbServers.Items.Add(sInstallSQL)
        End If
    End Sub
    Public Sub CBSQLservers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBSQLservers.SelectedIndexChanged
        ' The login fields are locked on every selection change; CheckSQL unlocks them again only
        ' when the built-in sa login fails.
        TSQLuser.Enabled = False
        TSQLpassword.Enabled = False
        LSQLuser.Enabled = False
        lSQLpassword.Enabled = False
        ' The install entry bypasses the connection test. The status label and progress bar are
        ' shown first so Checkinstall and the download events have something to update.
        If CBSQLservers.Text = sInstallSQL Then
            Lsqlstatus.Enabled = True
            Lsqlstatus.Visible = True
            ProgressBarDownload.Visible = True
            Me.Refresh()
            Checkinstall()
            System.Windows.Forms.Application.DoEvents()
        Else
            CheckSQL()
        End If
    End Sub
    ''' <summary>
    ''' Decides between unpacking and downloading. If the package for the right architecture is
    ''' already in the startup folder it is unpacked at once; otherwise StartDownload fetches it,
    ''' and client_DownloadCompleted calls this method again, which then finds the file and takes
    ''' the unpack branch.
    ''' </summary>
    Private Sub Checkinstall()
        Cursor.Current = Cursors.WaitCursor
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
        ' Late-bound Windows Installer COM object. Its Version is compared with "4.5", and a lower
        ' value ends the whole program with End before any download starts.
        Dim oWI = CreateObject("windowsinstaller.installer")
        If oWI.Version < "4.5" Then
            MsgBox("Er is een nieuwere versie van windows installer nodig. http://www.microsoft.com/en-us/download/details.aspx?id=8483 ")
            End
        End If
        ' The INI value is converted to Boolean, so it has to read True or False. True selects the
        ' 64-bit package name and False the 32-bit one.
        If modINI.ReadIni(FHelpdeskTool.IniFile, "os", "64bit", "") Then
            sLocalfile = Application.StartupPath + "\" + Downloadfile64
        Else
            sLocalfile = Application.StartupPath + "\" + Downloadfile32
        End If
        If System.IO.File.Exists(sLocalfile) Then
            Lsqlstatus.Text = "Download gelukt"
            System.Windows.Forms.Application.DoEvents()
            ExtractsqlFiles(sLocalfile)
        Else
            StartDownload()
        End If
        Cursor.Current = Cursors.Default
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Runs the downloaded package with no arguments and waits for it to finish. Exit code 0 moves
    ''' on to installsql; any other code is shown, stored in the INI under sql/unziperror, and the
    ''' application is asked to exit. The server and database boxes are disabled while this runs.
    ''' </summary>
    Public Sub ExtractsqlFiles(ByVal sFile)
        CBSQLservers.Enabled = False
        CBSQLcatalogs.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
        Lsqlstatus.Text = "Uitpakken SQL Installatie"
        ProgressBarDownload.Visible = False
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
        Dim p As New Process
        p.StartInfo.FileName = (sFile)
        p.StartInfo.Arguments = ""
        ' UseShellExecute must be False for output redirection. The whole output is read to the
        ' console before WaitForExit so the child cannot block on a full output pipe while this
        ' thread waits for it.
        p.StartInfo.UseShellExecute = False
        p.StartInfo.RedirectStandardOutput = True
        p.Start()
        Console.WriteLine(p.StandardOutput.ReadToEnd)
        p.WaitForExit()
        If p.ExitCode <> 0 Then
            MsgBox("Fout bij uitpakken van SQL Server bestanden: (" & p.ExitCode & ")")
            modINI.writeIni(FHelpdeskTool.IniFile, "sql", "unziperror", p.ExitCode)
            Application.Exit()
        Else
            installsql()
        End If
    End Sub
    ''' <summary>
    ''' Copies the string into a new SecureString one character at a time; an empty string gives an
    ''' empty SecureString. The return type is Object because no As clause is given.
    ''' </summary>
    Public Function ConvertToSecureString(str As String)
        Dim secure As New Security.SecureString
        For Each c In str.ToCharArray
            secure.AppendChar(c)
        Next
        Return secure
    End Function
    ''' <summary>
    ''' Runs setup.exe from the unpacked sqlexpr folder under the startup path, passing an sa
    ''' password, a configuration file and license acceptance. On success it hides the install
    ''' widgets and rescans servers so the new instance appears in the list.
    ''' </summary>
    Public Sub installsql()
        Cursor.Current = Cursors.WaitCursor
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
        Lsqlstatus.Text = "Installeren SQL"
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
        Try
            Dim p As New Process
            p.StartInfo.FileName = "setup.exe"
            ' The doubled quotes inside the VB literal produce one quoted value on the command
            ' line; the relative ConfigurationFile.ini path resolves against the WorkingDirectory
            ' set below.
            p.StartInfo.Arguments = "/SAPWD=""YOUR_SA_PASSWORD"" /configurationFile=.\ConfigurationFile.ini /IAcceptSQLServerLicenseTerms"
            Dim Osver As New clsWMI
            ' clsWMI supplies the operating system version. When OSVersion compares greater than
            ' "6", the process is started with the Runas verb, which asks for elevation and is
            ' honoured only because UseShellExecute is True.
            If Osver.OSVersion <= "6" Then
            Else
                p.StartInfo.Verb = "Runas"
            End If
            p.StartInfo.UseShellExecute = True
            p.StartInfo.WorkingDirectory = Application.StartupPath & "\sqlexpr"
            p.StartInfo.RedirectStandardOutput = False
            p.StartInfo.CreateNoWindow = True
            ' Start throws, for example, when the elevation prompt is declined. That case, like
            ' any other exception here, lands in the Catch below, which records "Ernstige Fout" in
            ' the INI and exits.
            p.Start()
            Application.DoEvents()
            p.WaitForExit()
            ' A nonzero setup exit code is shown and stored under sql/installerror before the
            ' application is asked to exit.
            If p.ExitCode <> 0 Then
                MsgBox("Fout (" & p.ExitCode & ") in SQL installatie. Neem contact op met de Helpdesk")
                modINI.writeIni(FHelpdeskTool.IniFile, "sql", "installerror", p.ExitCode)
                Application.Exit()
            End If
        Catch
            MsgBox("Ernstige Fout in SQL installatie. Neem contact op met de Helpdesk")
            modINI.writeIni(FHelpdeskTool.IniFile, "sql", "installerror", "Ernstige Fout")
            Application.Exit()
        End Try
        Try
            Lsqlstatus.Visible = False
            ProgressBarDownload.Visible = False
            Me.Refresh()
            System.Windows.Forms.Application.DoEvents()
            ' PerformClick reruns Bzoekdb_Click, which rebuilds the server list and may preselect
            ' the new local instance; errors here are ignored because installation has already
            ' finished.
            Bzoekdb.PerformClick()
        Catch
        End Try

    End Sub
    ''' <summary>
    ''' Starts an asynchronous download to sLocalfile and returns at once. Progress and completion
    ''' arrive through the two handlers registered here. sLocalfile must already be set;
    ''' Checkinstall does this before calling.
    ''' </summary>
    Public Sub StartDownload()
        Dim client As New Net.WebClient()
        AddHandler client.DownloadProgressChanged, AddressOf client_ProgressChanged
        AddHandler client.DownloadFileCompleted, AddressOf client_DownloadCompleted
        CBSQLservers.Enabled = False
        CBSQLcatalogs.Enabled = False
        Dim downloadfile As String
        ' Uses the same 64-bit INI switch as Checkinstall, so the remote file name matches the
        ' local name that Checkinstall looks for.
        If modINI.ReadIni(FHelpdeskTool.IniFile, "os", "64bit", "") Then
            downloadfile = Downloadlink + Downloadfile64
        Else
            downloadfile = Downloadlink + Downloadfile32
        End If

        Lsqlstatus.Text = "Download is bezig"
        client.DownloadFileAsync(New Uri(downloadfile), sLocalfile)
        Me.ProgressBarDownload.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Maps received bytes to a 0 to 100 progress value; for example, 5,242,880 of 20,971,520 bytes
    ''' gives 25. When the total is unknown or zero the quotient is unusable, so the bar is updated
    ''' only when the total is positive.
    ''' </summary>
    Private Sub client_ProgressChanged(sender As Object, e As System.Net.DownloadProgressChangedEventArgs)
        Dim bytesIn As Double = e.BytesReceived
        Dim totalBytes As Double = e.TotalBytesToReceive
        Dim percentage As Double = bytesIn / totalBytes * 100
        If totalBytes > 0 Then Me.ProgressBarDownload.Value = CInt(Math.Truncate(percentage))
        Me.ProgressBarDownload.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' On error, the partial file is deleted and the program ends with End, so a broken package is
    ''' never unpacked. On success, Checkinstall runs again, now finds the file and unpacks it.
    ''' </summary>
    Private Sub client_DownloadCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        If e.Error IsNot Nothing Then
            MessageBox.Show("Fout bij downloaden: (" & e.Error.Message & ")")
            If Not String.IsNullOrEmpty(sLocalfile) Then System.IO.File.Delete(sLocalfile)
            End
        End If

        Lsqlstatus.Text = "Download gelukt"
        Lsqlstatus.Refresh()
        System.Windows.Forms.Application.DoEvents()
        Checkinstall()
    End Sub
    ''' <summary>
    ''' Tests the selected server in two steps: first the built-in sa login with the fixed password,
    ''' then, only if that fails, the user name and password typed in the form. On success it saves
    ''' the server, lists user databases and, when the default database is present, runs CheckUsers
    ''' to decide sqlok. On a server machine it also makes sure the SQL firewall port is open.
    ''' </summary>
    Private Sub CheckSQL()
        Dim dbOK As Boolean = False
        AFB_OK.Visible = False
        AFB_Error.Visible = False
        lblgendb.Visible = False
        Bgendb.Visible = False
        tDBpath.Visible = False
        ' Every check starts from a failed state, so the UI and shared flags turn positive only
        ' when this run confirms them.
        FHelpdeskTool.SQLsettingsOK = False
        sqlok = False
        CBSQLcatalogs.Items.Clear()
        CBSQLcatalogs.Text = String.Empty
        CBSQLcatalogs.Enabled = False
        TSQLResult.Text = TSQLResult.Text & "Verbinding met standaard gegevens" & vbCrLf
        Dim connectionstring = "Server=" & CBSQLservers.Text & ";User ID=sa;Password=YOUR_SA_PASSWORD;Trusted_Connection=False"
        Dim Connection As New SqlConnection(connectionstring)
        ' Connection failures are swallowed and Connection.State is inspected instead, so any
        ' failure, including a timeout, simply leads to the second attempt.
        Try
            Connection.Open()
        Catch
        End Try
        ' The login fields are enabled only when sa fails, so the user can supply other
        ' credentials; typing in them reruns this check through the TextChanged handlers.
        If Connection.State <> ConnectionState.Open Then
            TSQLResult.Text = TSQLResult.Text & "Verbinding met opgegeven gegevens" & vbCrLf
            TSQLuser.Enabled = True
            TSQLpassword.Enabled = True
            LSQLuser.Enabled = True
            lSQLpassword.Enabled = True
            connectionstring = "Server=" & CBSQLservers.Text & ";User ID=" & TSQLuser.Text & ";Password=" & TSQLpassword.Text & ";Trusted_Connection=False"
            Connection = New SqlConnection(connectionstring)
            Try
                Connection.Open()
            Catch
            End Try

        End If
        If Connection.State <> ConnectionState.Open Then  'openen verbinding met SQL server is mislukt
            TSQLResult.Text = TSQLResult.Text & "Geen verbinding mogelijk" & vbCrLf
            sqlok = False
            AFB_Error.Visible = True
        Else
            ' The server is saved only after a successful connection, so a failing choice does not
            ' overwrite the last good value.
            modINI.writeIni(FHelpdeskTool.IniFile, "sql", "server", CBSQLservers.Text)
            TSQLResult.Text = TSQLResult.Text & "Server versie: " & Connection.ServerVersion & vbCrLf
            ' Lists all databases except the four system ones. The first column of sys.databases
            ' is the name, read below through sqlReader(0).
            Dim sqlCommand = "select * from sys.databases WHERE name NOT IN ('master', 'tempdb', 'model', 'msdb'); "
            Dim sqlAdapter As New SqlDataAdapter
            Dim sqlComm As New SqlCommand
            sqlComm.CommandText = sqlCommand
            sqlComm.Connection = Connection
            sqlAdapter.SelectCommand = sqlComm
            ' The data folder comes from the INI when already known. Otherwise it is derived from
            ' the application path: the path is upper-cased, a "\BBWIN" segment is removed and a
            ' fixed subfolder is appended, then the result is saved. For example, C:\APP\BBWIN\
            ' becomes C:\APP\ followed by the subfolder.
            If Not (modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "brivatordata", "") = "") Then
                tDBpath.Text = modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "brivatordata", "")
            Else
                tDBpath.Text = Replace(modINI.ReadIni(FHelpdeskTool.IniFile, "brivator", "brivatorpath", "").ToUpper, "\BBWIN", "") + "BrivatorSQL\Data\"
                modINI.writeIni(FHelpdeskTool.IniFile, "sql", "brivatordata", tDBpath.Text)
            End If
            Dim sqlReader As SqlDataReader = sqlComm.ExecuteReader
            ' With no user databases, the create-database label is shown; the button and path box
            ' appear only on a machine marked as server in the INI.
            If Not (sqlReader.HasRows) Then 'Geen databases gevonden
                TSQLResult.Text = TSQLResult.Text & "Geen database gevonden" & vbCrLf
                sqlok = False

                lblgendb.Visible = True
                If modINI.ReadIni(FHelpdeskTool.IniFile, "brivator", "server", "") = "True" Then
                    Bgendb.Visible = True
                    tDBpath.Visible = True
                End If
            Else
                CBSQLcatalogs.Enabled = True
                CBSQLcatalogs.Text = modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "database", "")
                ' While the rows are scanned, a case-insensitive match on the default database
                ' name selects it, saves it to the INI and calls CheckUsers. CheckUsers opens its
                ' own connection, so this reader can stay open on Connection meanwhile.
                While sqlReader.Read
                    CBSQLcatalogs.Items.Add(sqlReader(0).ToString)
                    If sqlReader(0).ToString.ToUpper = "BRIVATOR" Then 'Default Brivator database gevonden
                        TSQLResult.Text = TSQLResult.Text & "Default database gevonden" & vbCrLf
                        dbOK = True
                        FHelpdeskTool.SQLsettingsOK = True
                        CBSQLcatalogs.SelectedItem = sqlReader(0).ToString
                        modINI.writeIni(FHelpdeskTool.IniFile, "sql", "database", sqlReader(0).ToString)
                        System.Windows.Forms.Application.DoEvents()
                        CheckUsers()
                    End If
                End While
            End If
            sqlReader.Close()
            ' sqlok is True only if CheckUsers found the expected login. Otherwise the error icon
            ' is shown only when the INI explicitly says this is not the server machine, so a
            ' server without the database shows neither icon.
            If sqlok Then
                AFB_OK.Visible = True
            ElseIf modINI.ReadIni(FHelpdeskTool.IniFile, "brivator", "server", "") = "False" Then
                AFB_Error.Visible = True
            End If
        End If
        Connection.Close()
        ' Firewall work happens only on the server machine. When the port is closed, both Firewall
        ' open calls run and the port is checked again; any exception is logged as one line rather
        ' than stopping the check.
        If modINI.ReadIni(FHelpdeskTool.IniFile, "brivator", "server", "") = "True" Then
            Try
                If Firewall.IssqlportOpen Then
                    TSQLResult.Text = TSQLResult.Text & "SQL poort is open" & vbCrLf
                Else
                    TSQLResult.Text = TSQLResult.Text & "SQL poort is gesloten" & vbCrLf
                    Firewall.OpensqlPort()
                    Firewall.OpensqlPorttcp()
                    If Firewall.IssqlportOpen Then
                        TSQLResult.Text = TSQLResult.Text & "SQL poort is geopend" & vbCrLf
                    End If
                End If
            Catch ex As Exception
                TSQLResult.Text = TSQLResult.Text & "Fout bij firewall aanpassing" & vbCrLf
            End Try
            System.Windows.Forms.Application.DoEvents()
        End If

    End Sub
    ''' <summary>
    ''' Logs in with the form's credentials, falling back to sa and the fixed password when a field
    ''' is empty, and looks for the expected login name in master.dbo.syslogins; finding it sets
    ''' sqlok. It then saves the selected database and, when sqlok, the folder of its data file.
    ''' </summary>
    Private Sub CheckUsers()
        Dim sqlCommand = "select * from master.dbo.syslogins; "
        Dim sqlAdapter As New SqlDataAdapter
        Dim sqlComm As New SqlCommand
        Dim sclogin, scpassword As String
        If TSQLuser.Text = "" Then
            sclogin = "sa"
        Else
            sclogin = TSQLuser.Text
        End If
        If TSQLpassword.Text = "" Then
            scpassword = "YOUR_SA_PASSWORD"
        Else
            scpassword = TSQLpassword.Text
        End If
        Dim connectionstring As String = "Server=" & CBSQLservers.Text & ";User ID=" & sclogin & ";Password=" & scpassword & ";Trusted_Connection=False"
        Dim MyConnection As SqlConnection = New SqlConnection(connectionstring)
        MyConnection.Open()
        sqlComm.CommandText = sqlCommand
        sqlComm.Connection = MyConnection
        sqlAdapter.SelectCommand = sqlComm
        Dim sqlReader As SqlDataReader = sqlComm.ExecuteReader
        If Not sqlReader.HasRows Then
            TSQLResult.Text = TSQLResult.Text & "Geen users gevonden" & vbCrLf
            sqlok = False
        Else
            While sqlReader.Read
                If sqlReader("name").ToString.ToUpper = "BRIVATORUSER" Then 'Default user gevonden
                    TSQLResult.Text = TSQLResult.Text & "Default user gevonden" & vbCrLf
                    sqlok = True
                End If
            End While
        End If
        sqlReader.Close()
        ' Saved regardless of the login result, using the database that CheckSQL selected just
        ' before this call.
        modINI.writeIni(FHelpdeskTool.IniFile, "sql", "database", CBSQLcatalogs.Text)
        If sqlok Then
            ' The command object is reused with new text. Because each call creates a fresh
            ' SqlCommand, @name is added only once. The hard-coded data file name is then cut from
            ' the returned path, leaving its folder with a trailing backslash.
            sqlComm.CommandText = "SELECT filename FROM master.sys.sysdatabases where name = @name;"
            sqlComm.Parameters.AddWithValue("@name", CBSQLcatalogs.Text)
            sqlReader = sqlComm.ExecuteReader
            sqlReader.Read()
            modINI.writeIni(FHelpdeskTool.IniFile, "sql", "brivatordata", Replace(sqlReader("filename").ToString, "Brivator.mdf", ""))
            sqlReader.Close()
        End If
        MyConnection.Close()

    End Sub
    ''' <summary>
    ''' Connects with the form's credentials, or sa with the fixed password, and switches to the
    ''' default database. It then creates a schema-bound view joining two tables, grants SELECT on
    ''' it to one login and builds a unique clustered index on it, which turns it into an indexed
    ''' view; progress lines go to TSQLResult.
    ''' </summary>
    Public Sub GenGateway()
        Cursor.Current = Cursors.WaitCursor
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
        Dim sFilepath As String = tDBpath.Text
        Dim connectionstring As String
        Dim sqlCommand = "CREATE VIEW dbo.Voorraad WITH SCHEMABINDING " & vbCrLf &
        "AS " & vbCrLf &
        "Select " & vbCrLf &
        "AO.ArtCodeVerk AS ISBN," & vbCrLf &
        "AO.ArtOmzTechnVrd AS VrdTech, " & vbCrLf &
        "AO.ArtOmzGrsvVrd AS VrdGer," & vbCrLf &
        "AO.ArtOmzBackOrder AS VrdGerBck, " & vbCrLf &
        "AO.ArtOmzInNota AS VrdBes, " & vbCrLf &
        "AO.ArtOmzBackNota AS VrdBesBck, " & vbCrLf &
        "AO.ArtOmzBeginVrd AS VrdBegin, " & vbCrLf &
        "AO.ArtOmzMinVrd AS VrdMin, " & vbCrLf &
        "A.ArtBerichtCode AS Berichtcode, " & vbCrLf &
        "A.ArtPrijs1 As Prijs" & vbCrLf &
        "FROM dbo.ArtikelOmzet AO INNER JOIN dbo.Artikel A ON AO.ArtCodeVerk = A.ArtCodeVerk"
        ' A unique clustered index on a view needs the view to have been created WITH
        ' SCHEMABINDING, as above, and needs the ISBN values in the view to be unique.
        Dim sqlIndex As String = "CREATE UNIQUE CLUSTERED INDEX vw_Voorraad_ISBN ON dbo.Voorraad(ISBN ASC)"
        Dim sqlPermissions As String = "GRANT SELECT ON [Voorraad] TO [BrivatorWeb]"
        Dim sqlAdapter As New SqlDataAdapter
        Dim sqlComm As New SqlCommand
        Dim sclogin As String
        If TSQLuser.Text = "" Then
            sclogin = "sa"
        Else
            sclogin = TSQLuser.Text
        End If
        Dim scpassword As String
        If TSQLpassword.Text = "" Then
            scpassword = "YOUR_SA_PASSWORD"
        Else
            scpassword = TSQLpassword.Text
        End If
        connectionstring = "Server=" & CBSQLservers.Text & ";User ID=" & sclogin & ";Password=" & scpassword & ";Trusted_Connection=False"
        Try
            Dim MyConnection As SqlConnection = New SqlConnection(connectionstring)
            MyConnection.Open()
            ' USE changes the database of this connection for the rest of its life, so the later
            ' commands on sqlComm run there. If opening fails, sqlComm has no connection, and each
            ' later step throws and is skipped without a log line.
            Dim sqlDatabase As String = "Use [Brivator];"
            sqlComm.CommandText = sqlDatabase
            sqlComm.Connection = MyConnection
            sqlAdapter.SelectCommand = sqlComm
            Dim dbReader As SqlDataReader
            dbReader = sqlComm.ExecuteReader
            dbReader.Close()
            TSQLResult.Text = TSQLResult.Text & "Selecteer Brivator" & vbCrLf
        Catch ex As Exception
            TSQLResult.Text = TSQLResult.Text & "Fout bij selecteren Brivator: " & ex.Message & vbCrLf
        End Try
        Try
            ' CREATE VIEW must be the only statement in its batch, which is why the view, grant
            ' and index are sent as separate commands. Each step has its own Try, so an object
            ' left by an earlier run does not stop the later ones.
            sqlComm.CommandText = sqlCommand
            Dim dbReader As SqlDataReader
            dbReader = sqlComm.ExecuteReader
            dbReader.Close()
            TSQLResult.Text = TSQLResult.Text & "Voorraad infoview aangemaakt" & vbCrLf
        Catch ex As Exception
        End Try
        Try
            sqlComm.CommandText = sqlPermissions
            Dim dbReader As SqlDataReader
            dbReader = sqlComm.ExecuteReader
            dbReader.Close()
            TSQLResult.Text = TSQLResult.Text & "Voorraad viewrechten aangemaakt" & vbCrLf
        Catch ex As Exception
        End Try
        Try
            sqlComm.CommandText = sqlIndex
            Dim dbReader As SqlDataReader
            dbReader = sqlComm.ExecuteReader
            dbReader.Close()
            TSQLResult.Text = TSQLResult.Text & "Voorraad index aangemaakt" & vbCrLf
        Catch ex As Exception
        End Try
        ' Moves the caret to the end so the newest log lines are visible.
        TSQLResult.Select(TSQLResult.TextLength, 0)
        TSQLResult.ScrollToCaret()
        Cursor.Current = Cursors.Default
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Creates the default database with fixed file sizes in the folder from tDBpath, plus its
    ''' logins, users and server settings, then runs CheckSQL to refresh the whole panel. Only the
    ''' drop-login and registry steps catch their own errors and log them before going on.
    ''' </summary>
    Private Sub Bgendb_Click(sender As Object, e As EventArgs) Handles Bgendb.Click
        Cursor.Current = Cursors.WaitCursor
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
        Dim sFilepath As String = tDBpath.Text
        Dim scpassword, sqlLogin As String
        Dim connectionstring As String
        ' Single quotes in the path are doubled so the folder can sit inside an N'...' literal;
        ' for example, C:\O'Data\ becomes C:\O''Data\. The path must end with a backslash because
        ' the file names are appended directly.
        Dim sqlCommand = "CREATE DATABASE [Brivator] ON  PRIMARY " &
            "( NAME = N'Brivator', FILENAME = N'" + sFilepath.Replace("'", "''") + "Brivator.mdf' , SIZE = 10000KB , MAXSIZE = UNLIMITED, FILEGROWTH = 1024KB )" & vbCrLf &
            "LOG ON " & vbCrLf &
            "( NAME = N'Brivator_log', FILENAME = N'" + sFilepath.Replace("'", "''") + "Brivator_log.ldf' , SIZE = 10000KB , MAXSIZE = 2048GB , FILEGROWTH = 10%)" & vbCrLf &
            "ALTER DATABASE [Brivator] SET COMPATIBILITY_LEVEL = 100" + vbCrLf +
            "ALTER DATABASE [Brivator] SET AUTO_CLOSE OFF WITH NO_WAIT" + vbCrLf +
            "CREATE LOGIN [BrivatorSA] WITH PASSWORD=N'YOUR_SA_LOGIN_PASSWORD', DEFAULT_DATABASE=[Brivator], DEFAULT_LANGUAGE=[Nederlands], CHECK_EXPIRATION=OFF" + vbCrLf +
            "CREATE LOGIN [BrivatorUser] WITH PASSWORD=N'YOUR_USER_LOGIN_PASSWORD', DEFAULT_DATABASE=[Brivator], DEFAULT_LANGUAGE=[Nederlands], CHECK_EXPIRATION=OFF" + vbCrLf +
            "CREATE LOGIN [BrivatorQuery] WITH PASSWORD=N'YOUR_QUERY_LOGIN_PASSWORD', DEFAULT_DATABASE=[Brivator], DEFAULT_LANGUAGE=[Nederlands], CHECK_EXPIRATION=OFF" + vbCrLf +
            "CREATE LOGIN [BrivatorWeb] WITH PASSWORD=N'YOUR_WEB_LOGIN_PASSWORD', DEFAULT_DATABASE=[Brivator], DEFAULT_LANGUAGE=[Nederlands], CHECK_EXPIRATION=OFF" + vbCrLf +
            "CREATE LOGIN [BrivatorBackup] WITH PASSWORD=N'YOUR_BACKUP_LOGIN_PASSWORD', DEFAULT_DATABASE=[Brivator], DEFAULT_LANGUAGE=[Nederlands], CHECK_EXPIRATION=OFF" + vbCrLf +
            "ALTER LOGIN [BrivatorUser] ENABLE;" + vbCrLf +
            "ALTER LOGIN [BrivatorQuery] ENABLE;" + vbCrLf +
            "ALTER LOGIN [BrivatorWeb] ENABLE;" + vbCrLf +
            "ALTER LOGIN [BrivatorSA] DISABLE;" + vbCrLf +
            "ALTER LOGIN [BrivatorBackup] ENABLE;" + vbCrLf +
            "GRANT ALTER TRACE TO [BrivatorUser]"
        ' Runs after the main script because it needs the logins created there. USE inside it
        ' switches the connection to the new database before the users and role memberships are
        ' added.
        Dim sqlAdminUser = "EXEC sp_addsrvrolemember @loginame = N'BrivatorUser', @rolename = N'bulkadmin';" + vbCrLf +
                        "USE [Brivator];" + vbCrLf +
                        "CREATE USER [BrivatorSA] FOR LOGIN [BrivatorSA] WITH DEFAULT_SCHEMA=[dbo]" + vbCrLf +
                        "CREATE USER [BrivatorUser] FOR LOGIN [BrivatorUser] WITH DEFAULT_SCHEMA=[dbo]" + vbCrLf +
                        "CREATE USER [BrivatorQuery] FOR LOGIN [BrivatorQuery] WITH DEFAULT_SCHEMA=[dbo]" + vbCrLf +
                        "CREATE USER [BrivatorWeb] FOR LOGIN [BrivatorWeb] WITH DEFAULT_SCHEMA=[dbo]" + vbCrLf +
                        "CREATE USER [BrivatorBackup] FOR LOGIN [BrivatorBackup] WITH DEFAULT_SCHEMA=[dbo]" + vbCrLf +
                        "EXEC sp_addrolemember @rolename = N'db_datareader', @membername = N'BrivatorQuery';" + vbCrLf +
                        "EXEC sp_addrolemember @rolename = N'db_backupoperator', @membername = N'BrivatorBackup';" + vbCrLf +
                        "EXEC sp_addrolemember @rolename = N'db_datareader', @membername = N'BrivatorUser';" + vbCrLf +
                        "EXEC sp_addrolemember @rolename = N'db_owner', @membername = N'BrivatorUser';" + vbCrLf +
                        "EXEC sp_addrolemember @rolename = N'db_datawriter', @membername = N'BrivatorUser';"
        ' Sets the server option 'remote access' to 0 and applies it with RECONFIGURE.
        Dim sqlRemote = "USE [Brivator];" + vbCrLf +
                    "EXEC sp_configure 'remote access', 0 ;" + vbCrLf +
                    "RECONFIGURE ;"
        Dim sqlAdapter As New SqlDataAdapter
        Dim sqlComm As New SqlCommand
        ' CREATE DATABASE needs the folder to exist, so it is created first. The path is saved to
        ' the INI before the script runs.
        If Not System.IO.Directory.Exists(sFilepath) Then
            System.IO.Directory.CreateDirectory(sFilepath)
        End If
        modINI.writeIni(FHelpdeskTool.IniFile, "sql", "brivatordata", sFilepath)
        If TSQLuser.Text = "" Then
            sqlLogin = "sa"
        Else
            sqlLogin = TSQLuser.Text
        End If
        If TSQLpassword.Text = "" Then
            scpassword = "YOUR_SA_PASSWORD"
        Else
            scpassword = TSQLpassword.Text
        End If
        connectionstring = "Server=" & CBSQLservers.Text & ";User ID=" & sqlLogin & ";Password=" & scpassword & ";Trusted_Connection=False"
        Dim MyConnection As SqlConnection = New SqlConnection(connectionstring)
        MyConnection.Open()
        sqlComm.CommandText = sqlCommand
        sqlComm.Connection = MyConnection
        sqlAdapter.SelectCommand = sqlComm
        Dim dbReader As SqlDataReader
        dbReader = sqlComm.ExecuteReader
        dbReader.Close()
        TSQLResult.Text = TSQLResult.Text & "Database aangemaakt" & vbCrLf
        Try
            ' Drops the server login of the Windows account running this program. Closing brackets
            ' are doubled so the name stays valid inside [ ]; for example, PC\a]b becomes
            ' [PC\a]]b]. If no such login exists, the error is caught and logged.
            sqlComm.CommandText = "DROP LOGIN [" & System.Security.Principal.WindowsIdentity.GetCurrent().Name.Replace("]", "]]") & "];"
            dbReader = sqlComm.ExecuteReader()
            dbReader.Close()
            TSQLResult.Text = TSQLResult.Text & "Overbodige rechten verwijderd" & vbCrLf
        Catch
            TSQLResult.Text = TSQLResult.Text & "Overbodige rechten niet verwijderd" & vbCrLf
        End Try
        ' The instance key name is taken from the path of master's data file, as the folder just
        ' before the MSSQL folder. For example, C:\Program Files\Microsoft SQL
        ' Server\MSSQL10.SQLEXPRESS\MSSQL\DATA\master.mdf gives MSSQL10.SQLEXPRESS. It stays empty
        ' when no MSSQL folder is found.
        Dim instanceName As String = ""
        Try
            sqlComm.CommandText = "SELECT filename FROM master.sys.sysdatabases where name = 'master';"
            dbReader = sqlComm.ExecuteReader()
            dbReader.Read()
            Dim words() = Split(dbReader("filename").ToString, "\")
            For i = 0 To words.Length - 1
                If words(i) = "MSSQL" Then
                    instanceName = words(i - 1)
                End If
            Next
            dbReader.Close()
            Dim tcp_reg_path_ipall As String = "SOFTWARE\Microsoft\Microsoft SQL Server\" & instanceName & "\MSSQLServer\SuperSocketNetLib\Tcp"
            Dim tcpkey As RegistryKey
            ' The 64-bit INI switch picks the registry view, so a 64-bit server's keys are opened
            ' without redirection to the 32-bit view. TCP is enabled and the port from
            ' Firewall.AccesssqlPort is written.
            If modINI.ReadIni(FHelpdeskTool.IniFile, "os", "64bit", "") Then
                Dim hklm64 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                tcpkey = hklm64.OpenSubKey(tcp_reg_path_ipall, True)
                If tcpkey.GetValue("Enabled", "") <> 1 Then
                    tcpkey.SetValue("Enabled", 1)
                End If
                tcpkey.SetValue("TcpPort", CStr(Firewall.AccesssqlPort))
            Else
                Dim hklm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                tcpkey = hklm.OpenSubKey(tcp_reg_path_ipall, True)
                If tcpkey.GetValue("Enabled", "") <> 1 Then
                    tcpkey.SetValue("Enabled", 1)
                End If
                tcpkey.SetValue("TcpPort", CStr(Firewall.AccesssqlPort))
            End If
            TSQLResult.Text = TSQLResult.Text & "IP aangezet in registry" & vbCrLf
        Catch
            TSQLResult.Text = TSQLResult.Text & "IP niet aangepast in registry" & vbCrLf
        End Try

        Try
            ' IPAll gets the same fixed port, and TcpDynamicPorts is emptied so no dynamic port is
            ' configured there. This path depends on the instanceName found in the step above.
            Dim tcp_reg_path_ipall As String = "SOFTWARE\Microsoft\Microsoft SQL Server\" & instanceName & "\MSSQLServer\SuperSocketNetLib\Tcp\IPAll"
            If modINI.ReadIni(FHelpdeskTool.IniFile, "os", "64bit", "") Then
                Dim hklm64 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                Dim tcp64key = hklm64.OpenSubKey(tcp_reg_path_ipall, True)
                tcp64key.SetValue("TcpPort", CStr(Firewall.AccesssqlPort))
                tcp64key.SetValue("TcpDynamicPorts", "")
            Else
                Dim hklm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
                Dim tcpkey = hklm.OpenSubKey(tcp_reg_path_ipall, True)
                tcpkey.SetValue("TcpPort", CStr(Firewall.AccesssqlPort))
                tcpkey.SetValue("TcpDynamicPorts", "")
            End If
            TSQLResult.Text = TSQLResult.Text & "Poort vastgezet" & vbCrLf
        Catch
            TSQLResult.Text = TSQLResult.Text & "Poort niet vastgezet" & vbCrLf
        End Try
        sqlComm.CommandText = sqlRemote
        dbReader = sqlComm.ExecuteReader()
        TSQLResult.Text = TSQLResult.Text & "Remote Access aangemaakt" & vbCrLf
        dbReader.Close()
        sqlComm.CommandText = sqlAdminUser
        dbReader = sqlComm.ExecuteReader()
        TSQLResult.Text = TSQLResult.Text & "Rechten aangemaakt" & vbCrLf
        dbReader.Close()
        ' CheckSQL now finds the new database and runs CheckUsers, so the status icons reflect the
        ' result of the setup.
        CheckSQL()
        TSQLResult.Select(TSQLResult.TextLength, 0)
        TSQLResult.ScrollToCaret()
        Cursor.Current = Cursors.Default
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Runs a full connection check on every keystroke in the user name, and the handler below does
    ''' the same for the password, so each typed character can wait for a connection attempt.
    ''' </summary>
    Private Sub TSQLuser_TextChanged(sender As Object, e As EventArgs) Handles TSQLuser.TextChanged
        CheckSQL()
    End Sub
    Private Sub TSQLpassword_TextChanged(sender As Object, e As EventArgs) Handles TSQLpassword.TextChanged
        CheckSQL()
    End Sub

#Region "Adminuser"
    ''' <summary>
    ''' Creates a local Windows account through the WinNT directory provider, sets its password and
    ''' description, saves it and adds it to the local Administrators group. It returns 0 on success
    ''' or the caught exception (the inner one when present), so callers must test the returned
    ''' Object.
    ''' </summary>
    Public Function AddAdminUser()
        Try
            Dim usersGroup As System.DirectoryServices.DirectoryEntry
            Dim computer As System.DirectoryServices.DirectoryEntry = New System.DirectoryServices.DirectoryEntry("WinNT://" & System.Environment.MachineName & ",computer")
            Dim user As System.DirectoryServices.DirectoryEntry = computer.Children.Add("BrivatorAdmin", "user")
            user.Invoke("SetPassword", "YOUR_ADMIN_PASSWORD")
            user.Invoke("Put", "Description", "Brivator Professional User")
            user.CommitChanges()
            ' The Name check decides whether the account is added to the group found here.
            usersGroup = computer.Children.Find("Administrators", "group")
            If usersGroup.Name <> "" Then
                usersGroup.Invoke("Add", user.Path)
            End If
            Return 0
        Catch ex As Exception
            Return If(ex.InnerException, ex)
        End Try
    End Function
    ''' <summary>
    ''' Removes the same local account by name, returning 0 or the caught exception in the same way
    ''' as AddAdminUser.
    ''' </summary>
    Public Function DeleteAdminUser()
        Try
            Dim computer As System.DirectoryServices.DirectoryEntry = New System.DirectoryServices.DirectoryEntry("WinNT://" & System.Environment.MachineName & ",computer")
            computer.Children.Remove(computer.Children.Find("BrivatorAdmin", "user"))
            Return 0
        Catch ex As Exception
            Return If(ex.InnerException, ex)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Finds the drive holding the path saved under sql/brivatortest. When that drive is not a
    ''' fixed disk, or no drive matches, it lists every share of the local machine from WMI
    ''' Win32_Share, showing name and path in message boxes.
    ''' </summary>
    Private Sub FindRealPath(sender As Object, e As EventArgs) Handles Button1.Click
        Dim di As IO.DriveInfo
        Dim drvPath As String = System.IO.Directory.GetDirectoryRoot(modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "brivatortest", ""))
        Dim drivetype As String = ""
        Dim shares As Object
        Dim hWMIService As Object
        Dim item As Object
        For Each di In IO.DriveInfo.GetDrives()
            ' Both values have the form "D:\", so a root from GetDirectoryRoot matches
            ' DriveInfo.Name exactly; a UNC root never matches, which leaves drivetype empty.
            If di.Name = drvPath Then
                drivetype = di.DriveType.ToString
            End If
        Next
        If Not drivetype = "Fixed" Then
            hWMIService = GetObject("winmgmts://./root/cimv2")
            shares = hWMIService.ExecQuery("Select * from Win32_Share")
            For Each item In shares
                MsgBox(item.Name & " [" & item.Path & "]")
            Next
        End If

    End Sub
    ''' <summary>
    ''' Button3 starts GenGateway against the server selected in CBSQLservers.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        GenGateway()
    End Sub
End Class
