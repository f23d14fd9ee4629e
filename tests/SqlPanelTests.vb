Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports ObtaRia

Public Class SqlPanelTests
    Private Shared ReadOnly Host As String = Environment.MachineName

    <Fact>
    Public Sub ZoekSqlServerListsAndChecksThisMachine()
        Using New SqlServerStandIn()
            ' The port is closed first so the check reports it closed and then opens it.
            Firewall.Closesqlport()
            Dim sql = NewMainWindow("", "").SqlControl1
            sql.Bzoekdb_Click(Nothing, EventArgs.Empty)
            Assert.Equal(Host, sql.CBSQLservers.Text, ignoreCase:=True)
            ' The list holds this machine and an extra Installeer MS SQL entry; this machine is
            ' selected and checked.
            Assert.Contains("Installeer MS SQL", sql.CBSQLservers.Items.Cast(Of String))
            Assert.Contains("Server versie: 10.50.1600", sql.TSQLResult.Text)
            Assert.Contains("Geen database gevonden", sql.TSQLResult.Text)
            Assert.Contains("SQL poort is gesloten" & vbCrLf & "SQL poort is geopend", sql.TSQLResult.Text)
            Assert.True(sql.Bgendb.Visible)
            ' The server that was found is written to the ini.
            Assert.Equal(Host, modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "server", ""), ignoreCase:=True)
            ' Each check closes its connection, so the pool keeps one open to the server's port 1433 (0599).
            For i = 1 To 10
                sql.CBSQLservers_SelectedIndexChanged(Nothing, EventArgs.Empty)
            Next
            ' Each /proc/net/tcp line is split on spaces with empty fields dropped; field 1 is the
            ' local address and field 3 the connection state, so exactly one connection to the
            ' port remains after ten checks.
            Assert.Equal(1, File.ReadAllLines("/proc/net/tcp").Select(Function(l) l.Split(" "c).Where(Function(f) f <> "").ToArray()).Count(Function(f) f(1) = "0100007F:0599" AndAlso f(3) = "01"))
        End Using
    End Sub

    <Fact>
    Public Sub TypedLoginIsUsedWhenSaFails()
        Using New SqlServerStandIn("Geheim1!")
            ' The panel's default sa login fails because the server was started with another sa
            ' password.
            Dim sql = NewMainWindow(Host, "", "False").SqlControl1
            sql.CBSQLservers_SelectedIndexChanged(Nothing, EventArgs.Empty)
            Assert.EndsWith("Geen verbinding mogelijk" & vbCrLf, sql.TSQLResult.Text)
            Assert.True(sql.AFB_Error.Visible)
            sql.TSQLuser.Text = "sa"
            sql.TSQLpassword.Text = "Geheim1!"
            ' Filling in user and password runs the check again by itself; the server is then
            ' reached with the typed login.
            Assert.EndsWith("Verbinding met opgegeven gegevens" & vbCrLf & "Server versie: 10.50.1600" & vbCrLf & "Geen database gevonden" & vbCrLf, sql.TSQLResult.Text)
            ' With the typed login Bgendb stays hidden and the error image stays visible.
            Assert.False(sql.Bgendb.Visible)
            Assert.True(sql.AFB_Error.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub GenereerDatabaseThenGatewayThenCheckOnStart()
        Using New SqlServerStandIn()
            Dim main = NewMainWindow(Host, "")
            Dim sql = main.SqlControl1
            sql.CBSQLservers_SelectedIndexChanged(Nothing, EventArgs.Empty)
            sql.TSQLResult.Text = ""
            sql.Bgendb.PerformClick()
            ' Bgendb writes one line for each step it takes.
            For Each line In {"Database aangemaakt", "Overbodige rechten niet verwijderd", "IP aangezet in registry", "Poort vastgezet", "Remote Access aangemaakt", "Rechten aangemaakt", "Default database gevonden", "Default user gevonden"}
                Assert.Contains(line & vbCrLf, sql.TSQLResult.Text)
            Next
            Assert.True(sql.AFB_OK.Visible)
            Assert.True(FHelpdeskTool.SQLsettingsOK)
            Dim dataPath = modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "brivatordata", "")
            ' The database file lands in the brivatordata folder NewMainWindow wrote.
            Assert.True(File.Exists(dataPath & "Brivator.mdf"))
            Dim ipAll = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10_50.MSSQLSERVER\MSSQLServer\SuperSocketNetLib\Tcp\IPAll")
            Assert.Equal("41433", ipAll.GetValue("TcpPort"))

            sql.Bgendb.Visible = True
            ' A second click fails with SqlException 1801, SQL Server's error for a database that
            ' already exists.
            Dim refused = Assert.Throws(Of SqlException)(Sub() sql.Bgendb.PerformClick())
            Assert.Equal(1801, refused.Number)

            sql.TSQLResult.Text = ""
            sql.GenGateway()
            ' The first run creates the view, its permissions and its index; the second run only
            ' grants the permissions again, so the view and index are skipped when present.
            Assert.Equal("Selecteer Brivator|Voorraad infoview aangemaakt|Voorraad viewrechten aangemaakt|Voorraad index aangemaakt|", sql.TSQLResult.Text.Replace(vbCrLf, "|"))
            sql.TSQLResult.Text = ""
            sql.GenGateway()
            Assert.Equal("Selecteer Brivator|Voorraad viewrechten aangemaakt|", sql.TSQLResult.Text.Replace(vbCrLf, "|"))

            ' On start the ini names server and database: the panel checks them while it is built.
            sql = NewMainWindow(Host, "Brivator").SqlControl1
            ' With server and database named in the ini, the new panel checks them while it is
            ' built.
            Assert.Contains("Default database gevonden" & vbCrLf & "Default user gevonden" & vbCrLf, sql.TSQLResult.Text)
            Assert.Contains("SQL poort is open", sql.TSQLResult.Text)
            ' NewMainWindow wrote a fresh data folder, so this equality shows the check on start
            ' puts back the folder of the existing database's files.
            Assert.Equal(dataPath, modINI.ReadIni(FHelpdeskTool.IniFile, "sql", "brivatordata", ""))
        End Using
    End Sub
End Class
