' Windows Forms client that works a remote drive server over a duplex WCF TCP channel and, through
' it, reads and writes objects and files on a drive node chosen by number. The buttons must be
' used in order, and the button handlers check shared flags to enforce it: start the server
' process (DriveServerStarted), connect and register a client number (ConnectedOnServer), have a
' started communication peripheral (CommConfig.PeripheralState), then connect to the node
' (DriveConnected). Connecting to the node reads the drive's version, picks the matching XML
' dictionary from the folder named in the registry and loads its objects into CboSelectObject,
' whose Tag array holds one dictionary entry per item. Object reads and writes and the file list,
' read, write and delete all go through CommandHandle, address the node from Cbo_Node and leave
' their status in the shared ReturnCode, while DisplayMessage collects the progress text.
Imports System.ServiceModel
Imports System.Xml
Imports System.IO

Public Class FrmInterface

    ''' <summary>
    ''' Counts the messages shown since the log last restarted. DisplayMessage treats a count of 1
    ''' as "replace the box content" and resets the count to 0 after 10000, so the log is cleared on
    ''' the message that follows.
    ''' </summary>
    Public NbMessages As Double

#Region "Loading the form"
    ''' <summary>
    ''' Reads the server name, executable path and dictionary folder from HKEY_USERS\.Default before
    ''' any other handler can use them. If the key is missing, OpenSubKey returns Nothing, GetValue
    ''' then throws, and the application ends at once.
    ''' </summary>
    Private Sub FrmInterface_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim MyRegistry As Microsoft.Win32.RegistryKey
        Dim NodeNumber As Integer

        ' Gets data from registry
        '------------------------
        Try
            MyRegistry = Microsoft.Win32.Registry.Users.OpenSubKey(".Default\Software\DriveServer\Infos")

            DriveServerNameKey = MyRegistry.GetValue("DriveServerName")
            DriveServerPathKey = MyRegistry.GetValue("DriveServerPath")
            DictionariesPathKey = MyRegistry.GetValue("DictionariesPath")

        Catch ex As Exception
            ' End stops the process immediately, so no form closing events run and nothing after
            ' this point in the handler executes.
            MsgBox("The drive server is not installed!", MsgBoxStyle.Critical)
            End
        End Try

        ' Initializes the combo list of Node ID
        '--------------------------------------
        For NodeNumber = 1 To 255
            ' Node numbers 1 to 255 are offered. Every drive call later converts Cbo_Node.Text
            ' back to a Short as the physical address.
            Cbo_Node.Items.Add(NodeNumber)
        Next
        ' Selecting index 0 makes node 1 the default, so the combo never starts empty.
        Cbo_Node.SelectedIndex = 0

    End Sub
#End Region

