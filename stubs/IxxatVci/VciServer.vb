' Stand-in for the IXXAT CAN adapter driver, a device's driver that is not on this machine. It
' reports one simulated adapter, and opens and closes a CAN channel on it at a supported bit rate.
Namespace IxxatVci

    ''' <summary>
    ''' An adapter as the driver reports it.
    ''' </summary>
    Public Class VciDevice
        Public ReadOnly Description As String
        Public ReadOnly DeviceId As Long

        Public Sub New(ByVal Description As String, ByVal DeviceId As Long)
            Me.Description = Description
            Me.DeviceId = DeviceId
        End Sub
    End Class

    ''' <summary>
    ''' A CAN channel opened on an adapter.
    ''' </summary>
    Public Class VciCanChannel
        Public ReadOnly Device As VciDevice
        Public ReadOnly BitRate As Integer

        Friend Sub New(ByVal Device As VciDevice, ByVal BitRate As Integer)
            Me.Device = Device
            Me.BitRate = BitRate
        End Sub

        Public Sub Close()
            VciServer.OpenDevices.Remove(Device.DeviceId)
        End Sub
    End Class

    Public Module VciServer
        ' Bit rates in kBit/s that the adapter accepts
        Public ReadOnly SupportedBitRates() As Integer = {10, 20, 50, 125, 250, 500, 800, 1000}

        Private ReadOnly Devices() As VciDevice = {New VciDevice("USB-to-CAN simulated adapter", 1)}
        ' Ids of the adapters whose channel is open
        Friend ReadOnly OpenDevices As New List(Of Long)

        Public Function GetDeviceList() As VciDevice()
            Return Devices
        End Function

        ''' <summary>
        ''' Opens the channel of an adapter; throws when the adapter is unknown or already open, or
        ''' when the bit rate is not supported.
        ''' </summary>
        Public Function OpenChannel(ByVal DeviceId As Long, ByVal BitRate As Integer) As VciCanChannel
            Dim Device As VciDevice = Array.Find(Devices, Function(D) D.DeviceId = DeviceId)
            If Device Is Nothing Then Throw New ArgumentException("No IXXAT adapter " & DeviceId)
            If Array.IndexOf(SupportedBitRates, BitRate) < 0 Then Throw New ArgumentException("Bit rate not supported: " & BitRate)
            If OpenDevices.Contains(DeviceId) Then Throw New InvalidOperationException("The adapter is already open")
            OpenDevices.Add(DeviceId)
            Return New VciCanChannel(Device, BitRate)
        End Function
    End Module

End Namespace
