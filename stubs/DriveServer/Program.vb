' Stand-in for the drive server, the host program that commands the drives over a serial link, a
' CAN bus or EtherCAT, and that is not shipped with this program. It installs itself as an
' installer would, serves DriveInterface.IDriveService on net.tcp at localhost, shows DriveService's
' communication dialog as its host does, and answers for one simulated drive (SimulatedDrive.vb).
Imports System.ServiceModel
Imports Microsoft.Win32

Module Program
    ' Address that the client's App.config names
    Public Const ServiceAddress As String = "net.tcp://localhost:8733/DriveServer"
    ' Runs the calls that touch the dialog on the server's UI thread
    Public UiForm As Form

    ''' <summary>
    ''' "--install" writes what an installer would and ends; otherwise the server runs until it is
    ''' killed.
    ''' </summary>
    Sub Main(ByVal Args() As String)
        If Args.Contains("--install") Then
            Install()
            Return
        End If
        Application.EnableVisualStyles()
        UiForm = New Form
        ' Invoke needs the window to exist
        Dim Handle = UiForm.Handle
        Using Key As RegistryKey = Registry.Users.OpenSubKey(".Default\Software\DriveServer\Infos")
            SimulatedDrive.Load(Key.GetValue("DictionariesPath"), ReadNodeId())
        End Using
        Dim Host As New ServiceHost(New DriveServerService)
        Host.AddServiceEndpoint(GetType(IDriveService), NewBinding(), ServiceAddress)
        Host.Open()
        Application.Run()
    End Sub

    Public Function NewBinding() As NetTcpBinding
        Dim Binding As New NetTcpBinding(SecurityMode.None)
        ' A person may keep the dialog open for long, and a file moves in one message
        Binding.SendTimeout = TimeSpan.FromHours(1)
        Binding.ReceiveTimeout = TimeSpan.FromHours(1)
        Binding.MaxReceivedMessageSize = 16777216
        Binding.ReaderQuotas.MaxArrayLength = 16777216
        Return Binding
    End Function

    ' Folder of DriveServer.ini and LastPeripheral.xml
    Public Function SettingsFolder() As String
        Return Path.Combine(DriveService.GlobalVars.AllUsersDataPath, "DriveStudio", "DriveServer")
    End Function

    ''' <summary>
    ''' Writes the registry values that the client reads, the dictionaries folder with the sample
    ''' dictionary, and DriveServer.ini with both link options and the drive's node id.
    ''' </summary>
    Sub Install()
        Dim Dictionaries As String = Path.Combine(SettingsFolder(), "Dictionaries")
        ' The bundled program's own path; its dictionaries lie beside it
        Dim ProgramPath As String = Process.GetCurrentProcess().MainModule.FileName
        Directory.CreateDirectory(Dictionaries)
        For Each Dictionary As String In Directory.GetFiles(Path.Combine(Path.GetDirectoryName(ProgramPath), "Dictionaries"), "*.xml")
            File.Copy(Dictionary, Path.Combine(Dictionaries, Path.GetFileName(Dictionary)), True)
        Next
        File.WriteAllText(Path.Combine(SettingsFolder(), "DriveServer.ini"), _
            "[Periph]" & vbCrLf & "Periph1=IXXAT" & vbCrLf & "Periph2=ETHERCAT" & vbCrLf & "[Drive]" & vbCrLf & "NodeId=1" & vbCrLf)
        Using Key As RegistryKey = Registry.Users.CreateSubKey(".Default\Software\DriveServer\Infos")
            Key.SetValue("DriveServerName", "DriveServer")
            Key.SetValue("DriveServerPath", ProgramPath)
            Key.SetValue("DictionariesPath", Dictionaries)
        End Using
        Console.WriteLine("The drive server is installed.")
    End Sub

    ' Node id of the simulated drive: NodeId in section [Drive] of DriveServer.ini, 1 by default
    Function ReadNodeId() As Short
        Dim Ini As String = Path.Combine(SettingsFolder(), "DriveServer.ini")
        If File.Exists(Ini) Then
            For Each Line As String In File.ReadAllLines(Ini)
                If Line.Trim.StartsWith("NodeId=") Then Return CShort(Line.Trim.Substring(7))
            Next
        End If
        Return 1
    End Function
End Module
