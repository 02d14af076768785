' Reads and writes drive parameters through the drive server's Fct_ReadPort and Fct_WritePort
' calls, converting between little-endian byte arrays and typed values according to DataTypes.
' Both functions talk to the server only when CommConfig.PeripheralState is
' CommPeripheral_Started; otherwise they return ServerBusy without a call. Each call is repeated
' while the server answers ServerBusy, pumping the UI message loop between attempts, and the last
' status is kept in the shared ReturnCode. A failed answer is reported through FrmInterface, and
' the function then returns ServerError.
Imports System.Threading
Imports System.ServiceModel
Imports DriveInterface

Module CommandHandle
    ' Read access to a peripheral parameter
    '   Input parameters   : NodeId = Node infex for multidrop networks
    '                      : ParamIndex = Parameter index
    '                      : ParamSubIndex = Parameter subindex
    '                      : TypeParam = Parameter type (size and encoding)
    '                      : Timeout = Time out for the query
    '   Output parameters  : Var = Readed value
    '   Function result    : Server status
    Public Function ReadDriveParameter(ByRef NodeId As Short, _
        ByRef ParamIndex As String, ByRef ParamSubIndex As String, _
        ByRef TypeParam As GlobalVars.DataTypes, ByRef Var As Object, _
        Optional ByVal TimeOut As Short = 1) As GlobalVars.ServerReturnCode

        Dim I As Integer
        ' One-element buffer that the server call fills. After a successful read, its upper bound
        ' selects the conversion: if it matches the type's size, a typed value is produced;
        ' otherwise the raw byte array is handed back in Var.
        Dim VxData(0) As Byte

        ' Stays the result when the link is not started, so callers can tell "not attempted" from
        ' ServerError.
        ReadDriveParameter = ServerReturnCode.ServerBusy

        Try
            ' Send command
            If CommConfig.PeripheralState = CommPeripheralStateEnum.CommPeripheral_Started Then
                ReturnCode = ServerReturnCode.ServerBusy
                Do While ReturnCode = ServerReturnCode.ServerBusy
                    ' Lets the UI process messages while polling, which also means other UI
                    ' handlers can run before this call returns.
                    Application.DoEvents()
                    ReturnCode = myService.Fct_ReadPort(MyClientNumber, NodeId, ParamIndex, ParamSubIndex, VxData, TimeOut)
                Loop
                If ReturnCode = ServerReturnCode.ServerOk Then
                    ' Data conversion
                    Select Case TypeParam
                        Case DataTypes.ByteCode
                            ' Signed byte example: 0xF0 reads as 240, which is above 127, so 256
                            ' is subtracted to give -16, then it is stored as SByte.
                            If UBound(VxData) = 0 Then
                                Var = VxData(0)
                                If Var > 127 Then Var -= 256
                                Var = CSByte(Var)
                            Else
                                Var = VxData
                            End If
                        Case DataTypes.UByteCode
                            If UBound(VxData) = 0 Then
                                Var = VxData(0)
                                If Var < 0 Then Var += 256
                                Var = CByte(Var)
                            Else
                                Var = VxData
                            End If
                        Case DataTypes.WordCode
                            If UBound(VxData) = 1 Then
                                ' Bytes are little-endian and the arithmetic is done in Double so
                                ' the sum cannot overflow before the sign step. Example: {0x34,
                                ' 0x12} gives 0x12*256 + 0x34 = 4660; {0xFE, 0xFF} gives 65534,
                                ' which becomes -2 after subtracting 65536.
                                Var = VxData(1) * 256.0 + VxData(0)
                                If Var > 32767 Then Var -= 65536
                                Var = CShort(Var)
                            Else
                                Var = VxData
                            End If
                        Case DataTypes.UWordCode
                            If UBound(VxData) = 1 Then
                                Var = VxData(1) * 256.0 + VxData(0)
                                If Var < 0 Then Var += 65536
                                Var = CUShort(Var)
                            Else
                                Var = VxData
                            End If
                        Case DataTypes.DwordCode
                            If UBound(VxData) = 3 Then
                                ' Same little-endian sum over four bytes. Example: {0xFF, 0xFF,
                                ' 0xFF, 0xFF} gives 4294967295, which is above 2147483647, so
                                ' 4294967296 is subtracted to give -1 as Integer.
                                Var = VxData(3) * 16777216.0 + VxData(2) * 65536.0 + VxData(1) * 256.0 + VxData(0)
                                If Var > 2147483647 Then Var -= 4294967296
                                Var = CInt(Var)
                            Else
                                Var = VxData
                            End If
                        Case DataTypes.UDwordCode
                            If UBound(VxData) = 3 Then
                                Var = VxData(3) * 16777216.0 + VxData(2) * 65536.0 + VxData(1) * 256.0 + VxData(0)
                                If Var < 0 Then Var += 4294967296
                                Var = CUInt(Var)
                            Else
                                Var = VxData
                            End If
                        Case DataTypes.StringAsciiCode, DataTypes.StringHostCode
                            Var = ""
                            ' Each byte becomes one character with that code point, so the string
                            ' has exactly as many characters as bytes returned.
                            For I = 0 To UBound(VxData)
                                Var &= ChrW(CInt(VxData(I)))
                            Next I
                    End Select
                    ReDim VxData(0)
                    ReadDriveParameter = ReturnCode
                Else
                    ' Because the loop above exits only on a non-busy status, any status other
                    ' than ServerError (for example an abort code) goes to DisplayAbort; a plain
                    ' ServerError gets a message naming the index and subindex.
                    If Not ReturnCode = ServerReturnCode.ServerBusy And Not ReturnCode = ServerReturnCode.ServerError Then
                        FrmInterface.DisplayAbort(ReturnCode)
                        ReadDriveParameter = ServerReturnCode.ServerError
                    Else
                        FrmInterface.DisplayMessage("Parameter reading error for index 0x" & ParamIndex & ", subindex 0x" & ParamSubIndex)
                        ReadDriveParameter = ServerReturnCode.ServerError
                    End If
                End If
            End If
        Catch
            ' Any exception lands here, including a conversion overflow or a failing server call,
            ' and is reported like a server error.
            FrmInterface.DisplayMessage("Parameter reading error for index 0x" & ParamIndex & ", subindex 0x" & ParamSubIndex)
            ReadDriveParameter = ServerReturnCode.ServerError
        End Try
    End Function

    ' Write acces to a peripheral parameter
    '   Input parameters  : NodeId = Node infex for multidrop networks
    '                     : ParamIndex = Parameter index
    '                     : ParamSubIndex = Parameter subindex
    '                     : TypeParam = Parameter type (size and encoding)
    '                     : DataToWrite = Data to write
    '                     : Timeout = Time out for the query
    '   Output parameters : none
    '   Function result   : Server status
    Public Function WriteDriveParameter(ByRef NodeId As Short, _
            ByRef ParamIndex As String, ByRef ParamSubindex As String, _
            ByRef TypeParam As GlobalVars.DataTypes, ByRef DataToWrite As Object, _
            Optional ByVal TimeOut As Short = 1) As GlobalVars.ServerReturnCode

        ' Value casting
        Dim VxData(0) As Byte
        Dim I As Integer

        ' Data conversion
        Try
            ' Conversion runs before the link state is checked, so a bad value raises the error
            ' message even when the peripheral is stopped. A type not listed leaves VxData as a
            ' single zero byte, which is then sent.
            Select Case TypeParam
                Case DataTypes.ByteCode
                    ' An array is sent as given; its length is not checked against the parameter
                    ' type.
                    If IsArray(DataToWrite) Then
                        VxData = CType(DataToWrite, Byte())
                    Else
                        ReDim VxData(0)
                        ' And 255 keeps the low byte, so -16 becomes 240 (0xF0), matching the read
                        ' side's conversion.
                        VxData(0) = CByte(DataToWrite And 255)
                    End If
                Case DataTypes.UByteCode
                    If IsArray(DataToWrite) Then
                        VxData = CType(DataToWrite, Byte())
                    Else
                        If DataToWrite < 0 Then DataToWrite += 256
                        ReDim VxData(0)
                        VxData(0) = CByte(DataToWrite And 255)
                    End If
                Case DataTypes.WordCode
                    If IsArray(DataToWrite) Then
                        VxData = CType(DataToWrite, Byte())
                    Else
                        ReDim VxData(1)
                        VxData(0) = CByte(DataToWrite And 255)
                        ' Little-endian split: 4660 gives 0x34 then 0x12. A negative value works
                        ' through two's complement: -2 gives 0xFE then 0xFF.
                        VxData(1) = CByte((DataToWrite >> 8) And 255)
                    End If
                Case DataTypes.UWordCode
                    If IsArray(DataToWrite) Then
                        VxData = CType(DataToWrite, Byte())
                    Else
                        ReDim VxData(1)
                        ' A negative value is first lifted into the unsigned range: -2 becomes
                        ' 65534, which is sent as 0xFE, 0xFF.
                        If DataToWrite < 0 Then DataToWrite += 65536
                        VxData(0) = CByte(DataToWrite And 255)
                        VxData(1) = CByte((DataToWrite >> 8) And 255)
                    End If
                Case DataTypes.DwordCode
                    If IsArray(DataToWrite) Then
                        VxData = CType(DataToWrite, Byte())
                    Else
                        ReDim VxData(3)
                        VxData(0) = CByte(DataToWrite And 255)
                        VxData(1) = CByte((DataToWrite >> 8) And 255)
                        VxData(2) = CByte((DataToWrite >> 16) And 255)
                        VxData(3) = CByte((DataToWrite >> 24) And 255)
                    End If
                Case DataTypes.UDwordCode
                    If IsArray(DataToWrite) Then
                        VxData = CType(DataToWrite, Byte())
                    Else
                        ReDim VxData(3)
                        ' Adding 4294967296 moves a negative value into the unsigned range, for
                        ' example -1 becomes 4294967295, which is sent as four 0xFF bytes.
                        If DataToWrite < 0 Then DataToWrite += 4294967296
                        VxData(0) = CByte(DataToWrite And 255)
                        VxData(1) = CByte((DataToWrite >> 8) And 255)
                        VxData(2) = CByte((DataToWrite >> 16) And 255)
                        VxData(3) = CByte((DataToWrite >> 24) And 255)
                    End If
                Case DataTypes.StringAsciiCode, DataTypes.StringHostCode
                    ' One byte is sent per character, taken from Asc. An empty string gives ReDim
                    ' VxData(-1), which produces a zero-length array.
                    ReDim VxData(Len(DataToWrite) - 1)
                    For I = 0 To Len(DataToWrite) - 1
                        VxData(I) = CByte(Asc(Mid(CStr(DataToWrite), I + 1, 1)))
                    Next I
            End Select

            ' Default result if the link is not started, mirroring ReadDriveParameter.
            WriteDriveParameter = ServerReturnCode.ServerBusy
            ' Send command
            If CommConfig.PeripheralState = CommPeripheralStateEnum.CommPeripheral_Started Then
                ReturnCode = ServerReturnCode.ServerBusy
                Do While ReturnCode = ServerReturnCode.ServerBusy
                    Application.DoEvents()
                    ReturnCode = myService.Fct_WritePort(MyClientNumber, NodeId, ParamIndex, ParamSubindex, VxData, TimeOut)
                Loop
                ' Error classification here is the same as in ReadDriveParameter, so callers can
                ' rely on ServerOk or ServerError once the server has been reached.
                If Not ReturnCode = ServerReturnCode.ServerOk Then
                    If Not ReturnCode = ServerReturnCode.ServerBusy And Not ReturnCode = ServerReturnCode.ServerError Then
                        FrmInterface.DisplayAbort(ReturnCode)
                        WriteDriveParameter = ServerReturnCode.ServerError
                    Else
                        FrmInterface.DisplayMessage("Parameter writing error for index 0x" & ParamIndex & ", subindex 0x" & ParamSubindex)
                        WriteDriveParameter = ServerReturnCode.ServerError
                    End If
                Else
                    WriteDriveParameter = ServerReturnCode.ServerOk
                End If
            End If
        Catch
            ' Catches conversion failures, such as a value that will not fit in a byte or a
            ' non-byte array, as well as failures of the server call.
            FrmInterface.DisplayMessage("Parameter writing error for index 0x" & ParamIndex & ", subindex 0x" & ParamSubindex)
            WriteDriveParameter = ServerReturnCode.ServerError
        End Try
    End Function

End Module
