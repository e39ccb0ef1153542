<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class SmtpServer
    Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.Server1 = New Dart.PowerTCP.SslSockets.Server(components)
        '
        'Server1
        '
        Server1.Certificate = Nothing
        Server1.Editor = Server1
        '
        'SmtpServer
        '
        Me.CanShutdown = True
        Me.ServiceName = "SmallSMTP"

    End Sub

#End Region

    Friend WithEvents Server1 As Dart.PowerTCP.SslSockets.Server
    ''' <summary>
    ''' Entry point for the service process. ServiceBase.Run blocks until the service stops, so
    ''' nothing after it runs while the server is up.
    ''' </summary>
    Shared Shadows Sub Main()
        Trace.WriteLine(System.Reflection.MethodBase.GetCurrentMethod.Name)

        System.ServiceProcess.ServiceBase.Run(New SmtpServer())

    End Sub

#Region "Service Handlers"
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. This method should set things
        ' in motion so your service can do its work.

        Utility.LogEntry("-", System.Reflection.MethodBase.GetCurrentMethod.Name)

        ' Settings must be filled in before StartServer, which reads ListenIP and ListenPort.
        GetAppSettings()

        StartServer()

    End Sub

    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.

        Utility.LogEntry("-", System.Reflection.MethodBase.GetCurrentMethod.Name)

        If Server1.Active Then
            Server1.Dispose()
        End If
        Server1 = Nothing
    End Sub
#End Region

#Region "Application Configuration"

    ''' <summary>
    ''' if required parameters are not
    ''' present in the application settings
    ''' file, set some acceptable values.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetAppSettings()
        Utility.LogEntry("-", System.Reflection.MethodBase.GetCurrentMethod.Name)

        If My.Settings.ServerName.Length = 0 Then
            My.Settings.ServerName = My.Computer.Name
        End If

        ' The stored default is 2525, so this applies only when the configured port is 0.
        If My.Settings.ListenPort = 0 Then
            My.Settings.ListenPort = 25
        End If

        If My.Settings.Path_SessionLog.Length = 0 Then
            My.Settings.Path_SessionLog = My.Application.Info.DirectoryPath
        End If

    End Sub

#End Region

#Region "Listen/Accept/Connection Logic"

    ''' <summary>
    ''' if the port is already open - close it
    ''' if the port is not yet open, initiate 
    ''' the listen method.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StartServer()
        Utility.LogEntry("-", System.Reflection.MethodBase.GetCurrentMethod.Name)

        ' If already listening, this closes the listener and returns without listening again.
        If Server1.Active Then
            Server1.Close()
            Exit Sub
        End If

        Try
            If My.Settings.ListenIP.Length = 0 Then
                'Listen on all interfaces
                Server1.Listen(My.Settings.ListenPort)
            Else
                Server1.Listen(My.Settings.ListenIP, My.Settings.ListenPort)
            End If
        Catch x As Exception
            ' On failure the error is logged and rethrown, so the service fails to start.
            Server1.Abort()
            Utility.LogEntry("-", x.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Log the start-up or shut-down of the listener.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>Not entirely sure how to log start-up properly.</remarks>
    Private Sub Server1_ActiveChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Server1.ActiveChanged
        Utility.LogEntry("-", String.Format("{0}: {1}", System.Reflection.MethodBase.GetCurrentMethod.Name, Server1.Active))

        If Server1.Active Then
            Utility.LogEntry("-", "Server ready to accept connections...")

            If Server1.LocalEndPoint.Address.ToString = "0.0.0.0" Then
                Utility.LogEntry("-", "Listening on port " & Server1.LocalEndPoint.Port.ToString)
            Else
                Utility.LogEntry("-", "Listening on " _
                & Server1.LocalEndPoint.Address.ToString _
                & ":" & Server1.LocalEndPoint.Port.ToString)
            End If
        Else
            Utility.LogEntry("-", "Server not accepting connections...")
            Utility.LogEntry("-", "Closed listening ports.")
        End If

    End Sub

    ''' <summary>
    ''' establishes one SMTP conversation
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>In the event of an error,
    ''' the exception is logged, but the 
    ''' thread is not restarted</remarks>
    Private Sub Server1_Connection(ByVal sender As Object, ByVal e As Dart.PowerTCP.SslSockets.ConnectionEventArgs) Handles Server1.Connection
        Dim IP As String

        ' Read before the Try so the Catch and Finally can tag their log lines with the client
        ' address.
        IP = e.Tcp.RemoteEndPoint.ToString
        ' Applied per connection before the conversation starts, taken from the ReceiveTimeout
        ' setting (default 15000).
        e.Tcp.ReceiveTimeout = My.Settings.ReceiveTimeout

        Try
            Utility.LogEntry(IP, "Connected.")

            ' Errors from the conversation are logged and not rethrown, and "Disconnected." is
            ' logged either way.
            With New Connection(e.Tcp)
                .Execute()
            End With
        Catch x As Exception
            Utility.LogEntry(IP, x.Message)
        Finally
            Utility.LogEntry(IP, "Disconnected.")
        End Try

    End Sub

    Public Sub AddConnection(ByVal endPoint As String)
    End Sub

    Public Sub RemoveConnection(ByVal endPoint As String)
    End Sub

#End Region

End Class
