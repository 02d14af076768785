' Part of the drive server stand-in (see Program.vb): the one simulated drive. Its objects are
' those of the dictionaries it ships, each holding the bytes last written (zeros at first), and it
' keeps a file system in memory, reached through 5F40, 5F42, 5F48, 5F49 and 5F4A.
Imports System.Text
Imports System.Xml

Module SimulatedDrive
    ' Dictionary version that the drive reports in 5F80 sub 5
    Public Const DictionaryVersion As UInteger = &H8010007UI
    ' SDO abort codes
    Public Const AbortObjectDoesNotExist As UInteger = &H6020000UI
    Public Const AbortCannotTransfer As UInteger = &H8000020UI

    Public NodeId As Short
    ' Object values by index * 256 + sub-index
    Private ReadOnly Objects As New Dictionary(Of Integer, Byte())
    ' Files in the drive's memory, by name
    Private ReadOnly Files As New Dictionary(Of String, Byte())
    ' File named in 5F40 for the transfer under way
    Private FileName As String = ""
    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    ''' <summary>
    ''' Takes the objects of every dictionary in the folder, and answers at node NodeId.
    ''' </summary>
    Public Sub Load(ByVal DictionariesFolder As String, ByVal NodeId As Short)
        SimulatedDrive.NodeId = NodeId
        For Each DictionaryFile As String In Directory.GetFiles(DictionariesFolder, "*.xml")
            Dim Doc As New XmlDocument
            Doc.Load(DictionaryFile)
            For Each IndexNode As XmlNode In Doc.GetElementsByTagName("Index")
                Dim Index As Integer = Convert.ToInt32(IndexNode.FirstChild.InnerText.Trim, 16)
                For Each SubIndexNode As XmlNode In IndexNode.SelectNodes("SubIndex")
                    Dim SubIndex As Integer = Convert.ToInt32(SubIndexNode.FirstChild.InnerText.Trim, 16)
                    Objects(Index * 256 + SubIndex) = New Byte(SizeOf(Convert.ToInt32(SubIndexNode("DataType").InnerText.Trim, 16)) - 1) {}
                Next
            Next
        Next
        Objects(&H5F80 * 256 + 5) = BitConverter.GetBytes(DictionaryVersion)
    End Sub

    ' Size in bytes of a CANopen type; strings start empty
    Private Function SizeOf(ByVal DataType As Integer) As Integer
        Select Case DataType
            Case 2, 5
                Return 1
            Case 3, 6
                Return 2
            Case 4, 7
                Return 4
            Case Else
                Return 0
        End Select
    End Function

    Public Function Read(ByVal Index As Integer, ByVal SubIndex As Integer, ByRef Data() As Byte) As UInteger
        Dim Key As Integer = Index * 256 + SubIndex
        SyncLock Objects
            Select Case Key
                Case &H5F40 * 256
                    Data = Latin1.GetBytes(FileName)
                Case &H5F42 * 256 + 5
                    Data = BitConverter.GetBytes(CShort(If(Files.ContainsKey(FileName), 1, 0)))
                Case &H5F48 * 256
                    If Not Files.ContainsKey(FileName) Then Return AbortCannotTransfer
                    Data = Files(FileName)
                Case &H5F4A * 256
                    Dim Listing As New StringBuilder
                    For Each Entry As KeyValuePair(Of String, Byte()) In Files
                        Listing.Append(Entry.Key & " " & Entry.Value.Length & vbCrLf)
                    Next
                    Listing.Append(Files.Count & " file(s)" & vbCrLf)
                    Data = Latin1.GetBytes(Listing.ToString)
                Case Else
                    If Not Objects.ContainsKey(Key) Then Return AbortObjectDoesNotExist
                    Data = Objects(Key)
            End Select
        End SyncLock
        Return DriveServerService.ServerOk
    End Function

    Public Function Write(ByVal Index As Integer, ByVal SubIndex As Integer, ByVal Data() As Byte) As UInteger
        Dim Key As Integer = Index * 256 + SubIndex
        SyncLock Objects
            Select Case Key
                Case &H5F40 * 256
                    FileName = Latin1.GetString(Data)
                Case &H5F42 * 256 + 1, &H5F42 * 256 + 2
                    ' Sizes to read and to write: the whole file moves in one message
                Case &H5F42 * 256 + 3
                    ' 0 ends the transfer
                    If Data.All(Function(B) B = 0) Then FileName = ""
                Case &H5F42 * 256 + 4
                    Files.Remove(FileName)
                Case &H5F49 * 256
                    If FileName = "" Then Return AbortCannotTransfer
                    Files(FileName) = Data
                Case Else
                    If Not Objects.ContainsKey(Key) Then Return AbortObjectDoesNotExist
                    Objects(Key) = Data
            End Select
        End SyncLock
        Return DriveServerService.ServerOk
    End Function
End Module
