' Stand-in for the Windows Firewall type library (NetFwTypeLib) and the firewall itself: the
' types that Firewall.vb uses, created by their ProgIDs. The globally open ports are one list
' for the whole machine, kept in a file in the system's temporary folder.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace NetFwTypeLib

    Public Enum NET_FW_IP_PROTOCOL_
        NET_FW_IP_PROTOCOL_TCP = 6
        NET_FW_IP_PROTOCOL_UDP = 17
    End Enum

    Public Interface INetFwMgr
        ReadOnly Property LocalPolicy As INetFwPolicy
    End Interface

    Public Interface INetFwPolicy
        ReadOnly Property CurrentProfile As INetFwProfile
    End Interface

    Public Interface INetFwProfile
        ReadOnly Property GloballyOpenPorts As INetFwOpenPorts
    End Interface

    Public Interface INetFwOpenPort
        Property Name As String
        Property Port As Integer
        Property Protocol As NET_FW_IP_PROTOCOL_
        Property Enabled As Boolean
    End Interface

    Public Interface INetFwOpenPorts
        Sub Add(Port As INetFwOpenPort)
        Sub Remove(portNumber As Integer, ipProtocol As NET_FW_IP_PROTOCOL_)
        Function Item(portNumber As Integer, ipProtocol As NET_FW_IP_PROTOCOL_) As INetFwOpenPort
    End Interface

    <ProgId("HNetCfg.FwMgr")>
    Public Class FwMgr
        Implements INetFwMgr, INetFwPolicy, INetFwProfile

        Public ReadOnly Property LocalPolicy As INetFwPolicy Implements INetFwMgr.LocalPolicy
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property CurrentProfile As INetFwProfile Implements INetFwPolicy.CurrentProfile
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property GloballyOpenPorts As INetFwOpenPorts Implements INetFwProfile.GloballyOpenPorts
            Get
                Return New OpenPorts
            End Get
        End Property
    End Class

    <ProgId("HNetCfg.FWOpenPort")>
    Public Class FWOpenPort
        Implements INetFwOpenPort
        Public Property Name As String Implements INetFwOpenPort.Name
        Public Property Port As Integer Implements INetFwOpenPort.Port
        Public Property Protocol As NET_FW_IP_PROTOCOL_ = NET_FW_IP_PROTOCOL_.NET_FW_IP_PROTOCOL_TCP Implements INetFwOpenPort.Protocol
        Public Property Enabled As Boolean = True Implements INetFwOpenPort.Enabled
    End Class

    ''' <summary>
    ''' This class is empty in this stub, unlike the firewall's authorized-application object, which
    ''' carries a name, an image path and an enabled flag.
    ''' </summary>
    <ProgId("HNetCfg.FwAuthorizedApplication")>
    Public Class FwAuthorizedApplication
    End Class

    ''' <summary>
    ''' The machine's globally open ports, one line each: port, protocol, enabled, name.
    ''' </summary>
    Friend Class OpenPorts
        Implements INetFwOpenPorts

        Private Shared ReadOnly StateFile As String = Path.Combine(Path.GetTempPath(), "HNetCfg.OpenPorts.txt")

        Private Shared Function Load() As List(Of String())
            Dim list As New List(Of String())
            If File.Exists(StateFile) Then
                For Each line In File.ReadAllLines(StateFile)
                    If line <> "" Then list.Add(line.Split({vbTab}, 4, StringSplitOptions.None))
                Next
            End If
            Return list
        End Function

        Private Shared Sub Save(list As List(Of String()))
            File.WriteAllLines(StateFile, list.ConvertAll(Function(f) String.Join(vbTab, f)))
        End Sub

        Private Shared Function Find(list As List(Of String()), portNumber As Integer, ipProtocol As NET_FW_IP_PROTOCOL_) As Integer
            Return list.FindIndex(Function(f) f(0) = CStr(portNumber) AndAlso f(1) = CStr(CInt(ipProtocol)))
        End Function

        Public Sub Add(Port As INetFwOpenPort) Implements INetFwOpenPorts.Add
            Dim list = Load()
            Dim i = Find(list, Port.Port, Port.Protocol)
            If i >= 0 Then list.RemoveAt(i)
            ' Enabled is always stored as True, so a port added with Enabled set to False comes
            ' back enabled from Item; the firewall keeps the flag it was given.
            list.Add({CStr(Port.Port), CStr(CInt(Port.Protocol)), "True", Port.Name})
            Save(list)
        End Sub

        Public Sub Remove(portNumber As Integer, ipProtocol As NET_FW_IP_PROTOCOL_) Implements INetFwOpenPorts.Remove
            Dim list = Load()
            Dim i = Find(list, portNumber, ipProtocol)
            If i >= 0 Then
                list.RemoveAt(i)
                Save(list)
            End If
        End Sub

        Public Function Item(portNumber As Integer, ipProtocol As NET_FW_IP_PROTOCOL_) As INetFwOpenPort Implements INetFwOpenPorts.Item
            Dim list = Load()
            Dim i = Find(list, portNumber, ipProtocol)
            If i < 0 Then Throw New FileNotFoundException("The system cannot find the file specified. (Exception from HRESULT: 0x80070002)")
            Return New FWOpenPort With {.Port = portNumber, .Protocol = ipProtocol, .Enabled = CBool(list(i)(2)), .Name = list(i)(3)}
        End Function
    End Class

End Namespace