#Region "Quit button"
    ''' <summary>
    ''' When registered on the server, removes this client's reference first. A return of 0 is taken
    ''' as the last client gone, so the server process is killed after the channel is aborted. The
    ''' channel is aborted rather than closed in both cases.
    ''' </summary>
    Public Sub Btn_Quit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Quit.Click
        Dim ReturnValue As SByte

        If ConnectedOnServer = True Then
            ' Trying to dispose the client reference on the drive server
            ' in case of the last client, closing the drive server if there is no error reading the device
            ReturnValue = myService.Fct_RemoveClientReference(MyClientNumber)
            If ReturnValue = 0 Then
                myChannelFactory.Abort()
                KillDriveServerProcess()
            Else
                myChannelFactory.Abort()
            End If

        End If
        End ' Ends the application
    End Sub
#End Region

#Region "Displaying messages"
    ''' <summary>
    ''' Appends one line to Txt_Messages, separated by CR LF, and scrolls to it. Example: the first
    ''' call after start sets the text to the message alone. The 10000th call appends and resets
    ''' NbMessages to 0, so call 10001 counts as 1 and replaces the whole text. Refresh repaints at
    ''' once, so lines show even while the calling handler keeps the UI thread busy, as the file
    ''' handlers do with their one-second sleeps.
    ''' </summary>
    Public Sub DisplayMessage(ByRef Message As String)

        NbMessages = NbMessages + 1
        If NbMessages = 1 Then
            Me.Txt_Messages.Text = Message
        Else
            Me.Txt_Messages.Text = Me.Txt_Messages.Text & Chr(13) & Chr(10) & Message
        End If
        Me.Txt_Messages.Refresh()
        ' Moving the caret to the end of the text and scrolling to it keeps the newest line in
        ' view.
        Me.Txt_Messages.SelectionStart = Me.Txt_Messages.TextLength
        Me.Txt_Messages.ScrollToCaret()
        If NbMessages = 10000 Then
            NbMessages = 0
        End If

    End Sub
    ''' <summary>
    ''' Turns a numeric abort code into its text and logs it through DisplayMessage. The match is
    ''' exact on the whole 32-bit value. A code not listed leaves SDOMessage empty, so an empty line
    ''' is appended.
    ''' </summary>
    Public Sub DisplayAbort(ByVal AbortCode As UInteger)
        Dim SDOMessage As String
        SDOMessage = ""

        Select Case AbortCode
            Case &H5030000
                SDOMessage = "Abort message: Toggle bit not alternated"
            Case &H5040000
                SDOMessage = "Abort message: SDO protocol timed out"
            Case &H5040001
                SDOMessage = "Abort message: Client/Server command specifier not valid or unknow"
            Case &H5040002
                SDOMessage = "Abort message: Invalid block size"
            Case &H5040003
                SDOMessage = "Abort message: Invalid sequence number"
            Case &H5040004
                SDOMessage = "Abort message: CRC error"
            Case &H5040005
                SDOMessage = "Abort message: Out of memory"
            Case &H6010000
                SDOMessage = "Abort message: Unsupported access to an object"
            Case &H6010001
                SDOMessage = "Abort message: Attempt to read a write only object"
            Case &H6010002
                SDOMessage = "Abort message: Attempt to write a read only object"
            Case &H6020000
                SDOMessage = "Abort message: Object does not exist in the object dictionary"
            Case &H6040041
                SDOMessage = "Abort message: Object cannot be mapped in the PDO"
            Case &H6040042
                SDOMessage = "Abort message: The number and length of the objects to be mapped would exceed PDO length"
            Case &H6040043
                SDOMessage = "Abort message: General parameter incompatibility reason"
            Case &H6040047
                SDOMessage = "Abort message: General internal incompatibility in the device"
            Case &H6060000
                SDOMessage = "Abort message: Acces failed due to an hardware error"
            Case &H6070010
                SDOMessage = "Abort message: Data type does not match, length of service parameter does not match"
            Case &H6070012
                SDOMessage = "Abort message: Data type does not match, length of service parameter too high"
            Case &H6070013
                SDOMessage = "Abort message: Data type does not match, length of service parameter too low"
            Case &H6090011
                SDOMessage = "Abort message: Sub-index does not exist"
            Case &H6090030
                SDOMessage = "Abort message: Value range of parameter exceeded"
            Case &H6090031
                SDOMessage = "Abort message: Value of parameter written too high"
            Case &H6090032
                SDOMessage = "Abort message: Value of parameter written too low"
            Case &H6090036
                SDOMessage = "Abort message: Maximum value is less than minimum value"
            Case &H8000000
                SDOMessage = "Abort message: General error"
            Case &H8000020
                SDOMessage = "Abort message: Data cannot be transferred or stored to the application"
            Case &H8000021
                SDOMessage = "Abort message: Data cannot be transferred or stored to the application because of local control"
            Case &H8000022
                SDOMessage = "Abort message: Data cannot be transferred or stored to the application because of the present device state"
            Case &H8000023
                SDOMessage = "Abort message: Object dictionary dynamic generation fails or no object dictionary is present"
        End Select

        DisplayMessage(SDOMessage)
    End Sub
#End Region

#Region "Connection with the server"
    ''' <summary>
    ''' Toggles the connection on ConnectedOnServer. Connecting builds a duplex channel whose
    ''' callbacks go to a new CbCallbackClass instance, then registers to get MyClientNumber. WCF
    ''' opens the channel on its first call, so a server that is not listening usually shows up as
    ''' an exception from Fct_AddClientReference rather than from CreateChannel. Disconnecting
    ''' unregisters and, when the server returns 0, also kills the server process. Both disconnect
    ''' outcomes reset the local state in the same way.
    ''' </summary>
    Private Sub Btn_ServerConnectDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_ServerConnectDisconnect.Click
        Dim CallbackContext As InstanceContext
        Dim ReturnValue As SByte
        Dim Ex As Exception

        If DriveServerStarted = False Then
            MsgBox("The drive server is not available!" & Chr(13) & Chr(10) & "Please, start the drive server service before.", MsgBoxStyle.Information)
            Exit Sub
        End If

        If ConnectedOnServer = False Then
            ' Connection
            '-----------
            Try
                ' Creates a new duplex TCP channel
                CallbackContext = New InstanceContext(New CbCallbackClass)
                ' The endpoint name must match a client endpoint in the application configuration
                ' file, which supplies the address and binding.
                myChannelFactory = New DuplexChannelFactory(Of DriveInterface.IDriveService)(CallbackContext, "NetTcpBinding_IDriveService")

                ' Opens the TCP connection
                myService = myChannelFactory.CreateChannel() ' Creates the connection

                ' Adds reference on the client
                MyClientNumber = myService.Fct_AddClientReference(False)

                ' Changes the button status
                ConnectedOnServer = True
                Btn_ServerConnectDisconnect.Text = "Disconnect from the drive server"
                DisplayMessage("Connection with the drive server OK (client number = " & MyClientNumber & ")")

            Catch Ex
                ' Any failure in the Try block, including the registration call, is reported as
                ' the server being unavailable and leaves ConnectedOnServer False.
                DisplayMessage("The drive server is not available!")
                DisplayMessage("Please, start the drive server service before.")
                myChannelFactory.Abort() ' Closes the TCP connection
                ConnectedOnServer = False
            End Try
            Exit Sub

        Else
            ' Disconnection
            ' Trying to dispose the client reference on the drive server
            ' in case of the last client, closing the drive server
            ReturnValue = myService.Fct_RemoveClientReference(MyClientNumber)

            ' A return of 0 is treated as this being the last client, the only case in which the
            ' server process is also killed. Any other value only drops the local channel.
            If ReturnValue = 0 Then
                myChannelFactory.Abort()
                ConnectedOnServer = False
                MyClientNumber = 0
                Btn_ServerConnectDisconnect.Text = "Connect the drive server"
                DisplayMessage("Disconnection with the drive server OK")
                KillDriveServerProcess()
            Else
                myChannelFactory.Abort()
                ConnectedOnServer = False
                MyClientNumber = 0
                Btn_ServerConnectDisconnect.Text = "Connect the drive server"
                DisplayMessage("Disconnection with the drive server OK")
            End If

            Exit Sub
        End If
    End Sub
#End Region

#Region "Read server features"
    ''' <summary>
    ''' Stores the server's feature data in DriveServerFeatures without displaying it. Only the
    ''' server-started and connected flags are checked here, not the peripheral or the node.
    ''' </summary>
    Private Sub Btn_ReadServerFeatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_ReadServerFeatures.Click

        If DriveServerStarted = False Then
            MsgBox("The drive server is not available!" & Chr(13) & Chr(10) & "Please, start the drive server service before.", MsgBoxStyle.Information)
            Exit Sub
        End If
        If ConnectedOnServer = False Then
            MsgBox("Please, connect to the drive server before", MsgBoxStyle.Information)
            Exit Sub
        End If
        DriveServerFeatures = myService.Fct_ReadServerFeatures

    End Sub
#End Region

#Region "Connection with the node ID"
    ''' <summary>
    ''' Toggles DriveConnected. Connecting first refreshes CommConfig from the server and requires a
    ''' started peripheral. It then reads the drive's version word, finds a dictionary file for it,
    ''' and loads the object list and the file list. The flag is set only when a dictionary was
    ''' found. Disconnecting makes no call to the drive; it only clears the object selection, the
    ''' fields and the labels.
    ''' </summary>
    Private Sub Btn_NodeConnectDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_NodeConnectDisconnect.Click
        Dim PhysicalAddress As Short
        Dim Index, SubIndex As String
        Dim DataType As DataTypes
        Dim RemoteFirmwareVersion As UInteger
        Dim RemoteFirmwareVersionString, DictionaryShortFileName As String
        Dim DictionaryFileName As String
        ' IF the client is not connected on the drive server, quit the sub
        If ConnectedOnServer = False Then
            MsgBox("Please, connect to the drive server before")
            Exit Sub
        End If

        ' Reads the communication configuration
        '--------------------------------------
        myService.Sub_ReadCommConfig(CommConfig.PeripheralType, CommConfig.PeripheralInfos, CommConfig.PeripheralState)
        ' This fresh read of CommConfig is what later lets Btn_Read and Btn_Write check the
        ' peripheral state without calling the server.
        If CommConfig.PeripheralState <> CommPeripheralStateEnum.CommPeripheral_Started Then
            MsgBox("Please, configure the communication before")
            Exit Sub
        End If

        ' Select Node ID in the ComboBox
        '--------------------------------
        If DriveConnected = False Then
            ' Connection
            '-----------
            PhysicalAddress = Cbo_Node.Text
            Index = "5F80"
            SubIndex = "5"
            DataType = DataTypes.Unsigned32
            ReturnCode = CommandHandle.ReadDriveParameter(PhysicalAddress, Index, SubIndex, DataType, RemoteFirmwareVersion, 1)
            ' A version read that does not return ServerOk leaves DriveConnected False and
            ' displays nothing here.
            If ReturnCode = ServerReturnCode.ServerOk Then
                ' Drive firmware version read OK
                RemoteFirmwareVersionString = Hex(RemoteFirmwareVersion)
                ' Pads the hex text to eight digits, the form SearchCompatibleDictionary expects.
                ' Example: &H8010005 gives "8010005" from Hex and "08010005" after padding.
                RemoteFirmwareVersionString = StrDup(8 - Len(RemoteFirmwareVersionString), "0") & RemoteFirmwareVersionString
                DisplayMessage("Drive dictionary version: " & RemoteFirmwareVersionString)

                ' Searches  compatible dictionary
                DictionaryFileName = SearchCompatibleDictionary(RemoteFirmwareVersionString)
                If DictionaryFileName <> "" Then
                    ' A dictonary file is available
                    DictionaryShortFileName = Path.GetFileName(DictionaryFileName)
                    Lbl_DictionaryVersion.Text = "Dictionary version: 0x" & RemoteFirmwareVersionString
                    Lbl_DictionaryFile.Text = "Compatible dictionary file name: " & DictionaryShortFileName
                    ' DriveConnected is set before the lists load because FileListRefresh does
                    ' nothing while it is False.
                    DriveConnected = True
                    Btn_NodeConnectDisconnect.Text = "Disconnect from the drive"
                    InitialiseObjectList(DictionaryFileName)
                    ' Updates the file list
                    FileListRefresh()
                Else
                    ' No compatible dictionary found
                    DisplayMessage("A compatible dictionary file does not exist in the library!")
                End If

            End If
        Else
            ' Disconnection
            '--------------
            DriveConnected = False
            Btn_NodeConnectDisconnect.Text = "Connect to the drive"
            CboSelectObject.Items.Clear()
            CboSelectObject.Text = ""
            Txt_Data.Text = ""
            Txt_Index.Text = ""
            Txt_SubIndex.Text = ""
            Lbl_DictionaryVersion.Text = "..."
            Lbl_DictionaryFile.Text = "..."
            Lbl_Type.Text = "..."
        End If


    End Sub
#End Region

