Imports System.ServiceModel
Imports DriveInterface

''' <summary>
''' Holds the callback context built around CbCallbackClass for server notifications, and the types
''' that describe drive parameters and their access levels.
''' </summary>
Module GlobalVars
    ' Input and output parameters handling
    '------------------------------------

    ' Parameter access levels (used by SearchNextParameter function)
    Public Enum ParamAccessLevel As Byte
        ' Read-only level
        LevelRd
        ' Write level
        LevelRw
    End Enum

    ' Device parameter structure definition
    Public Structure DriveParamStruct
        ' Variable type
        Public Type As DataTypes
        ' Variable size
        Public Size As Byte
        ' Initial value
        Public Value As Object
        ' Minimum authorized value
        Public MinValue As Object
        ' Maximum authorized value
        Public MaxValue As Object
        ' Unit
        Public Unit As String
        ' Name
        Public Name As String
        ' Comment
        Public Comment As String
    End Structure

    ' Device parameter structure definition
    Public Structure ParamStruct
        ' Parameter index (hexa)
        Dim Index As String
        ' Parameter subindex (hexa)
        Dim SubIndex As String
        ' Fields of the dictionary's SubIndex element, as written there
        Dim ParameterName As String
        Dim PDOMapping As String
        Dim Group As String
        Dim SubGroup As String
        Dim ObjectType As String
        ' CANopen type code, such as "0x0007"
        Dim DataType As String
        Dim ObjFlags As String
        Dim SaveType As String
        Dim ModifyFlags As String
        Dim ChangeType As String
        Dim LowLimit As String
        Dim HighLimit As String
        Dim Unit As String
    End Structure

    ' CANopen data type codes, under their dictionary names and their size names
    Public Enum DataTypes As Short
        Integer8 = 2
        Integer16 = 3
        Integer32 = 4
        Unsigned8 = 5
        Unsigned16 = 6
        Unsigned32 = 7
        VisibleString = 9
        OctetString = 10
        ByteCode = 2
        WordCode = 3
        DwordCode = 4
        UByteCode = 5
        UWordCode = 6
        UDwordCode = 7
        StringAsciiCode = 9
        StringHostCode = 10
    End Enum

    ' Server status codes, apart from the SDO abort codes that Fct_ReadPort and Fct_WritePort
    ' may answer instead
    Public Enum ServerReturnCode As UInteger
        ServerOk = 0
        ServerBusy = 1
        ServerError = 2
        ServerWarning = 3
        ServerComError = 4
        ServerDatasNotValid = 5
        ClosingServer = 6
        AbortDeviceNotResponding = 7
        AbortErrorCreatingChannel = 8
        AbortErrorLoadingFirmWare = 9
        AbortErrorLoadingLibrary = 10
        AbortFctNotImplemented = 11
        AbortMaxDevicesReached = 12
        AbortMaxLibrariesReached = 13
        AbortReadingTwiceError = 14
        AbortSequenceTimeOut = 15
    End Enum

    ' Link state, as the communication dialog sets it
    Public Enum CommPeripheralStateEnum As Short
        CommPeripheral_Failed = -1
        CommPeripheral_Stopped = 0
        CommPeripheral_Started = 1
    End Enum

    ' Link of the drive server, as last read from it
    Public CommConfig As CommConfigStruct
    ' Objects of the loaded dictionary
    Public ObjectList() As ParamStruct

    ' Connection with the drive server
    Public myChannelFactory As DuplexChannelFactory(Of IDriveService)
    Public myService As IDriveService
    Public MyClientNumber As Integer
    Public ConnectedOnServer As Boolean
    Public DriveServerStarted As Boolean
    Public DriveConnected As Boolean
    Public DriveServerFeatures As String
    ' Last status answered by the drive server
    Public ReturnCode As ServerReturnCode

    ' Values of the drive server's installation, read from the registry
    Public DriveServerNameKey As String
    Public DriveServerPathKey As String
    Public DictionariesPathKey As String

    ' Callback class
    Friend Callbackservice As New InstanceContext(New CbCallbackClass)

    ' Macro for result displaying on debug window
    Public Sub DisplayResult(ByVal ReturnCode As UInteger)
#If DEBUG Then
        ' This body exists only in Debug builds, so in Release builds the sub does nothing. A code
        ' not listed here prints no name, but the status prefix below is still written.
        Select Case ReturnCode
            Case ServerReturnCode.AbortDeviceNotResponding
                Debug.Write("ABORT_MEM_DEVICE_NOT_RESPONDING ==> ")
            Case ServerReturnCode.AbortErrorCreatingChannel
                Debug.Write("ABORT_ERROR_CREATING_CHANNEL ==> ")
            Case ServerReturnCode.AbortErrorLoadingFirmWare
                Debug.Write("ABORT_MEM_DEVICE_LOADFIRMWARE_ERROR ==> ")
            Case ServerReturnCode.AbortErrorLoadingLibrary
                Debug.Write("ABORT_ERROR_LOADING_LIBRARY 'x' ==> ")
            Case ServerReturnCode.AbortFctNotImplemented
                Debug.Write("ABORT_MEM_FCT_NOT_IMPLEMENTED ==> ")
            Case ServerReturnCode.AbortMaxDevicesReached
                Debug.Write("ABORT_ERROR_MAX_DEVICES_REACHED ==> ")
            Case ServerReturnCode.AbortMaxLibrariesReached
                Debug.Write("ABORT_ERROR_MAX_LIBRARY_REACHED ==> ")
            Case ServerReturnCode.AbortReadingTwiceError
                Debug.Write("SERVER_ERROR_READING_TWICE ==> ")
            Case ServerReturnCode.AbortSequenceTimeOut
                Debug.Write("ABORT_SEQUENCE_TIMEOUT ==> ")
            Case ServerReturnCode.ClosingServer
                Debug.Write("SERVER_STATUS_CLOSING_SERVER ==> ")
            Case ServerReturnCode.ServerBusy
                Debug.Write("SERVER_STATUS_BUSY ==> ")
            Case ServerReturnCode.ServerComError
                Debug.Write("SERVER_COMM_ERROR ==> ")
            Case ServerReturnCode.ServerDatasNotValid
                Debug.Write("SERVER_DATA_INVALID ==> ")
            Case ServerReturnCode.ServerError
                Debug.Write("SERVER_ERROR ==> ")
            Case ServerReturnCode.ServerOk
                Debug.Write("SERVER_STATUS_OK ==> ")
            Case ServerReturnCode.ServerWarning
                Debug.Write("SERVER_WARNING ==> ")
        End Select
        Debug.Write("== Operation Status = ")
        ' Only the four status codes get a description. For abort codes the line ends right after
        ' the prefix.
        Select Case ReturnCode
            Case ServerReturnCode.ServerBusy
                Debug.Write("Server is Busy")
            Case ServerReturnCode.ServerError
                Debug.Write("Server Error")
            Case ServerReturnCode.ServerWarning
                Debug.Write("Server Warning")
            Case ServerReturnCode.ServerOk
                Debug.Write("Server Ok")
        End Select
        ' Ends the line, so each call produces one line in the debug output.
        Debug.Write(vbCrLf)
#End If
    End Sub
End Module
