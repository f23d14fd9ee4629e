Imports System.Net.Sockets

''' <summary>
''' One client connection: the TDS protocol as far as SqlClient uses it (PRELOGIN without
''' encryption, LOGIN7, SQL batches, RPC calls of sp_executesql, attention) and the answers.
''' </summary>
Partial Public Class Session
    Private ReadOnly stream As NetworkStream
    Private ReadOnly outBuf As New MemoryStream
    Private Const PacketSize As Integer = 4096
    Private login As Login
    Private database As String
    Private params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private inProc As Boolean

    Public Sub New(client As TcpClient)
        stream = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                ' Only the database returns to the login's default here on the reset-connection
                ' flag, whereas SQL Server resets all session state.
                If (status And &H8) <> 0 AndAlso login IsNot Nothing Then database = login.DefaultDatabase
                SyncLock State.Lock
                    Select Case type
                        Case &H12 : PreLogin()
                        Case &H10 : Login7(msg)
                        Case &H1 : Batch(Encoding.Unicode.GetString(msg, HeadersLength(msg), msg.Length - HeadersLength(msg)))
                        Case &H3 : Rpc(msg)
                        Case &H6 : Done(&HFD, &H20, 0)
                    End Select
                End SyncLock
                Flush()
                If type = &H10 AndAlso login Is Nothing Then Exit Do
            Loop
        Catch ex As IOException
        Finally
            stream.Close()
        End Try
    End Sub

    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim body As New MemoryStream
        Dim first = True
        Do
            Dim header = ReadExact(8)
            If header Is Nothing Then Return Nothing
            If first Then type = header(0) : status = header(1) : first = False
            Dim data = ReadExact(header(2) * 256 + header(3) - 8)
            If data Is Nothing Then Return Nothing
            body.Write(data, 0, data.Length)
            If (header(1) And 1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Private Function ReadExact(count As Integer) As Byte()
        Dim data(count - 1) As Byte
        Dim got = 0
        While got < count
            Dim n = stream.Read(data, got, count - got)
            If n = 0 Then Return Nothing
            got += n
        End While
        Return data
    End Function

    Private Shared Function HeadersLength(msg As Byte()) As Integer
        Return If(msg.Length >= 4, BitConverter.ToInt32(msg, 0), 0)
    End Function

    ''' <summary>Sends what was written, in packets of the agreed size.</summary>
    Private Sub Flush()
        Dim data = outBuf.ToArray()
        outBuf.SetLength(0)
        Dim pos = 0, id As Byte = 1
        Do
            Dim n = Math.Min(PacketSize - 8, data.Length - pos)
            Dim last = pos + n >= data.Length
            Dim len = n + 8
            ' The SPID bytes of every packet header stay zero here, whereas SQL Server fills in
            ' the session id.
            stream.Write({4, If(last, 1, 0), CByte(len >> 8), CByte(len And 255), 0, 0, id, 0}, 0, 8)
            stream.Write(data, pos, n)
            pos += n : id = CByte((id + 1) Mod 256)
        Loop Until pos >= data.Length
    End Sub

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT (instance matches), THREADID, MARS (off).
        Dim values = {New Byte() {10, 50, 6, &H40, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim offset = values.Length * 5 + 1
        For i = 0 To values.Length - 1
            outBuf.Write({CByte(i), CByte(offset >> 8), CByte(offset And 255), 0, CByte(values(i).Length)}, 0, 5)
            offset += values(i).Length
        Next
        W(&HFF)
        For Each v In values
            outBuf.Write(v, 0, v.Length)
        Next
    End Sub

    Private Shared Function LoginText(msg As Byte(), at As Integer, Optional password As Boolean = False) As String
        Dim offset = BitConverter.ToUInt16(msg, at), length = BitConverter.ToUInt16(msg, at + 2) * 2
        Dim data = msg.Skip(offset).Take(length).ToArray()
        If password Then
            For i = 0 To data.Length - 1
                Dim b = data(i) Xor &HA5
                data(i) = CByte(((b And &HF) << 4) Or (b >> 4))
            Next
        End If
        Return Encoding.Unicode.GetString(data)
    End Function

    Private Sub Login7(msg As Byte())
        ' Only SQL authentication is read here, so LOGIN7's integrated-security data, which SQL
        ' Server accepts, is not looked at.
        Dim user = LoginText(msg, 40), password = LoginText(msg, 44, True), catalog = LoginText(msg, 68)
        Dim found As Login = Nothing
        If Not Logins.TryGetValue(user, found) OrElse found.Password <> password OrElse Not found.Enabled Then
            [Error](18456, 14, "Login failed for user '" & user & "'.", 1)
            Done(&HFD, 2, 0)
            Return
        End If
        Dim db = If(catalog <> "", catalog, found.DefaultDatabase)
        If Not Databases.ContainsKey(db) Then
            [Error](4060, 11, "Cannot open database """ & db & """ requested by the login. The login failed.", 1)
            [Error](18456, 14, "Login failed for user '" & user & "'.", 1)
            Done(&HFD, 2, 0)
            Return
        End If
        login = found
        database = Databases(db).Name
        EnvChange(1, database, "master")
        Token(&HE3, Sub()
                        W(7) : W(5) : outBuf.Write({9, 4, &HD0, 0, &H34}, 0, 5) : W(0)
                    End Sub)
        EnvChange(2, found.Language, "")
        ' The packet size is always 4096 here, and the size the client asks for in LOGIN7 is not
        ' read, whereas SQL Server takes it into account.
        EnvChange(4, "4096", "4096")
        Token(&HAD, Sub()
                        W(1) : outBuf.Write({&H73, &HB, 0, 3}, 0, 4)
                        BVarChar("Microsoft SQL Server") : outBuf.Write({10, 50, 6, &H40}, 0, 4)
                    End Sub)
        Done(&HFD, 0, 0)
    End Sub

    Private Sub Rpc(msg As Byte())
        Dim pos = HeadersLength(msg)
        Dim nameLength = BitConverter.ToUInt16(msg, pos) : pos += 2
        Dim proc As String
        If nameLength = &HFFFF Then
            proc = If(BitConverter.ToUInt16(msg, pos) = 10, "sp_executesql", "#" & BitConverter.ToUInt16(msg, pos)) : pos += 2
        Else
            proc = Encoding.Unicode.GetString(msg, pos, nameLength * 2) : pos += nameLength * 2
        End If
        pos += 2
        Dim values As New List(Of Object)
        params.Clear()
        While pos < msg.Length
            Dim name = Encoding.Unicode.GetString(msg, pos + 1, msg(pos) * 2) : pos += 1 + msg(pos) * 2 + 1
            Dim value = ReadValue(msg, pos)
            values.Add(value)
            If name <> "" Then params(name) = value
        End While
        inProc = True
        ' Only sp_executesql runs in this stub, so other procedures that SQL Server has, including
        ' its other numbered system calls, give error 2812.
        If proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) AndAlso values.Count > 0 Then
            Batch(CStr(values(0)))
        Else
            [Error](2812, 16, "Could not find stored procedure '" & proc & "'.", 1)
        End If
        inProc = False
        W(&H79) : outBuf.Write(BitConverter.GetBytes(0), 0, 4)
        Done(&HFE, 0, 0)
    End Sub

    ''' <summary>Reads one RPC parameter's TYPE_INFO and value.</summary>
    Private Shared Function ReadValue(msg As Byte(), ByRef pos As Integer) As Object
        Dim type = msg(pos) : pos += 1
        Select Case type
            Case &HE7, &HEF, &HA7, &HAF
                Dim max = BitConverter.ToUInt16(msg, pos) : pos += 2 + 5
                ' Single-byte text is decoded with the machine's default encoding here, not with
                ' the code page of the collation skipped above as in SQL Server.
                Dim enc = If(type = &HE7 OrElse type = &HEF, Encoding.Unicode, Encoding.Default)
                If max = &HFFFF Then
                    Dim total = BitConverter.ToUInt64(msg, pos) : pos += 8
                    If total = ULong.MaxValue Then Return DBNull.Value
                    Dim data As New MemoryStream
                    Do
                        Dim n = BitConverter.ToInt32(msg, pos) : pos += 4
                        If n = 0 Then Exit Do
                        data.Write(msg, pos, n) : pos += n
                    Loop
                    Return enc.GetString(data.ToArray())
                End If
                Dim len = BitConverter.ToUInt16(msg, pos) : pos += 2
                If len = &HFFFF Then Return DBNull.Value
                pos += len
                Return enc.GetString(msg, pos - len, len)
            Case Else
                ' Other parameter types, such as int, which SQL Server accepts, end the session
                ' here through the IOException handler in Run.
                Throw New IOException("Parameter type " & type & " is not supported.")
        End Select
    End Function

    ' ---- Writing tokens ----

    Private Sub W(b As Integer)
        outBuf.WriteByte(CByte(b))
    End Sub

    Private Sub WShort(v As Integer)
        outBuf.Write(BitConverter.GetBytes(CUShort(v)), 0, 2)
    End Sub

    Private Sub BVarChar(s As String)
        W(s.Length) : outBuf.Write(Encoding.Unicode.GetBytes(s), 0, s.Length * 2)
    End Sub

    ''' <summary>A token with a USHORT length before its body.</summary>
    Private Sub Token(type As Byte, body As Action)
        W(type)
        Dim at = outBuf.Position
        WShort(0)
        body()
        Dim length = outBuf.Position - at - 2
        outBuf.Position = at : WShort(length) : outBuf.Position = outBuf.Length
    End Sub

    Private Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Token(&HE3, Sub()
                        W(type) : BVarChar(newValue) : BVarChar(oldValue)
                    End Sub)
    End Sub

    Private Sub Done(type As Byte, status As Integer, count As Long)
        W(type) : WShort(status) : WShort(0) : outBuf.Write(BitConverter.GetBytes(count), 0, 8)
    End Sub

    Private Sub Message(type As Byte, number As Integer, severity As Integer, text As String, state As Integer)
        Token(type, Sub()
                         outBuf.Write(BitConverter.GetBytes(number), 0, 4) : W(state) : W(severity)
                         WShort(text.Length) : outBuf.Write(Encoding.Unicode.GetBytes(text), 0, text.Length * 2)
                         BVarChar(Environment.MachineName & If(Instance = "MSSQLSERVER", "", "\" & Instance)) : BVarChar("")
                         ' The line number is always 1 here, whereas SQL Server reports the line
                         ' within the batch where the error arose.
                         outBuf.Write(BitConverter.GetBytes(1), 0, 4)
                     End Sub)
    End Sub

    ''' <summary>Set when the statement being run has answered with an error.</summary>
    Private failed As Boolean

    Private Sub [Error](number As Integer, severity As Integer, text As String, Optional state As Integer = 1)
        Message(&HAA, number, severity, text, state)
        failed = True
    End Sub

    Private Sub Info(number As Integer, text As String)
        Message(&HAB, number, 0, text, 1)
    End Sub

    ''' <summary>COLMETADATA and a ROW for each row of the table.</summary>
    Private Sub WriteRows(table As DataTable)
        W(&H81) : WShort(table.Columns.Count)
        For Each c As DataColumn In table.Columns
            outBuf.Write(BitConverter.GetBytes(0), 0, 4) : WShort(1)
            Select Case Type.GetTypeCode(c.DataType)
                Case TypeCode.Int32 : W(&H26) : W(4)
                Case TypeCode.Int64 : W(&H26) : W(8)
                Case TypeCode.Double : W(&H6D) : W(8)
                Case TypeCode.DateTime : W(&H6F) : W(8)
                Case TypeCode.Boolean : W(&H68) : W(1)
                Case Else : W(&HE7) : WShort(8000) : outBuf.Write({9, 4, &HD0, 0, &H34}, 0, 5)
            End Select
            BVarChar(c.ColumnName)
        Next
        For Each r As DataRow In table.Rows
            W(&HD1)
            For Each c As DataColumn In table.Columns
                Dim v = r(c)
                Dim isNull = v Is DBNull.Value
                Select Case Type.GetTypeCode(c.DataType)
                    Case TypeCode.Int32 : W(If(isNull, 0, 4)) : If Not isNull Then outBuf.Write(BitConverter.GetBytes(CInt(v)), 0, 4)
                    Case TypeCode.Int64 : W(If(isNull, 0, 8)) : If Not isNull Then outBuf.Write(BitConverter.GetBytes(CLng(v)), 0, 8)
                    Case TypeCode.Double : W(If(isNull, 0, 8)) : If Not isNull Then outBuf.Write(BitConverter.GetBytes(CDbl(v)), 0, 8)
                    Case TypeCode.Boolean : W(If(isNull, 0, 1)) : If Not isNull Then W(If(CBool(v), 1, 0))
                    Case TypeCode.DateTime
                        W(If(isNull, 0, 8))
                        If Not isNull Then
                            Dim d = CDate(v)
                            outBuf.Write(BitConverter.GetBytes(CInt((d.Date - #1/1/1900#).TotalDays)), 0, 4)
                            outBuf.Write(BitConverter.GetBytes(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))), 0, 4)
                        End If
                    Case Else
                        If isNull Then
                            WShort(&HFFFF)
                        Else
                            Dim s = CStr(v)
                            WShort(s.Length * 2) : outBuf.Write(Encoding.Unicode.GetBytes(s), 0, s.Length * 2)
                        End If
                End Select
            Next
        Next
    End Sub
End Class
