''' <summary>
''' Values that the communication dialog and its modules share with the drive server that shows it.
''' </summary>
Module GlobalVars
    ' Link state: PeripheralType 0 serial, 1 CAN IXXAT, 2 EtherCAT, -1 none; PeripheralState 1
    ' open, 0 stopped, -1 failed
    Public CommunicationConfig As CommConfigStruct
    ' Language of the texts, the name of a file in the Languages folder
    Public LangueCourante As String = "English"
    ' Common application data folder, where DriveStudio\DriveServer holds the settings file and
    ' LastPeripheral.xml
    Public AllUsersDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    ' CAN identifiers of the SDO channel chosen for the IXXAT link (requests, answers)
    Public SDO_RX As Integer
    Public SDO_TX As Integer
End Module
