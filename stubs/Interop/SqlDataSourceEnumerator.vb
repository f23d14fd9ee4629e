' Stand-in for System.Data.Sql.SqlDataSourceEnumerator, which Mono does not implement. It asks
' the SQL Server Browser on this machine (UDP 1434 on 127.0.0.1; the real one broadcasts to the
' network) for its instances.
Imports System.Data
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Namespace Sql

    Public NotInheritable Class SqlDataSourceEnumerator
        Public Shared ReadOnly Property Instance As New SqlDataSourceEnumerator

        ''' <summary>One row an instance: ServerName, InstanceName (empty for the default instance), IsClustered, Version.</summary>
        Public Function GetDataSources() As DataTable
            Dim table As New DataTable("SqlDataSources")
            For Each column In {"ServerName", "InstanceName", "IsClustered", "Version"}
                table.Columns.Add(column, GetType(String))
            Next
            Using udp As New UdpClient()
                udp.Client.ReceiveTimeout = 2000
                Dim browser As New IPEndPoint(IPAddress.Loopback, 1434)
                udp.Send({3}, 1, browser)
                Dim answer As Byte()
                Try
                    answer = udp.Receive(browser)
                Catch ex As SocketException
                    Return table
                End Try
                If answer.Length < 3 OrElse answer(0) <> 5 Then Return table
                ' Each instance is a list of name;value pairs that ends with an empty pair (;;).
                For Each entry In Encoding.ASCII.GetString(answer, 3, answer.Length - 3).Split({";;"}, StringSplitOptions.RemoveEmptyEntries)
                    Dim parts = entry.Split(";"c)
                    Dim values As New Dictionary(Of String, String)
                    For i = 0 To parts.Length - 2 Step 2
                        values(parts(i)) = parts(i + 1)
                    Next
                    Dim name = values("InstanceName")
                    table.Rows.Add(values("ServerName"), If(name = "MSSQLSERVER", "", name), values("IsClustered"), values("Version"))
                Next
            End Using
            Return table
        End Function
    End Class

End Namespace