#Region "Read a SDO"
    ''' <summary>
    ''' Reads the object whose index and subindex are in Txt_Index and Txt_SubIndex, using the data
    ''' type of the entry selected in CboSelectObject. The guards run in order: server connection,
    ''' started peripheral, a selected object, then the node connection. An array or a missing value
    ''' shows as an empty field, a string as it is, and a number in decimal or, through Hex, in
    ''' hexadecimal according to Opt_Dec.
    ''' </summary>
    Private Sub Btn_Read_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Read.Click
        Dim PhysicalAddress As Short
        Dim DataType As DataTypes
        Dim Data As Object
        Dim RetrievedType As Object

        ' Starting from Nothing lets the check after the call treat an unset result as a failed
        ' read.
        Data = Nothing
        ' No connection with the drive server
        '=====================================
        If ConnectedOnServer = False Then
            MsgBox("Please, connect to the drive server before", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' No communication configured
        '=============================
        If CommConfig.PeripheralState <> CommPeripheralStateEnum.CommPeripheral_Started Then
            MsgBox("Please, configure the communication before", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' No object selected
        '===================
        If CboSelectObject.Text = "" Then
            MsgBox("Please select an object to read", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' No Node ID selected 
        '====================
        If DriveConnected = False Then
            MsgBox("Please select a NodeID before", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' Read the selected object
        '=========================
        ' Gets the data type of the object
        RetrievedType = CboSelectObject.Tag(CboSelectObject.SelectedIndex).datatype
        ' Tag is an array indexed like the combo items and is reached by late binding. The
        ' dictionary DataType text must match one of these literals exactly; otherwise DataType
        ' keeps its default value.
        If RetrievedType = "0x0002" Then
            DataType = DataTypes.Integer8
        ElseIf RetrievedType = "0x0003" Then
            DataType = DataTypes.Integer16
        ElseIf RetrievedType = "0x0004" Then
            DataType = DataTypes.Integer32
        ElseIf RetrievedType = "0x0005" Then
            DataType = DataTypes.Unsigned8
        ElseIf RetrievedType = "0x0006" Then
            DataType = DataTypes.Unsigned16
        ElseIf RetrievedType = "0x0007" Then
            DataType = DataTypes.Unsigned32
        ElseIf RetrievedType = "0x0009" Then
            DataType = DataTypes.VisibleString
        ElseIf RetrievedType = "0x000A" Then
            DataType = DataTypes.OctetString
        End If

        ' Reads the parameter
        PhysicalAddress = Cbo_Node.Text
        ' The index and subindex come from the text boxes rather than from the dictionary entry,
        ' so an object can also be addressed by typing. The key filter on those boxes accepts only
        ' hex digits.
        ReturnCode = CommandHandle.ReadDriveParameter(PhysicalAddress, Txt_Index.Text, Txt_SubIndex.Text, DataType, Data, 1)

        ' Displays the result
        '====================

        ' If array, or no value after a failed read -> nothing displayed
        If IsArray(Data) Or IsNothing(Data) Then
            Txt_Data.Text = ""
            Exit Sub
        End If

        ' String object ?
        '----------------
        If DataType = DataTypes.OctetString Or DataType = DataTypes.VisibleString Then
            ' String types are shown as returned, whatever option is chosen, because the decimal
            ' and hex switches do not apply to them.
            Txt_Data.Text = Data
            Exit Sub
        End If

        ' Numeric object
        '---------------
        If Opt_Dec.Checked = True Then
            ' Decimal format
            Txt_Data.Text = Data
        Else
            ' Hexadecimal format
            Txt_Data.Text = Hex(Data)
        End If
    End Sub
#End Region

#Region "Write a object"

    ''' <summary>
    ''' Writes the text of Txt_Data to the object addressed by Txt_Index and Txt_SubIndex, with the
    ''' same guards as Btn_Read and the same dictionary type mapping. Strings go as typed. Numbers
    ''' go through Val, which reads the leading number and ignores the rest: "12abc" is sent as 12
    ''' and "abc" as 0. In hex mode the spaces are removed first, so "12 34" becomes "&amp;h1234",
    ''' which Val reads as 4660.
    ''' </summary>
    Private Sub Btn_Write_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Write.Click
        Dim PhysicalAddress As Short
        Dim Data As Object
        Dim RetrievedType As Object
        Dim DataType As DataTypes

        ' No connection with the drive server
        '=====================================
        If ConnectedOnServer = False Then
            MsgBox("Please, connect to the drive server before", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' No communication configured
        '=============================
        If CommConfig.PeripheralState <> CommPeripheralStateEnum.CommPeripheral_Started Then
            MsgBox("Please, configure the communication before", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' No object selected
        '===================
        If CboSelectObject.Text = "" Then
            MsgBox("Please select an object to write", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' No Node ID selected
        '====================
        If DriveConnected = False Then
            MsgBox("Please select a NodeID before", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' Date entry
        '===========
        Try

            ' Gets the data type of the object
            RetrievedType = CboSelectObject.Tag(CboSelectObject.SelectedIndex).datatype
            If RetrievedType = "0x0002" Then
                DataType = DataTypes.Integer8
            ElseIf RetrievedType = "0x0003" Then
                DataType = DataTypes.Integer16
            ElseIf RetrievedType = "0x0004" Then
                DataType = DataTypes.Integer32
            ElseIf RetrievedType = "0x0005" Then
                DataType = DataTypes.Unsigned8
            ElseIf RetrievedType = "0x0006" Then
                DataType = DataTypes.Unsigned16
            ElseIf RetrievedType = "0x0007" Then
                DataType = DataTypes.Unsigned32
            ElseIf RetrievedType = "0x0009" Then
                DataType = DataTypes.VisibleString
            ElseIf RetrievedType = "0x000A" Then
                DataType = DataTypes.OctetString
            End If
            ' Writes the parameter
            If DataType = DataTypes.OctetString Or DataType = DataTypes.VisibleString Then
                ' String object
                Data = Txt_Data.Text
            ElseIf Opt_Dec.Checked = True Then
                ' Decimal format
                Data = Val(Txt_Data.Text)
            Else
                ' Hexadecimal format
                Data = Val("&h" & Replace(Txt_Data.Text, " ", ""))

            End If

            PhysicalAddress = Cbo_Node.Text
            ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Txt_Index.Text, Txt_SubIndex.Text, DataType, Data, 1)

        Catch
            ' The Catch covers exceptions raised anywhere in the block, including a node text that
            ' cannot convert to a Short and failures inside the write call. All of them are
            ' reported as a data format problem.
            MsgBox("The format of data field is not correct")
            Exit Sub
        End Try

    End Sub

#End Region

#Region "Search for the compatible dictionnary"
    ''' <summary>
    ''' Finds the dictionary XML for an eight-hex-digit version in the DictionariesPathKey folder,
    ''' trying the newest matching file name first. It returns the file's full path, or an empty
    ''' string when no file exists or a step fails. The branch taken depends on the first four
    ''' digits and on the next two.
    ''' </summary>
    Private Function SearchCompatibleDictionary(ByVal DictionnaryVersion As String) As String

        On Error GoTo Exception
        Dim DictionaryPossibleFileName As String ' Test file name
        Dim Compteur As Integer
        Dim VersionMillieme As Integer ' Indice de version (exemple : 08010005 => 0801)
        Dim VersionCentieme As Integer
        Dim VersionUnite As Integer
        Dim DictionnaryMainVersion, ModifVersion, MiddleVersion As String

        ' The empty result is what the caller tests to report that no compatible dictionary
        ' exists.
        SearchCompatibleDictionary = ""

        DictionnaryMainVersion = Mid(DictionnaryVersion, 1, 4)
        ' If the first four characters are not hex, CInt fails and control jumps to the Exception
        ' label, which logs an error and returns the empty result.
        VersionMillieme = CInt("&h" & DictionnaryMainVersion)
        MiddleVersion = Mid(DictionnaryVersion, 5, 2)

        ' A main version of &H200, or of at most &H102, accepts only the exact file. Example:
        ' "01020007" looks for 0x01020007.xml and nothing else.
        If VersionMillieme = &H200 Or VersionMillieme <= &H102 Then
            If My.Computer.FileSystem.FileExists(DictionariesPathKey & "\" & "0x" & DictionnaryVersion & ".xml") = True Then
                ' File name exists -> returns dictionnary file name
                Return DictionariesPathKey & "\" & "0x" & DictionnaryVersion & ".xml"
            End If
        ElseIf MiddleVersion = "80" Then
            ' Structure change -> the 3th field of the version indicates the new modification index)
            ModifVersion = Mid(DictionnaryVersion, 5, 2)
            ' Example: "08F68002" keeps "80" as ModifVersion and counts the last two digits down
            ' from 2 to 0. It tries 0x08F68002.xml, then 0x08F68001.xml, then 0x08F68000.xml.
            Dim LowVersion As String = Mid(DictionnaryVersion, 7, 2)
            VersionCentieme = CInt("&h" & LowVersion)
            For Compteur = VersionCentieme To 0 Step -1
                ' Verifies if the dictionnary exists in the dictionnaries folder
                If Compteur < 0 Then
                    GoTo Exception
                End If
                ' The counter is padded back to two hex digits, so a counter of 10 gives "0A".
                DictionaryPossibleFileName = "0x" & DictionnaryMainVersion & ModifVersion & StrDup(2 - Len(Hex(Compteur)), "0") & Hex(Compteur) & ".xml" ' Format : 0x08F68002.xml
                If My.Computer.FileSystem.FileExists(DictionariesPathKey & "\" & DictionaryPossibleFileName) = True Then
                    ' File name found -> returns dictionary file name
                    Return DictionariesPathKey & "\" & DictionaryPossibleFileName
                End If
            Next Compteur
        Else
            ' Modification of the Middle Version (4 firsts fields of the version)
            Dim LowVersion As String = Mid(DictionnaryVersion, 7, 4)
            ' Mid from position 7 returns only the two characters left, so the counter starts from
            ' the last byte. Example: "08F60012" gives 18, and the names tried run from
            ' 0x08F60012.xml down to 0x08F60000.xml, each padded to four digits.
            VersionUnite = CInt("&h" & LowVersion)
            For Compteur = VersionUnite To 0 Step -1
                ' Verifies if the dictionnary exists in the dictionnaries folder
                If Compteur < 0 Then
                    GoTo Exception
                End If
                DictionaryPossibleFileName = "0x" & DictionnaryMainVersion & StrDup(4 - Len(Hex(Compteur)), "0") & Hex(Compteur) & ".xml"
                If My.Computer.FileSystem.FileExists(DictionariesPathKey & "\" & DictionaryPossibleFileName) = True Then
                    ' File name found -> returns dictionary file name
                    Return DictionariesPathKey & "\" & DictionaryPossibleFileName
                End If
            Next Compteur
        End If
        ' Reaching this point means no candidate file existed, so the empty result set at the
        ' start is returned.
        Exit Function

Exception:
        DisplayMessage("Error during the compatible file dictionary search procedure!")
        Exit Function

    End Function
#End Region

#Region "Initialisation of the object list"
    ''' <summary>
    ''' Loads the dictionary XML into ObjectList and fills CboSelectObject with one item per entry,
    ''' keeping the entry itself at the same position in the combo's Tag array. Each Index element
    ''' supplies its first child's text as the index. Each of its children that has child nodes
    ''' becomes one entry, with that child's first child text as the subindex and its named child
    ''' elements copied into the matching fields. Doc.Load throws on a missing or malformed file
    ''' before ObjectList or the combo are touched.
    ''' </summary>
    Private Sub InitialiseObjectList(ByVal Dictionaryfilepath As String)
        Dim Doc As New XmlDocument
        Dim NoeudEnfant, SousNoeudEnfant As XmlNode
        Dim ListeNoeuds, ListeSousIndexes As XmlNodeList
        Dim ID As Integer
        Dim IndexValue, SubIndexValue, MainNodeValue, SubNodeValue As String
        Dim Index, CompteurSubIndex As Integer

        ' Loads the XML dictionary file
        Doc.Load(Dictionaryfilepath)

        CompteurSubIndex = 0

        ListeNoeuds = Doc.DocumentElement.GetElementsByTagName("Index")
        ListeSousIndexes = Doc.DocumentElement.GetElementsByTagName("SubIndex")
        ' ObjectList gets one slot per SubIndex element in the whole document, so the entries
        ' counted below must not exceed that number.
        ReDim ObjectList(ListeSousIndexes.Count - 1)

        ' Empties the combo object list
        CboSelectObject.Items.Clear()
        CompteurSubIndex = 0

        ' Parse, in the XML file, all the nodes with the name Index
        '----------------------------------------------------------
        For Each NoeudEnfant In ListeNoeuds
            ' FirstChild is taken to be the element that holds the index text.
            IndexValue = NoeudEnfant.FirstChild.InnerText
            ' Within each Index nodes, parses all nodes with the name SubIndex
            '-----------------------------------------------------------------
            For Each SousNoeudEnfant In NoeudEnfant

                If SousNoeudEnfant.HasChildNodes = True Then
                    SubIndexValue = SousNoeudEnfant.FirstChild.InnerText

                    ' Puts Indexvalue and SubIndexValue in hexadecimal format
                    MainNodeValue = Replace(IndexValue, " ", "")
                    ' Spaces and line breaks are removed, so "0x 5F80" followed by a line break
                    ' becomes "0x5F80". CR LF is removed before a lone LF. The "0x" prefix is kept
                    ' because Txt_IndexOrSubIndex_KeyUp matches against it.
                    MainNodeValue = Replace(MainNodeValue, vbCrLf, "")
                    MainNodeValue = Replace(MainNodeValue, vbLf, "")
                    ObjectList(CompteurSubIndex).Index = MainNodeValue

                    SubNodeValue = Replace(SubIndexValue, " ", "")
                    SubNodeValue = Replace(SubNodeValue, vbCrLf, "")
                    SubNodeValue = Replace(SubNodeValue, vbLf, "")
                    ObjectList(CompteurSubIndex).SubIndex = SubNodeValue

                    ' Stores the other parameters of the object of the actual SubIndex node
                    For Each EnfantLocal As XmlNode In SousNoeudEnfant.ChildNodes
                        ' Element names are matched exactly by LocalName. Other children are
                        ' ignored, and a name missing from an entry leaves that field unset.
                        If EnfantLocal.LocalName = "ParameterName" Then
                            ObjectList(CompteurSubIndex).ParameterName = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "PDOMapping" Then
                            ObjectList(CompteurSubIndex).PDOMapping = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "Group" Then
                            ObjectList(CompteurSubIndex).Group = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "SubGroup" Then
                            ObjectList(CompteurSubIndex).SubGroup = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "ObjectType" Then
                            ObjectList(CompteurSubIndex).ObjectType = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "DataType" Then
                            ObjectList(CompteurSubIndex).DataType = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "ObjFlags" Then
                            ObjectList(CompteurSubIndex).ObjFlags = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "SaveType" Then
                            ObjectList(CompteurSubIndex).SaveType = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "ModifyFlags" Then
                            ObjectList(CompteurSubIndex).ModifyFlags = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "ChangeType" Then
                            ObjectList(CompteurSubIndex).ChangeType = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "LowLimit" Then
                            ObjectList(CompteurSubIndex).LowLimit = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "HighLimit" Then
                            ObjectList(CompteurSubIndex).HighLimit = EnfantLocal.InnerText
                        ElseIf EnfantLocal.LocalName = "Unit" Then
                            ObjectList(CompteurSubIndex).Unit = EnfantLocal.InnerText
                        End If
                    Next
                    ' The counter advances only for children that have child nodes, which keeps
                    ' the entries packed from slot 0.
                    CompteurSubIndex = CompteurSubIndex + 1
                End If
            Next
        Next

        CboSelectObject.Items.Clear() ' Removes all items from the combobox
        'Validates object tags on CboSelectObect
        Dim CboTag(UBound(ObjectList) + 1) As Object ' Declares a new object tag object array
        ' CboTag has one slot more than there are entries. Because the combo was just cleared,
        ' Items.Add returns 0, 1, 2 and so on, so each Tag slot lines up with its item's index.
        Me.CboSelectObject.Tag = CboTag
        For Index = LBound(ObjectList) To UBound(ObjectList)
            ID = CboSelectObject.Items.Add(ObjectList(Index).ParameterName) ' Adds object name in the combobox
            Me.CboSelectObject.Tag(ID) = ObjectList(Index) ' Tagging ObjectList(index) in CboObject( ID)
        Next

        ' Selecting the first item raises SelectedIndexChanged, which fills the index, subindex
        ' and type fields for that entry.
        If CboSelectObject.Items.Count >= 1 Then
            CboSelectObject.SelectedIndex = 0
        End If

    End Sub

#End Region

#Region "Selection of an object in the list"
    ''' <summary>
    ''' Copies the selected entry's index and subindex into the text boxes without their "0x"
    ''' prefix, shows the type name and clears the data field. An index of -1 comes from
    ''' Txt_IndexOrSubIndex_KeyUp clearing the selection. It must be skipped because Tag(-1) does
    ''' not exist.
    ''' </summary>
    Private Sub CboSelectObject_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboSelectObject.SelectedIndexChanged

        Dim RetrievedType As Object

        If CboSelectObject.SelectedIndex = -1 Then
            Exit Sub
        End If
        ' Changes the index value in hexadecimal format
        Txt_Index.Text = Replace(Me.CboSelectObject.Tag(CboSelectObject.SelectedIndex).index, "0x", "")
        ' Changes the subindex value in hexadecimal format
        Txt_SubIndex.Text = Replace(Me.CboSelectObject.Tag(CboSelectObject.SelectedIndex).subindex, "0x", "")
        ' Retrieves the type in the tag
        RetrievedType = Me.CboSelectObject.Tag(CboSelectObject.SelectedIndex).datatype
        ' Uses the same type literals as Btn_Read and Btn_Write. An unlisted type leaves the
        ' previous label text in place.
        If RetrievedType = "0x0002" Then
            Lbl_Type.Text = "Integer8"
        ElseIf RetrievedType = "0x0003" Then
            Lbl_Type.Text = "Integer16"
        ElseIf RetrievedType = "0x0004" Then
            Lbl_Type.Text = "Integer32"
        ElseIf RetrievedType = "0x0005" Then
            Lbl_Type.Text = "Unsigned8"
        ElseIf RetrievedType = "0x0006" Then
            Lbl_Type.Text = "Unsigned16"
        ElseIf RetrievedType = "0x0007" Then
            Lbl_Type.Text = "Unsigned32"
        ElseIf RetrievedType = "0x0009" Then
            Lbl_Type.Text = "VisibleString"
        ElseIf RetrievedType = "0x000A" Then
            Lbl_Type.Text = "OctetString"
        End If

        ' Empties the data
        Txt_Data.Text = ""

    End Sub
#End Region

#Region "Index or Subindex KeyPress"
    ''' <summary>
    ''' Lets through only hex digits in either case, Backspace (8) and Enter (13), for both index
    ''' boxes. Setting Handled drops any other key before it reaches the box.
    ''' </summary>
    Private Sub Txt_IndexOrSubIndex_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Txt_Index.KeyPress, Txt_SubIndex.KeyPress
        Dim Ascii As Short

        Ascii = Asc(e.KeyChar)
        If ((Ascii >= 48 And Ascii <= 57) Or (Ascii >= 65 And Ascii <= 70) _
            Or (Ascii >= 97 And Ascii <= 102) Or Ascii = 8 Or Ascii = 13) = False Then
            ' - if non ASCII '0'..'9', 'A'..'F', 'a'..'f', or if not backspace, or if not return then ignores the key
            e.Handled = True
        End If

    End Sub
#End Region

#Region "Index or Subindex keypressup"
    ''' <summary>
    ''' After each key release, looks for the dictionary entry whose index and subindex equal the
    ''' typed values with "0x" added and letters upper-cased, and selects it. Example: typing 5f80
    ''' and 5 compares against "0x5F80" and "0x5". A match raises SelectedIndexChanged, which
    ''' rewrites both boxes from the entry and clears Txt_Data.
    ''' </summary>
    Private Sub Txt_IndexOrSubIndex_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Txt_Index.KeyUp, Txt_SubIndex.KeyUp
        Dim Index As Integer
        Dim LocalIndex, LocalSubIndex As String

        ' The earlier selection is cleared before the search, so typed values that match no entry
        ' leave the combo with nothing selected.
        LocalIndex = "0x" & UCase(Txt_Index.Text)
        LocalSubIndex = "0x" & UCase(Txt_SubIndex.Text)

        ' Initializes the selection of the item names
        Me.CboSelectObject.SelectedIndex = -1

        ' Searchs the item index infile that matches
        For Index = 0 To (CboSelectObject.Items.Count() - 1)
            ' The loop relies on the Tag slots lining up with the combo items, as
            ' InitialiseObjectList sets them. The first match wins.
            If Me.CboSelectObject.Tag(Index).index = LocalIndex And Me.CboSelectObject.Tag(Index).subindex = LocalSubIndex Then
                ' Index found -> select this index and leave
                CboSelectObject.SelectedIndex = Index
                Exit For
            End If
        Next Index
    End Sub
#End Region

#Region "Hexadecimal Entry Choice"
    ''' <summary>
    ''' When the hex option becomes checked, shows the LSB/MSB labels and rewrites a decimal value
    ''' in Txt_Data as hex in the selected object's width. Example: for an Integer8 object "-2"
    ''' becomes "FE", and for Unsigned16 "4660" becomes "1234". A value outside the type's range
    ''' makes the conversion throw, and the field is emptied. String objects keep their text. With
    ''' no object selected, the handler exits before changing the labels. CheckedChanged also fires
    ''' when the option is unchecked, and the first test ignores that case.
    ''' </summary>
    Private Sub Opt_Hex_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Opt_Hex.CheckedChanged
        Dim Valeur As String
        Dim RetrievedType As Object

        If Opt_Hex.Checked Then
            ' Hexadecimal check
            If CboSelectObject.SelectedIndex < 0 Then
                Exit Sub
            End If
            Lbl_LSB.Visible = True
            Lbl_MSB.Visible = True
            Lbl_Data.Text = "Data (Hex.)"
            If Me.CboSelectObject.Tag(CboSelectObject.SelectedIndex).datatype = "0x0009" Or Me.CboSelectObject.Tag(CboSelectObject.SelectedIndex).datatype = "0x000A" Then
                ' This object is a string -> switches not allowed
                Exit Sub
            End If

            If Txt_Data.Text <> "" Then
                ' Data object not empty
                Valeur = Replace(Txt_Data.Text, " ", "")

                Try
                    RetrievedType = CboSelectObject.Tag(CboSelectObject.SelectedIndex).datatype
                    If RetrievedType = "0x0002" Then
                        ' Integer8
                        Txt_Data.Text = Hex(CSByte(Valeur))
                    ElseIf RetrievedType = "0x0003" Then
                        ' Integer16
                        Txt_Data.Text = Hex(CShort(Valeur))
                    ElseIf RetrievedType = "0x0004" Then
                        ' Integer32
                        Txt_Data.Text = Hex(CInt(Valeur))
                    ElseIf RetrievedType = "0x0005" Then
                        ' Unsigned8
                        Txt_Data.Text = Hex(CByte(Valeur))
                    ElseIf RetrievedType = "0x0006" Then
                        ' Unsigned16
                        Txt_Data.Text = Hex(CUShort(Valeur))
                    ElseIf RetrievedType = "0x0007" Then
                        ' Unsigned32
                        Txt_Data.Text = Hex(CUInt(Valeur))
                    End If

                Catch
                    Txt_Data.Text = ""

                End Try
            End If
        End If

    End Sub
#End Region

#Region "Decimal Entry Choice"
    ''' <summary>
    ''' Does the reverse of Opt_Hex_CheckedChanged: when the decimal option becomes checked, it
    ''' hides the LSB/MSB labels and rewrites hex text in Txt_Data as decimal. Unlike the hex
    ''' handler, it changes the labels and caption even when no object is selected.
    ''' </summary>
    Private Sub Opt_Dec_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Opt_Dec.CheckedChanged
        Dim Valeur As String
        Dim RetrievedType As Object

        If Opt_Dec.Checked Then
            ' Decimal check
            Lbl_LSB.Visible = False
            Lbl_MSB.Visible = False
            Lbl_Data.Text = "Data (Dec.)"
            If CboSelectObject.SelectedIndex < 0 Then
                Exit Sub
            End If
            If Me.CboSelectObject.Tag(CboSelectObject.SelectedIndex).datatype = "0x0009" Or Me.CboSelectObject.Tag(CboSelectObject.SelectedIndex).datatype = "0x000A" Then
                ' This object is a string -> switches not used
                Exit Sub
            End If

            If Txt_Data.Text <> "" Then
                ' Data object not empty
                Valeur = Replace(Txt_Data.Text, " ", "")
                ' The field is read as hex in the object's own width, a signed type as two's
                ' complement (Integer16 "FFFE" gives -2). Any conversion failure, such as text that
                ' is not hex or is wider than the object, empties the field.
                Try
                    RetrievedType = CboSelectObject.Tag(CboSelectObject.SelectedIndex).datatype
                    ' The unsigned branches parse an "&h" string through the VB conversion
                    ' functions. For Unsigned8, "FF" gives 255, while "100" overflows and empties
                    ' the field.
                    If RetrievedType = "0x0002" Then
                        ' Integer8
                        Txt_Data.Text = Convert.ToSByte(Valeur, 16)
                    ElseIf RetrievedType = "0x0003" Then
                        ' Integer16
                        Txt_Data.Text = Convert.ToInt16(Valeur, 16)
                    ElseIf RetrievedType = "0x0004" Then
                        ' Integer32
                        Txt_Data.Text = Convert.ToInt32(Valeur, 16)
                    ElseIf RetrievedType = "0x0005" Then
                        ' Unsigned8
                        Txt_Data.Text = CByte("&h" & Valeur)
                    ElseIf RetrievedType = "0x0006" Then
                        ' Unsigned16
                        Txt_Data.Text = CUShort("&h" & Valeur)
                    ElseIf RetrievedType = "0x0007" Then
                        ' Unsigned32
                        Txt_Data.Text = CUInt("&h" & Valeur)
                    End If

                Catch
                    Txt_Data.Text = ""

                End Try
            End If
        End If
    End Sub
#End Region

#Region "File functions"
    ''' <summary>
    ''' Rebuilds TreeView1 from the drive's file list text under a root named "Drive memory", with
    ''' one child per file and its size text in Tag. It clears the selected-file fields first, so
    ''' the file buttons need a new selection afterwards. If the first read of the list object
    ''' fails, it writes 0 to 5F42 subindex 3 and reads once more, giving up silently if either call
    ''' fails. Nothing is done while DriveConnected is False.
    ''' </summary>
    Public Sub FileListRefresh()
        Dim LineStart, SpacePosition As Integer
        Dim FileName As String
        Dim RootNode As TreeNode
        Dim FileNode As TreeNode
        Dim CrLfPosition As Integer
        Dim FileLine As String = ""
        Dim FileListText As String = ""
        Dim PhysicalAddress As Short
        Dim Index, SubIndex As String
        Dim DataType As DataTypes
        Dim Data As Object

        ' If ordinary NodeID is not connected then leave
        If DriveConnected = False Then
            Exit Sub
        End If

        ' Erases the list of files characteristics
        TreeView1.Nodes.Clear()
        Txt_FileName.Text = ""
        Txt_FileSize.Text = ""

        ' Generates list of files
        '------------------------
        RootNode = TreeView1.Nodes.Add("Drive memory")

        ' OCTET STRING = 5F4A
        PhysicalAddress = Cbo_Node.Text
        Index = "5F4A"
        SubIndex = "0"
        DataType = DataTypes.OctetString
        ' Data is preset to an empty string before the read, and whatever Data holds afterwards
        ' becomes FileListText.
        Data = FileListText
        ReturnCode = CommandHandle.ReadDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
        FileListText = Data

        If ReturnCode <> ServerReturnCode.ServerOk Then
            ' Asks the drive to write the OCTET STRING 5F4A
            ' to the next FILE SYSTEM INFORMATION READ
            '-----------------------------------------
            PhysicalAddress = Cbo_Node.Text
            Index = "5F42"
            SubIndex = "3"
            DataType = DataTypes.Integer32
            Data = 0
            ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)

            If ReturnCode <> ServerReturnCode.ServerOk Then
                Exit Sub
            End If
            ' Reads OCTET STRING 5F4A
            ' FILE SYSTEM INFORMATION READ
            '-----------------------------------------
            PhysicalAddress = Cbo_Node.Text
            Index = "5F4A"
            SubIndex = "0"
            DataType = DataTypes.OctetString
            Data = FileListText
            ReturnCode = CommandHandle.ReadDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
            FileListText = Data
            If ReturnCode <> ServerReturnCode.ServerOk Then
                Exit Sub
            End If
        End If


        LineStart = 1
        Do
            ' Each line of the file system text is "name size", and the lines end with CrLf. The
            ' line containing "file(s)" ends the list. Example: "A.TXT 120" CrLf "B.BIN 64" CrLf
            ' "2 file(s)" gives nodes A.TXT tagged "120" and B.BIN tagged "64". A last line with no
            ' CrLf ends at the end of the text.
            CrLfPosition = InStr(LineStart, FileListText, vbCrLf)
            ' When no CR LF is left, the line runs to the end of the text. Placing the position
            ' past the end also ends the loop below.
            If CrLfPosition = 0 Then CrLfPosition = Len(FileListText) + 1
            If CrLfPosition > LineStart Then
                FileLine = Mid(FileListText, LineStart, CrLfPosition - LineStart)
            End If

            If InStr(1, FileLine, "file(s)") <> 0 Then
                ' End of file
                Exit Do
            Else
                ' A name is cut at the first space. The rest of the line, after that space, is the
                ' size text kept in the node's Tag.
                SpacePosition = InStr(1, FileLine, " ")
                FileName = Mid(FileLine, 1, SpacePosition - 1)
                ' Adds a new node
                FileNode = RootNode.Nodes.Add(FileName)
                FileNode.Tag = Mid(FileLine, SpacePosition + 1, Len(FileLine) - SpacePosition)
                ' Adding two steps over the CR LF to the start of the next line.
                LineStart = CrLfPosition + 2
            End If
        Loop While CrLfPosition < Len(FileListText)

        ' Expanding the root shows the files without an extra click.
        RootNode.Expand()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Shows the selected file's name and size. The root node has no Tag, so TryCast gives Nothing
    ''' and the fields are cleared, which also stops Btn_FileRead and Btn_FileDelete from acting on
    ''' the root.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        Dim FileSize As String

        FileSize = TryCast(e.Node.Tag, String)
        If FileSize IsNot Nothing Then
            Txt_FileName.Text = e.Node.Text
            Txt_FileSize.Text = FileSize
        Else
            Txt_FileName.Text = ""
            Txt_FileSize.Text = ""
        End If
    End Sub

    Private Sub Btn_FileRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_FileRefresh.Click
        ' Updates the list of files in the drive memory
        FileListRefresh()
    End Sub

    ''' <summary>
    ''' Copies the selected drive file to a local file. The order is fixed: write the name to 5F40,
    ''' write the size from Txt_FileSize to 5F42 subindex 1, read the bytes from 5F48 into FileData,
    ''' ask where to save, then write 0 to 5F42 subindex 3. That last write is done even when the
    ''' save dialog is cancelled. Any failed step or runtime error jumps to ExceptionError, which
    ''' reports the error and refreshes the list, skipping the final write.
    ''' </summary>
    Private Sub Btn_FileRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_FileRead.Click
        Dim FileData(0) As Byte
        Dim PhysicalAddress As Short
        Dim Index, SubIndex As String
        Dim DataType As DataTypes
        Dim Data As Object

        ' If ordinary NodeID is not connected then leave
        If DriveConnected = False Then
            MsgBox("Please select a NodeID before", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' Selects file to upload
        '-----------------------
        On Error GoTo ExceptionError

        If Txt_FileName.Text = "" Then
            Exit Sub
        End If

        ' The wait cursor stays until the save dialog step or the error label resets it.
        Cursor.Current = Cursors.WaitCursor

        ' Writes the OCTET STRING 5F40 in the drive
        ' (it gives the file name to upload)
        '---------------------------------------
        PhysicalAddress = Cbo_Node.Text
        Index = "5F40"
        SubIndex = "0"
        DataType = DataTypes.OctetString
        Data = Txt_FileName.Text
        ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
        ' Txt_FileName is set back from whatever Data holds after the write call.
        Txt_FileName.Text = Data
        If ReturnCode <> ServerReturnCode.ServerOk Then
            GoTo ExceptionError
        End If

        ' Writes file size (dec.) in INTEGER32 5F42
        '---------------------------------------
        PhysicalAddress = Cbo_Node.Text
        Index = "5F42"
        SubIndex = "1"
        DataType = DataTypes.Integer32
        ' Val reads the decimal size text: "120" gives 120, and an empty field gives 0.
        Data = Val(Txt_FileSize.Text)
        ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)

        If ReturnCode <> ServerReturnCode.ServerOk Then
            GoTo ExceptionError
        End If

        ' Reads n files data (UNSIGNED 8 ARRAY) 5F48
        '---------------------------------------
        PhysicalAddress = Cbo_Node.Text
        Index = "5F48"
        SubIndex = "0"
        DataType = DataTypes.Unsigned8
        ' Data starts as a one-element Byte array, and the result is taken back from Data after
        ' the read.
        Data = FileData
        ReturnCode = CommandHandle.ReadDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
        FileData = Data

        If ReturnCode <> ServerReturnCode.ServerOk Then
            GoTo ExceptionError
        End If

        Cursor.Current = Cursors.Default
        With SaveFileDialog1
            .AddExtension = True
            .CheckPathExists = True
            .CreatePrompt = False
            .OverwritePrompt = True
            .ValidateNames = True
            .ShowHelp = True
            .DefaultExt = "txt"
            .FileName = Txt_FileName.Text
            .Filter = "Text files (*.txt)|*.txt|All files|*.*"
            .FilterIndex = 1
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' WriteAllBytes with append set to False replaces any existing file. The dialog
                ' has already asked before overwriting.
                My.Computer.FileSystem.WriteAllBytes(.FileName, FileData, False)

            End If
        End With

        ' Erases the file interface data
        '---------------------------------------
        PhysicalAddress = Cbo_Node.Text
        Index = "5F42"
        SubIndex = "3"
        DataType = DataTypes.Integer32
        Data = 0
        ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
        If ReturnCode <> ServerReturnCode.ServerOk Then
            GoTo ExceptionError
        End If

        Exit Sub

ExceptionError:
        Cursor.Current = Cursors.Default
        MsgBox("File reading error", MsgBoxStyle.Critical)
        ' Refreshing also clears Txt_FileName and Txt_FileSize, so the file must be selected again
        ' before a retry.
        FileListRefresh()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Asks for a local file and sends it to the drive through FileUpload. The cursor is restored
    ''' and the list refreshed on every path, including a cancelled dialog.
    ''' </summary>
    Private Sub Btn_FileWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_FileWrite.Click
        Dim FileNameToWrite As String

        On Error GoTo ExceptionError

        ' If ordinary NodeID is not connected then leave
        If DriveConnected = False Then
            MsgBox("Please select a NodeID before", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' Selects file to download
        '-----------------------
        With OpenFileDialog1
            .CheckFileExists = True
            .CheckPathExists = True
            .DefaultExt = ""
            .DereferenceLinks = True
            .Filter = ""
            .Multiselect = False
            .RestoreDirectory = True
            .ShowHelp = True
            .ShowReadOnly = False
            .ReadOnlyChecked = False
            .Title = "Select a file to write"
            .FileName = ""
            .ValidateNames = True
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                FileNameToWrite = .FileName
                ' FileUpload has its own error handler, so failures inside it are reported there
                ' rather than at ExceptionError here.
                FileUpload(FileNameToWrite)
            Else
                GoTo NoFileSelected
            End If
        End With

        Cursor.Current = Cursors.Default
        FileListRefresh()
        Exit Sub

ExceptionError:
        Cursor.Current = Cursors.Default
        MsgBox("File writing error", MsgBoxStyle.Critical)
        FileListRefresh()
        Exit Sub

NoFileSelected:
        Cursor.Current = Cursors.Default
        FileListRefresh()
    End Sub

    ''' <summary>
    ''' Sends one local file to the drive. It checks the name, extension and size, then writes the
    ''' bare file name to 5F40. It reads 5F42 subindex 5 to learn whether the file exists and, after
    ''' confirmation, deletes it through 5F42 subindex 4. Next it writes the byte count to 5F42
    ''' subindex 2 and the bytes to 5F49, and finally writes 0 to 5F42 subindex 3. One-second sleeps
    ''' separate the later steps and block the UI thread while they run.
    ''' </summary>
    Sub FileUpload(ByVal FileNameToWrite As String)
        ' This local ReturnCode hides the shared field, so after the call the shared ReturnCode
        ' does not hold these results.
        Dim ReturnCode As Integer
        Dim FileData() As Byte
        Dim SimpleFileName As String
        Dim FileAlreadyExists As Integer

        Dim PhysicalAddress As Short
        Dim Index, SubIndex As String
        Dim DataType As DataTypes
        Dim Data As Object

        On Error GoTo ExceptionError

        ' No file name selected
        If FileNameToWrite = "" Then
            Exit Sub
        End If

        ' No file found
        If Mid(FileNameToWrite, Len(FileNameToWrite) - 3, 1) <> "." Then
            MsgBox("The file extension must have 3 characters", MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' No file size
        If My.Computer.FileSystem.GetFileInfo(FileNameToWrite).Length < 1 Then
            MsgBox("The selected file is empty!", MsgBoxStyle.Critical)
            Exit Sub
        End If


        Cursor.Current = Cursors.WaitCursor
        ' Writes the OCTET STRING 5F40 in the drive
        ' (it gives the file name to download)
        '-------------------------------------
        SimpleFileName = My.Computer.FileSystem.GetFileInfo(FileNameToWrite).Name
        PhysicalAddress = Cbo_Node.Text
        Index = "5F40"
        SubIndex = "0"
        DataType = DataTypes.OctetString
        Data = SimpleFileName
        ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
        SimpleFileName = Data

        If ReturnCode <> ServerReturnCode.ServerOk Then
            GoTo CancelUpload
        End If

        ' Checks if the file already exists
        '----------------------------------
        ' Reads INTEGER16 5F42
        ' FILE SYSTEM INFORMATION READ (file exists)
        '------------------------------------------
        PhysicalAddress = Cbo_Node.Text
        Index = "5F42"
        SubIndex = "5"
        DataType = DataTypes.Integer16
        ' The read starts from 0, and only a returned value of exactly 1 counts as an existing
        ' file.
        Data = FileAlreadyExists
        ReturnCode = CommandHandle.ReadDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
        FileAlreadyExists = Data
        If ReturnCode <> ServerReturnCode.ServerOk Then
            GoTo CancelUpload
        End If

        ' Answering No leaves through CancelUpload, which, like every CancelUpload exit, does not
        ' write 0 to 5F42 subindex 3.
        If FileAlreadyExists = 1 Then
            ' The file already exists
            If MsgBox("The selected file already exists" & Chr(13) & Chr(10) & "Do you really want to replace it ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.No Then
                ' The answer is no
                GoTo CancelUpload
            End If

            ' Deletes the file
            PhysicalAddress = Cbo_Node.Text
            Index = "5F42"
            SubIndex = "4"
            DataType = DataTypes.Integer16
            Data = 0
            ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
            ' The delete's return code is tested only after the sleep and the list refresh, so the
            ' list is refreshed whether or not the delete succeeded.
            System.Threading.Thread.Sleep(1000)

            ' Updates the list of files in the drive memory
            FileListRefresh()

            If ReturnCode <> ServerReturnCode.ServerOk Then
                GoTo CancelUpload
            End If
        End If

        ' Writes file data (UNSIGNED 8 ARRAY) 5F49
        '--------------------------------------
        Erase FileData
        ' The whole file is read into memory before its length is written.
        FileData = My.Computer.FileSystem.ReadAllBytes(FileNameToWrite)
        ' Writes file size (dec.) in INTEGER32 5F42
        PhysicalAddress = Cbo_Node.Text
        Index = "5F42"
        SubIndex = "2"
        DataType = DataTypes.Integer32
        ' The size written is the file's byte Length, a Long, sent as an Integer32.
        Data = My.Computer.FileSystem.GetFileInfo(FileNameToWrite).Length
        ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)

        If ReturnCode <> ServerReturnCode.ServerOk Then
            GoTo CancelUpload
        End If

        PhysicalAddress = Cbo_Node.Text
        Index = "5F49"
        SubIndex = "0"
        DataType = DataTypes.Unsigned8
        Data = FileData
        ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
        FileData = Data
        ' Replacing FileData with a one-element array lets the file content be released as soon as
        ' the write is done.
        ReDim FileData(0)

        ' A failed data write goes to ExceptionError rather than CancelUpload, so 0 is written to
        ' 5F42 subindex 3 before the error message.
        If ReturnCode <> ServerReturnCode.ServerOk Then
            GoTo ExceptionError
        End If

        ' Waits 1s before updating the file list
        System.Threading.Thread.Sleep(1000)

        ' Erases the file interface data
        '---------------------------------------
        PhysicalAddress = Cbo_Node.Text
        Index = "5F42"
        SubIndex = "3"
        DataType = DataTypes.Integer32
        Data = 0
        ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
        If ReturnCode <> ServerReturnCode.ServerOk Then
            GoTo CancelUpload
        End If

        ' Waits 1s before updating the file list
        System.Threading.Thread.Sleep(1000)

        ' Updates the list of files in the drive memory
        FileListRefresh()
        Cursor.Current = Cursors.Default
        Exit Sub

' Reached by a failed data write or by any runtime error after On Error. It writes 0 to 5F42
' subindex 3 without checking the result and shows one message.
ExceptionError:
        Cursor.Current = Cursors.Default
        ' Erases the file interface data
        '---------------------------------------
        PhysicalAddress = Cbo_Node.Text
        Index = "5F42"
        SubIndex = "3"
        DataType = DataTypes.Integer32
        Data = 0
        ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
        MsgBox("File writing error!", MsgBoxStyle.Critical)
        Exit Sub

' Cancelled or failed protocol steps only restore the cursor. The list refresh that follows comes
' from Btn_FileWrite_Click.
CancelUpload:
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Deletes the selected drive file after an OK/Cancel confirmation. It writes the name to 5F40,
    ''' then 0 to 5F42 subindex 4, waits one second and refreshes the list. Only the name write is
    ''' checked; the result of the delete write is not tested before the refresh.
    ''' </summary>
    Private Sub Btn_FileDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_FileDelete.Click
        Dim PhysicalAddress As Short
        Dim Index, SubIndex As String
        Dim DataType As DataTypes
        Dim Data As Object

        On Error GoTo ExceptionError

        ' No file selected -> leave
        If Txt_FileName.Text = "" Then
            Exit Sub
        End If

        ' Searches if a Node ID is selected
        If DriveConnected = False Then
            MsgBox("Please select a NodeID before", MsgBoxStyle.Information)
            Exit Sub
        End If

        If MsgBox("The file " & Txt_FileName.Text & " will be deleted." & Chr(13) & Chr(10) & "Please, confirm", MsgBoxStyle.Question + MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        ' Deletes the file name to discard (OCTET STRING 5F40)
        '--------------------------------------------
        Cursor.Current = Cursors.WaitCursor

        ' Writes the OCTET STRING 5F40 in the drive
        ' (it gives the file name to delete)
        '---------------------------------------
        PhysicalAddress = Cbo_Node.Text
        Index = "5F40"
        SubIndex = "0"
        DataType = DataTypes.OctetString
        Data = Txt_FileName.Text
        ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)
        Txt_FileName.Text = Data
        If ReturnCode <> ServerReturnCode.ServerOk Then
            GoTo ExceptionError
        End If
        ' Deletes the file (INTEGER16 5F42)
        '--------------------------------
        PhysicalAddress = Cbo_Node.Text
        Index = "5F42"
        SubIndex = "4"
        DataType = DataTypes.Integer16
        Data = 0
        ReturnCode = CommandHandle.WriteDriveParameter(PhysicalAddress, Index, SubIndex, DataType, Data, 1)

        ' Waits 1s before updating the file list
        System.Threading.Thread.Sleep(1000)

        Cursor.Current = Cursors.Default
        ' Updates the list of files in the drive memory
        FileListRefresh()
        Exit Sub

ExceptionError:
        Cursor.Current = Cursors.Default
        MsgBox("File deleting error", MsgBoxStyle.Critical)
        FileListRefresh()
        Exit Sub
    End Sub

#End Region

#Region "Start the server"

    ''' <summary>
    ''' Reads the server name and path from the registry again and starts the executable only when
    ''' no process with that name is running, so a second click does not start a second copy.
    ''' DriveServerStarted becomes True in both cases. Any failure, such as a missing key or a path
    ''' that cannot start, is reported as the server not being installed and sets the flag False.
    ''' </summary>
    Private Sub Btn_StartServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_StartServer.Click
        Dim MyRegistry As Microsoft.Win32.RegistryKey
        Dim MyProcess As Process
        Dim MyProcesses() As Process ' Control the drive server execution

        Try
            MyRegistry = Microsoft.Win32.Registry.Users.OpenSubKey(".Default\Software\DriveServer\Infos")

            DriveServerNameKey = MyRegistry.GetValue("DriveServerName")
            DriveServerPathKey = MyRegistry.GetValue("DriveServerPath")

            ' Start the drive server by controlling its execution
            MyProcesses = Process.GetProcessesByName(DriveServerNameKey)
            If MyProcesses.Length = 0 Then
                MyProcess = New Process
                MyProcess.StartInfo.FileName = DriveServerPathKey
                MyProcess.Start()
                ' Close frees only this Process object's resources; the started server keeps
                ' running.
                MyProcess.Close()
                DriveServerStarted = True
                DisplayMessage("The drive server is started!")
            Else
                DisplayMessage("The drive server is already started!")
                DriveServerStarted = True
            End If

        Catch
            DisplayMessage("The drive server is not installed!")
            DriveServerStarted = False
        End Try


    End Sub

#End Region

#Region "Read the communication configuration"
    ''' <summary>
    ''' Refreshes CommConfig from the server and logs the peripheral state. A state outside the
    ''' three listed cases logs nothing.
    ''' </summary>
    Private Sub Btn_ReadCommConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_ReadCommConfig.Click

        ' Control if the server is started
        '---------------------------------
        If DriveServerStarted = False Then
            MsgBox("The drive server is not available!" & Chr(13) & Chr(10) & "Please, start the drive server service before.", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' If the client is not connected on the drive server, quit the sub
        '-----------------------------------------------------------------
        If ConnectedOnServer = False Then
            MsgBox("Please, connect to the drive server before", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' Read the drive server communication configuration
        '-------------------------------------------------
        myService.Sub_ReadCommConfig(CommConfig.PeripheralType, CommConfig.PeripheralInfos, CommConfig.PeripheralState)

        ' Only this button, Btn_ConfigCom and Btn_StopPeripheral refresh CommConfig.PeripheralState.
        Select Case CommConfig.PeripheralState
            Case CommPeripheralStateEnum.CommPeripheral_Started
                DisplayMessage("The following peripheral has been started: " & CommConfig.PeripheralInfos)
            Case CommPeripheralStateEnum.CommPeripheral_Stopped
                DisplayMessage("The communication peripheral is stopped!")
            Case CommPeripheralStateEnum.CommPeripheral_Failed
                DisplayMessage("The communication peripheral is failed!")

        End Select


    End Sub

#End Region

#Region "Config the communication"
    ''' <summary>
    ''' Asks the server to configure the communication for this client, using the peripheral type
    ''' and infos currently held in CommConfig. It stores the returned state, which Btn_Read,
    ''' Btn_Write and the node connection test.
    ''' </summary>
    Private Sub Btn_ConfigCom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_ConfigCom.Click

        ' Control if the server is started
        '---------------------------------
        If DriveServerStarted = False Then
            MsgBox("The drive server is not available!" & Chr(13) & Chr(10) & "Please, start the drive server service before.", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' If the client is not connected on the drive server, quit the sub
        '-----------------------------------------------------------------
        If ConnectedOnServer = False Then
            MsgBox("Please, connect to the drive server before", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' Config the drive server communication
        '--------------------------------------
        CommConfig.PeripheralState = myService.Fct_CommConfig(MyClientNumber, CommConfig.PeripheralType, CommConfig.PeripheralInfos, 3)

        Select Case CommConfig.PeripheralState
            Case CommPeripheralStateEnum.CommPeripheral_Started
                DisplayMessage("The following peripheral has been started: " & CommConfig.PeripheralInfos)
            Case CommPeripheralStateEnum.CommPeripheral_Stopped
                DisplayMessage("The communication peripheral is stopped!")
            Case CommPeripheralStateEnum.CommPeripheral_Failed
                DisplayMessage("The communication peripheral is failed!")

        End Select

    End Sub

#End Region

#Region "Stops the peripheral"
    ''' <summary>
    ''' Stops the server's peripheral and marks the local state Stopped without reading it back.
    ''' Btn_Read and Btn_Write then refuse to run until the communication is configured again or the
    ''' state is read back as started.
    ''' </summary>
    Private Sub Btn_StopPeripheral_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_StopPeripheral.Click

        ' Control if the server is started
        '---------------------------------
        If DriveServerStarted = False Then
            MsgBox("The drive server is not available!" & Chr(13) & Chr(10) & "Please, start the drive server service before.", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' If the client is not connected on the drive server, quit the sub
        '-----------------------------------------------------------------
        If ConnectedOnServer = False Then
            MsgBox("Please, connect to the drive server before", MsgBoxStyle.Information)
            Exit Sub
        End If

        'Stops the peripheral
        '--------------------
        myService.Sub_StopPeripheral()
        CommConfig.PeripheralState = CommPeripheralStateEnum.CommPeripheral_Stopped

        DisplayMessage("The communication peripheral has been stopped!")

    End Sub

#End Region

#Region "Kills the drive server at quit if the client is the last started one"
    ''' <summary>
    ''' Kills the first process found under the server name and clears DriveServerStarted. Finding
    ''' no process leaves the flag as it is. Errors, for example from a process that has already
    ''' exited, are ignored by the empty Catch.
    ''' </summary>
    Private Sub KillDriveServerProcess()
        Dim myProcesses() As Process
        ' Kills the drive server if the client is the last remaining one
        Try
            myProcesses = Process.GetProcessesByName(DriveServerNameKey)
            If myProcesses.Length = 0 Then
                ' The drive server is not started (or killed)
            Else
                myProcesses(0).Kill()
                DriveServerStarted = False
            End If

        Catch
        End Try
    End Sub
#End Region

End Class
