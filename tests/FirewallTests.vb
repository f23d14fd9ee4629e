Imports ObtaRia
Imports NetFwTypeLib

Public Class FirewallTests
    Private Shared Function TcpPortOpen() As Boolean
        Try
            ' Asks the Windows firewall's COM manager whether TCP port 41433 is opened globally;
            ' any error, including a port that is not listed, counts as closed.
            Return CType(CreateObject("HNetCfg.FwMgr"), INetFwMgr).LocalPolicy.CurrentProfile.GloballyOpenPorts.Item(41433, NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_TCP).Enabled
        Catch
            Return False
        End Try
    End Function

    <Fact>
    Public Sub OpensChecksAndClosesTheSqlPorts()
        ' Closing first gives each test a known starting state.
        Firewall.Closesqlport()
        Assert.False(Firewall.IssqlportOpen())
        Firewall.OpensqlPort()
        Firewall.OpensqlPorttcp()
        Assert.True(Firewall.IssqlportOpen())
        Assert.True(TcpPortOpen())
        Firewall.Closesqlport()
        Assert.False(Firewall.IssqlportOpen())
        ' Closesqlport leaves the TCP port open, so IssqlportOpen only reflects what OpensqlPort
        ' opens.
        Assert.True(TcpPortOpen())
    End Sub

    <Fact>
    Public Sub OnlyTheBrowsePortCounts()
        Firewall.Closesqlport()
        Firewall.OpensqlPorttcp()
        ' Opening the TCP port alone does not make IssqlportOpen true.
        Assert.False(Firewall.IssqlportOpen())
    End Sub
End Class
