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
    End Structure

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
