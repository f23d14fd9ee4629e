Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Stand-in for SQL Server Express setup. It needs /IAcceptSQLServerLicenseTerms and reads
''' INSTANCENAME from ConfigurationFile.ini in its working folder; it installs the instance by
''' starting the SQL Server stand-in beside it for that instance, with the /SAPWD password for sa,
''' as a process of its own, and waits until the instance answers.
''' </summary>
Module Program
    ' Exit codes, as SQL Server setup gives them.
    Const LicenceTermsNotAccepted As Integer = &H84B40001
    Const ConfigurationFileMissing As Integer = &H84B40002
    Const InstanceNameInUse As Integer = &H84B40003
    Const InstanceDidNotStart As Integer = &H84B40004

    Function Main(args As String()) As Integer
        If Not args.Any(Function(a) a.Equals("/IAcceptSQLServerLicenseTerms", StringComparison.OrdinalIgnoreCase)) Then
            Console.Error.WriteLine("The /IAcceptSQLServerLicenseTerms command line parameter is missing.")
            Return LicenceTermsNotAccepted
        End If
        Dim configuration = Path.Combine(Environment.CurrentDirectory, "ConfigurationFile.ini")
        If Not File.Exists(configuration) Then
            Console.Error.WriteLine("The specified configuration file was not found: " & configuration)
            Return ConfigurationFileMissing
        End If
        Dim instance = "MSSQLSERVER"
        For Each line In File.ReadAllLines(configuration)
            Dim parts = line.Split({"="c}, 2)
            If parts.Length = 2 AndAlso parts(0).Trim().Equals("INSTANCENAME", StringComparison.OrdinalIgnoreCase) Then instance = parts(1).Trim().Trim(""""c).ToUpperInvariant()
        Next
        Dim password = args.Where(Function(a) a.StartsWith("/SAPWD=", StringComparison.OrdinalIgnoreCase)).Select(Function(a) a.Substring(7).Trim(""""c)).FirstOrDefault()
        If Answers(instance) Then
            Console.Error.WriteLine("The instance name '" & instance & "' is already in use.")
            Return InstanceNameInUse
        End If
        Dim server = Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), "SqlServer.exe")
        Process.Start(New ProcessStartInfo(server, instance & " " & password) With {.UseShellExecute = False})
        For i = 1 To 60
            If Answers(instance) Then Return 0
            Threading.Thread.Sleep(250)
        Next
        Return InstanceDidNotStart
    End Function

    ''' <summary>Does the SQL Server Browser on this machine know the instance?</summary>
    Private Function Answers(instance As String) As Boolean
        Using udp As New UdpClient()
            udp.Client.ReceiveTimeout = 500
            Dim request = {CByte(4)}.Concat(Encoding.ASCII.GetBytes(instance)).Concat({CByte(0)}).ToArray()
            Dim browser As New IPEndPoint(IPAddress.Loopback, 1434)
            udp.Send(request, request.Length, browser)
            Try
                Return udp.Receive(browser).Length > 3
            Catch ex As SocketException
                Return False
            End Try
        End Using
    End Function
End Module
