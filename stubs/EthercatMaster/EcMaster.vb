' Stand-in for the EtherCAT master, which is not on this machine. It starts on one of the
' machine's network interfaces, with a connection type and a frame type, and stops again; no
' frame is sent.
Imports System.Net.NetworkInformation

Namespace EthercatMaster

    Public Class EcMaster
        Public Shared ReadOnly ConnectionTypes() As String = {"dynamic", "dynamic_extended"}
        Public Shared ReadOnly FrameTypes() As String = {"Ethernet", "UDP"}

        Public InterfaceName As String
        Public IsStarted As Boolean

        ''' <summary>
        ''' Starts the master; throws when the interface, the connection type or the frame type is
        ''' unknown, or when the master already runs.
        ''' </summary>
        Public Sub Start(ByVal InterfaceName As String, ByVal ConnectionType As String, ByVal FrameType As String)
            If IsStarted Then Throw New InvalidOperationException("The EtherCAT master is already started")
            If Not NetworkInterface.GetAllNetworkInterfaces().Any(Function(N) N.Name = InterfaceName) Then Throw New ArgumentException("No network interface " & InterfaceName)
            If Array.IndexOf(ConnectionTypes, ConnectionType) < 0 Then Throw New ArgumentException("Unknown connection type " & ConnectionType)
            If Array.IndexOf(FrameTypes, FrameType) < 0 Then Throw New ArgumentException("Unknown frame type " & FrameType)
            Me.InterfaceName = InterfaceName
            IsStarted = True
        End Sub

        Public Sub [Stop]()
            IsStarted = False
        End Sub
    End Class

End Namespace
