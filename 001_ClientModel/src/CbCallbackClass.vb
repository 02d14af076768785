Imports System.ServiceModel
Imports DriveInterface
Imports ClientModel.GlobalVars

''' <summary>
''' Callbacks run on thread pool threads, not the UI thread, and can arrive while a call to the
''' server is still pending. Code added to these empty handlers must marshal to forms with Invoke.
''' </summary>
<CallbackBehavior(ConcurrencyMode:=ConcurrencyMode.Reentrant, _
        UseSynchronizationContext:=False)> _
Public Class CbCallbackClass
    Implements IDriveCallbackService
    ' Server DLL notifications management
    '----------------------------------

    '   Notification callback procedure
    ' Input parameters  : NotificationType = Notification type
    '                   : Param1 = Notificatio parameter 1
    '                   : Param2 = Notification parameter 2
    Public Sub Sub_ServerNotification(ByVal NotificationType As Short, ByVal Param1 As String, ByVal Param2 As String) Implements DriveInterface.IDriveCallbackService.Sub_ServerNotification
    End Sub

    ' Callback procedure for command progress
    ' Input parameters  : Value1 = Current parameter
    '                   : value2 = Total steps
    Public Sub Sub_ServerCommandProgress(ByVal Value1 As Integer, ByVal value2 As Integer) Implements DriveInterface.IDriveCallbackService.Sub_ServerCommandProgress
    End Sub
End Class
