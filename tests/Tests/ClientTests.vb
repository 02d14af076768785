Imports ClientModel.GlobalVars

''' <summary>
''' The client's jobs, through FrmInterface's own handlers, against the drive server stand-in that
''' the install step set up. The server's dialog is answered on the screen.
''' </summary>
<Collection("Drive server")>
Public Class ClientTests

    Shared Function ServerRunning() As Boolean
        Return Process.GetProcessesByName("DriveServer").Length > 0
    End Function

    Shared Function Messages() As String
        Return OnUi(Function() Client().Txt_Messages.Text)
    End Function

    ' Disconnects, and ends a server that is left without clients
    Shared Sub StopServer()
        If ConnectedOnServer Then Click(Client().Btn_ServerConnectDisconnect)
        For Each Server As Process In Process.GetProcessesByName("DriveServer")
            Server.Kill()
        Next
        WaitFor(Function() Not ServerRunning())
    End Sub

    ' Starts the drive server when it is not, and connects to it
    Public Shared Sub Connect()
        Dim Form = Client()
        If ConnectedOnServer Then Exit Sub
        Click(Form.Btn_StartServer)
        ' The server takes a moment to listen
        WaitFor(Function()
                    Click(Form.Btn_ServerConnectDisconnect)
                    Return ConnectedOnServer
                End Function)
    End Sub

    ' Opens the server's link through its dialog, as a person does
    Public Shared Sub OpenLink()
        Connect()
        Click(Client().Btn_ReadCommConfig)
        If CommConfig.PeripheralState = CommPeripheralStateEnum.CommPeripheral_Started Then Exit Sub
        Dim Pending = ClickAsync(Client().Btn_ConfigCom)
        ' Btn_StartStopCOM, at the foot of the dialog
        ClickWindow("Communication configuration", 0.26, 0.91)
        EndClick(Pending)
    End Sub

    <Fact>
    Public Sub WindowOpensWithNodeOneChosen()
        Dim Form = Client()
        Assert.Equal("Client model", OnUi(Function() Form.Text))
        Assert.Equal("1", OnUi(Function() Form.Cbo_Node.Text))
    End Sub

    <Fact>
    Public Sub StartServerStartsItOnce()
        Dim Form = Client()
        StopServer()
        Click(Form.Btn_StartServer)
        Assert.True(ServerRunning())
        Assert.EndsWith("The drive server is started!", Messages())
        Click(Form.Btn_StartServer)
        Assert.EndsWith("The drive server is already started!", Messages())
    End Sub

    <Fact>
    Public Sub ConnectGivesANumberAndLastDisconnectEndsTheServer()
        Connect()
        Assert.Contains("Connection with the drive server OK (client number = " & MyClientNumber & ")", Messages())
        Click(Client().Btn_ServerConnectDisconnect)
        Assert.False(ConnectedOnServer)
        WaitFor(Function() Not ServerRunning())
    End Sub

    <Fact>
    Public Sub ConnectWithoutServerSaysItIsNotAvailable()
        Dim Form = Client()
        StopServer()
        DriveServerStarted = True
        Click(Form.Btn_ServerConnectDisconnect)
        Assert.EndsWith("The drive server is not available!" & vbCrLf & "Please, start the drive server service before.", Messages())
        Assert.False(ConnectedOnServer)
    End Sub

    <Fact>
    Public Sub ReadServerFeatures()
        Connect()
        Click(Client().Btn_ReadServerFeatures)
        Assert.Contains("simulated drive at node 1", DriveServerFeatures)
    End Sub

    <Fact>
    Public Sub ConfigureOpensTheLinkInTheServersDialog()
        Connect()
        Click(Client().Btn_StopPeripheral)
        OpenLink()
        Assert.Equal(CommPeripheralStateEnum.CommPeripheral_Started, CType(CommConfig.PeripheralState, CommPeripheralStateEnum))
        Assert.EndsWith("The following peripheral has been started: " & CommConfig.PeripheralInfos, Messages())
    End Sub

    <Fact>
    Public Sub ReadCommConfigSaysStartedThenStoppedAfterStop()
        OpenLink()
        Click(Client().Btn_ReadCommConfig)
        Assert.EndsWith("The following peripheral has been started: " & CommConfig.PeripheralInfos, Messages())
        Click(Client().Btn_StopPeripheral)
        Assert.EndsWith("The communication peripheral has been stopped!", Messages())
        Click(Client().Btn_ReadCommConfig)
        Assert.EndsWith("The communication peripheral is stopped!", Messages())
        Assert.Equal(CommPeripheralStateEnum.CommPeripheral_Stopped, CType(CommConfig.PeripheralState, CommPeripheralStateEnum))
    End Sub

    ' The program, started as a user starts it, opens its window; Quit ends it, so it runs as a
    ' program of its own, driven on the screen
    <Fact>
    Public Sub ProgramStartsAndQuitEndsTheLastServer()
        StopServer()
        Dim Form = Client()
        OnUi(Sub() Form.Hide())
        Try
            Using Program As Process = Process.Start("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ClientModel.exe"))
                ' Start the server, then connect once it listens
                ClickWindow("Client model", 0.12, 0.134)
                WaitFor(Function()
                            Try
                                Using Probe As New Net.Sockets.TcpClient("localhost", 8733)
                                    Return True
                                End Using
                            Catch
                                Return False
                            End Try
                        End Function)
                ClickWindow("Client model", 0.12, 0.233)
                Thread.Sleep(2000)
                ClickWindow("Client model", 0.929, 0.752)
                Assert.True(Program.WaitForExit(20000))
            End Using
            WaitFor(Function() Not ServerRunning())
        Finally
            OnUi(Sub() Form.Show())
        End Try
    End Sub
End Class
