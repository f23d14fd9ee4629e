' Adds, removes and checks "globally open port" entries in the current profile of the Windows
' Firewall, using its COM API through late binding. Each public method walks the same chain, from
' the manager to LocalPolicy, then CurrentProfile, then GloballyOpenPorts, before acting on a port
' collection. The module keeps no state between calls apart from the two port constants. Errors
' are caught only in IssqlportOpen, so a failure anywhere else reaches the caller.
Imports NetFwTypeLib

Module Firewall

    ''' <summary>
    ''' The UDP port used by OpensqlPort, Closesqlport and IssqlportOpen.
    ''' </summary>
    Const BrowsesqlPort As Integer = 1434
    ''' <summary>
    ''' The TCP port, used only by OpensqlPorttcp. Declaring it Friend lets other code in the
    ''' project read it.
    ''' </summary>
    Friend Const AccesssqlPort As Integer = 41433

    Public Sub OpensqlPort()

        ' getInstance returns Object, so each assignment to a typed interface relies on a COM cast
        ' at run time.
        Dim mgr As NetFwTypeLib.INetFwMgr = getInstance("INetFwMgr")
        Dim policy As NetFwTypeLib.INetFwPolicy = mgr.LocalPolicy
        Dim profile As NetFwTypeLib.INetFwProfile = policy.CurrentProfile
        Dim port As NetFwTypeLib.INetFwOpenPort
        Dim ports As NetFwTypeLib.INetFwOpenPorts = profile.GloballyOpenPorts

        ' A new, unattached port object. Port, protocol and name must be set before Add registers
        ' it.
        port = getInstance("INetOpenPort")
        With port
            .Port = BrowsesqlPort
            .Protocol = NetFwTypeLib.NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_UDP
            ' The entry name includes the port number, for example "Brivator Browse SQL @ 1434".
            .Name = "Brivator Browse SQL @ " & BrowsesqlPort
        End With

        ' Nothing here catches errors, so a failure in the Add call propagates to the caller.
        ports.Add(port)

        mgr = Nothing
        policy = Nothing
        profile = Nothing
        ports = Nothing
        port = Nothing

    End Sub

    Public Sub OpensqlPorttcp()
        Dim mgr As NetFwTypeLib.INetFwMgr = getInstance("INetFwMgr")
        Dim policy As NetFwTypeLib.INetFwPolicy = mgr.LocalPolicy
        Dim profile As NetFwTypeLib.INetFwProfile = policy.CurrentProfile
        Dim port As NetFwTypeLib.INetFwOpenPort
        Dim ports As NetFwTypeLib.INetFwOpenPorts = profile.GloballyOpenPorts

        port = getInstance("INetOpenPort")
        With port
            ' This is the same sequence as OpensqlPort, but for the TCP port.
            .Port = AccesssqlPort
            .Protocol = NetFwTypeLib.NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_TCP
            .Name = "Brivator Access SQL @ " & AccesssqlPort
        End With

        ports.Add(port)

        mgr = Nothing
        policy = Nothing
        profile = Nothing
        ports = Nothing
        port = Nothing
    End Sub

    Public Sub Closesqlport()

        Dim mgr As NetFwTypeLib.INetFwMgr = getInstance("INetFwMgr")
        Dim policy As NetFwTypeLib.INetFwPolicy = mgr.LocalPolicy
        Dim profile As NetFwTypeLib.INetFwProfile = policy.CurrentProfile
        Dim ports As NetFwTypeLib.INetFwOpenPorts = profile.GloballyOpenPorts

        ' The entry is matched by port and protocol together. Only the UDP entry is removed, and
        ' the TCP entry added by OpensqlPorttcp stays in place.
        ports.Remove(BrowsesqlPort, NetFwTypeLib.NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_UDP)

        mgr = Nothing
        policy = Nothing
        profile = Nothing
        ports = Nothing

    End Sub

    Public Function IssqlportOpen() As Boolean

        Dim blnBrowsePort As Boolean = False

        Dim mgr As NetFwTypeLib.INetFwMgr = getInstance("INetFwMgr")
        Dim policy As NetFwTypeLib.INetFwPolicy = mgr.LocalPolicy
        Dim profile As NetFwTypeLib.INetFwProfile = policy.CurrentProfile
        Dim ports As NetFwTypeLib.INetFwOpenPorts = profile.GloballyOpenPorts

        ' Item throws when no entry matches. The catch turns that into False, so a missing entry
        ' and a disabled entry give the same result.
        Try
            Dim p As NetFwTypeLib.INetFwOpenPort = ports.Item(BrowsesqlPort, NetFwTypeLib.NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_UDP)
            blnBrowsePort = p.Enabled
            p = Nothing

        Catch ex As Exception
            blnBrowsePort = False
        End Try

        mgr = Nothing
        policy = Nothing
        profile = Nothing
        ports = Nothing

        Return blnBrowsePort

    End Function

    ''' <summary>
    ''' Creates firewall COM objects late-bound from their ProgIDs. An unknown name returns
    ''' Nothing.
    ''' </summary>
    Private Function getInstance(ByVal typeName As String) As Object

        ' The keys are names internal to this module, and each one maps to a firewall ProgID.
        Select Case typeName
            Case "INetFwMgr"
                Return CreateObject("HNetCfg.FwMgr")
            Case "INetAuthApp"
                Return CreateObject("HNetCfg.FwAuthorizedApplication")
            Case "INetOpenPort"
                Return CreateObject("HNetCfg.FWOpenPort")
        End Select

        Return Nothing

    End Function
End Module
