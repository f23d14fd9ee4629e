Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32

''' <summary>
''' Stand-in for Microsoft SQL Server (an instance) and the SQL Server Browser, on 127.0.0.1.
''' Usage: SqlServer.exe [INSTANCE] [SA_PASSWORD]. The default instance MSSQLSERVER listens on
''' TCP 1433, a named instance on a free port. The first instance to start also answers the
''' Browser's requests on UDP 1434 for every instance running on this machine.
''' </summary>
Module Program
    ''' <summary>One file a running instance, holding its port and process id.</summary>
    ReadOnly InstancesFolder As String = Path.Combine(Path.GetTempPath(), "Microsoft SQL Server", "Instances")

    Sub Main(args As String())
        Dim name = If(args.Length > 0, args(0).ToUpperInvariant(), "MSSQLSERVER")
        State.Init(name, If(args.Length > 1, args(1), "YOUR_SA_PASSWORD"))
        Dim listener As New TcpListener(IPAddress.Loopback, If(name = "MSSQLSERVER", 1433, 0))
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        State.Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        WriteRegistry()
        Directory.CreateDirectory(InstancesFolder)
        File.WriteAllText(Path.Combine(InstancesFolder, name), State.Port & " " & Process.GetCurrentProcess().Id)
        Dim browser As New Threading.Thread(AddressOf Browse) With {.IsBackground = True}
        browser.Start()
        Console.WriteLine("SQL Server stand-in " & name & " listening on 127.0.0.1:" & State.Port)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim session As New Session(client)
            Dim t As New Threading.Thread(AddressOf session.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    ''' <summary>The registry keys that setup leaves for the instance, written once, as a fresh setup would.</summary>
    Private Sub WriteRegistry()
        Dim key = "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL10_50." & State.Instance & "\MSSQLServer\SuperSocketNetLib\Tcp"
        If Registry.LocalMachine.OpenSubKey(key) IsNot Nothing Then Return
        Using tcp = Registry.LocalMachine.CreateSubKey(key)
            tcp.SetValue("Enabled", If(State.Instance = "MSSQLSERVER", 1, 0), RegistryValueKind.DWord)
        End Using
        Using ipAll = Registry.LocalMachine.CreateSubKey(key & "\IPAll")
            ipAll.SetValue("TcpPort", If(State.Instance = "MSSQLSERVER", "1433", ""))
            ipAll.SetValue("TcpDynamicPorts", If(State.Instance = "MSSQLSERVER", "", "0"))
        End Using
    End Sub

    ''' <summary>The instances running on this machine with their ports.</summary>
    Private Function Running() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each f In Directory.GetFiles(InstancesFolder)
            Dim parts = File.ReadAllText(f).Split(" "c)
            Try
                If Not Process.GetProcessById(CInt(parts(1))).HasExited Then result(Path.GetFileName(f)) = parts(0)
            Catch ex As ArgumentException
            End Try
        Next
        Return result
    End Function

    ''' <summary>The SQL Server Browser: answers CLNT_BCAST_EX/CLNT_UCAST_EX (2, 3) and CLNT_UCAST_INST (4).</summary>
    Private Sub Browse()
        Dim udp As UdpClient
        Try
            udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
        Catch ex As SocketException
            Return
        End Try
        Do
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Dim request = udp.Receive(from)
            If request.Length = 0 Then Continue Do
            Dim instances = Running()
            Dim wanted = If(request(0) = 4, Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd(ChrW(0)), Nothing)
            Dim text As New StringBuilder
            For Each i In instances.OrderBy(Function(x) x.Key)
                If request(0) = 4 AndAlso Not i.Key.Equals(wanted, StringComparison.OrdinalIgnoreCase) Then Continue For
                text.Append("ServerName;" & Environment.MachineName & ";InstanceName;" & i.Key & ";IsClustered;No;Version;10.50.1600.1;tcp;" & i.Value & ";;")
            Next
            If text.Length = 0 OrElse request(0) < 2 OrElse request(0) > 4 Then Continue Do
            Dim data = Encoding.ASCII.GetBytes(text.ToString())
            Dim answer = New Byte() {5, CByte(data.Length And 255), CByte(data.Length >> 8)}.Concat(data).ToArray()
            udp.Send(answer, answer.Length, from)
        Loop
    End Sub
End Module
