''' <summary>
''' The tests' UI thread, with its message loop: every form of the tests lives on it. Dialogs that
''' a handler opens are answered with xdotool, as a person would answer them on the screen.
''' </summary>
Module UiThread
    Private Anchor As Control
    Private Started As Boolean

    ' The client's main window, the default instance that the program shows. The program itself
    ' is single-instance, so it is not run here, which would keep another from starting.
    Public Function Client() As ClientModel.FrmInterface
        SyncLock GetType(UiThread)
            If Not Started Then
                Dim Ready As New ManualResetEvent(False)
                Dim UiThread As New Thread(Sub()
                                               Anchor = New Control
                                               Anchor.CreateControl()
                                               Ready.Set()
                                               Application.Run()
                                           End Sub)
                UiThread.SetApartmentState(ApartmentState.STA)
                UiThread.IsBackground = True
                UiThread.Start()
                Ready.WaitOne()
                Started = True
                OnUi(Sub() ClientModel.My.MyProject.Forms.FrmInterface.Show())
            End If
        End SyncLock
        Return OnUi(Function() ClientModel.My.MyProject.Forms.FrmInterface)
    End Function

    Public Function OnUi(Of T)(ByVal Work As Func(Of T)) As T
        Return Anchor.Invoke(Work)
    End Function

    Public Sub OnUi(ByVal Work As Action)
        Anchor.Invoke(Work)
    End Sub

    ' Clicks a button on the UI thread, and waits until its handler ends
    Public Sub Click(ByVal Button As Button)
        OnUi(Sub() Button.PerformClick())
    End Sub

    ' Clicks a button whose handler waits for a dialog; End answers the dialog's wait
    Public Function ClickAsync(ByVal Button As Button) As IAsyncResult
        Return Anchor.BeginInvoke(New Action(Sub() Button.PerformClick()))
    End Function

    Public Sub EndClick(ByVal Result As IAsyncResult)
        Anchor.EndInvoke(Result)
    End Sub

    Public Sub WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 20)
        Dim Limit As Date = Now.AddSeconds(Seconds)
        Do Until Condition()
            If Now > Limit Then Throw New TimeoutException("The condition was not met in time")
            Thread.Sleep(100)
        Loop
    End Sub

    Public Function Xdotool(ByVal Arguments As String) As String
        Dim Info As New ProcessStartInfo("timeout", "30 xdotool " & Arguments)
        Info.UseShellExecute = False
        Info.RedirectStandardOutput = True
        Using Tool As Process = Process.Start(Info)
            Dim Output As String = Tool.StandardOutput.ReadToEnd
            Tool.WaitForExit()
            Return Output
        End Using
    End Function

    ' Clicks a window, found by its title, at a fraction of its width and height. Mono names the
    ' window of each control after its text too, so the window is the largest of that name, once
    ' one as large as a dialog is shown.
    Public Sub ClickWindow(ByVal Title As String, ByVal X As Double, ByVal Y As Double)
        Dim Id As String = "", Width, Height As Integer
        WaitFor(Function()
                    For Each Candidate As String In Xdotool("search --onlyvisible --name ""^" & Title & "$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                        Dim Geometry As String = Xdotool("getwindowgeometry --shell " & Candidate)
                        Dim CandidateWidth As Integer = Val(Geometry.Substring(Geometry.IndexOf("WIDTH=") + 6))
                        Dim CandidateHeight As Integer = Val(Geometry.Substring(Geometry.IndexOf("HEIGHT=") + 7))
                        If CandidateWidth * CandidateHeight > 50000 Then
                            Id = Candidate
                            Width = CandidateWidth
                            Height = CandidateHeight
                        End If
                    Next
                    Return Id <> ""
                End Function)
        Xdotool("mousemove --window " & Id & " " & CInt(Width * X) & " " & CInt(Height * Y) & " click 1")
    End Sub

    ' Answers the dialog that a handler opened, once more forms than Shown are open, with
    ' xdotool's commands, separated by ";"
    Public Sub Answer(ByVal Shown As Integer, ByVal Commands As String)
        WaitFor(Function() Application.OpenForms.Count > Shown)
        Thread.Sleep(1000)
        For Each Command As String In Commands.Split(";"c)
            Xdotool(Command)
        Next
    End Sub
End Module
