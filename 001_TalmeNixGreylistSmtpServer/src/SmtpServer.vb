' Runs the greylisting SMTP listener as a Windows service. Main hands a new instance to the
' service control manager. OnStart first fills in missing settings, then starts listening. Each
' accepted client raises Server1.Connection, whose handler sets the receive timeout and runs a
' Connection session to completion, while ActiveChanged reports when listening starts and stops.
' All messages go through Trace.
Imports Dart.PowerTCP.SslSockets

Public Class SmtpServer
  
  Public Shared Sub Main()
    Trace.WriteLine(System.Reflection.MethodBase.GetCurrentMethod.Name)
    ' Blocks until the service stops.
    System.ServiceProcess.ServiceBase.Run(New SmtpServer())
  End Sub

#Region "Service Lifetime"
  Protected Overrides Sub OnStart(ByVal args() As String)
    Logger(System.Reflection.MethodBase.GetCurrentMethod.Name)
    GetAppSettings()
    StartServer()
  End Sub

  Protected Overrides Sub OnStop()
    Logger(System.Reflection.MethodBase.GetCurrentMethod.Name)
    If Server1.Active Then
      Server1.Dispose()
    End If
  End Sub
  
#End Region

  Private Sub Logger(ByVal o As Object)
    System.Diagnostics.Trace.WriteLine(o.ToString)
  End Sub
  
  Private Sub GetAppSettings()
    Logger(System.Reflection.MethodBase.GetCurrentMethod.Name)
    If My.Settings.ServerName.Length = 0 Then
      My.Settings.ServerName = My.Computer.Name
    End If
    ' A port of 0 becomes 25.
    If My.Settings.ListenPort = 0 Then
      My.Settings.ListenPort = 25
    End If
    If My.Settings.Path_SessionLog.Length = 0 Then
      My.Settings.Path_SessionLog = My.Application.Info.DirectoryPath
    End If
  End Sub

  Private Sub StartServer()
    Logger(System.Reflection.MethodBase.GetCurrentMethod.Name)
    ' If the listener is already active, this closes it instead of listening again.
    If Server1.Active Then
      Server1.Close()
    Else
      Try
        ' An empty ListenIP picks the port-only overload.
        If My.Settings.ListenIP.Length = 0 Then
          Server1.Listen(My.Settings.ListenPort)
        Else
          Server1.Listen(My.Settings.ListenIP, My.Settings.ListenPort)
        End If
      Catch ex As Exception
        ' A failed Listen is logged and rethrown, so the service fails to start.
        Server1.Abort()
        Logger(ex)
        Throw
      End Try
    End If
  End Sub

  Private Sub Server1_ActiveChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Server1.ActiveChanged
    Logger(String.Format("{0}: {1}", _
        System.Reflection.MethodBase.GetCurrentMethod.Name, Server1.Active))
    If Server1.Active Then
      Logger("Server ready to accept connections...")
      If Server1.LocalEndPoint.Address.ToString = "0.0.0.0" Then
        Logger(Connection.AppName & "  [Listening on port " & _
            Server1.LocalEndPoint.Port.ToString & "]")
      Else
        Logger(Connection.AppName & "  [Listening on " & _
            Server1.LocalEndPoint.Address.ToString & ":" & _
            Server1.LocalEndPoint.Port.ToString & "]")
      End If
      Return
    Else
      Logger("Server not accepting connections...")
      Logger(Connection.AppName & "  [Closed]")
    End If
  End Sub

  Private Sub Server1_Connection(ByVal sender As Object, _
      ByVal e As Dart.PowerTCP.SslSockets.ConnectionEventArgs) Handles Server1.Connection
    Dim client As String = e.Tcp.RemoteEndPoint.ToString
    ' Set before the Connection exists, so every read in the session is bounded.
    e.Tcp.ReceiveTimeout = My.Settings.ReceiveTimeout
    Try
      Logger("A client from [" & client & "] has connected")
      Dim c As New Connection(e.Tcp)
      ' Runs on the event's thread until the session ends. Errors are logged and swallowed, and
      ' Finally logs the disconnect whether or not the session failed.
      c.Execute()
    Catch ex As Exception
      Logger("Error [" & client & "]: " & ex.Message)
    Finally
      Logger("Client [" & client & "] has disconnected")
    End Try
  End Sub

  Public Sub AddConnection(ByVal endPoint As String)
  End Sub

  Public Sub RemoveConnection(ByVal endPoint As String)
  End Sub

  
End Class
