Imports System.Net
Imports System.Net.Sockets
Imports TalmeNix.GreylistSmtpServer
Imports Xunit

''' <summary>
''' Part 001, started and stopped through the OnStart and OnStop that ServiceBase calls.
''' </summary>
Public Class GreylistSmtpServerTests
  Implements IDisposable

  ''' <summary>
  ''' OnStart and OnStop are Protected members of ServiceBase, so a subclass lets the tests call
  ''' them directly, without a service host.
  ''' </summary>
  Private Class TestService
    Inherits SmtpServer

    Public Sub Start()
      OnStart(Nothing)
    End Sub

    Public Sub Halt()
      OnStop()
    End Sub
  End Class

  ''' <summary>
  ''' Default is one instance for the whole process, and the tests change it, so the constructor
  ''' puts every value back before each test.
  ''' </summary>
  Private ReadOnly settings As TalmeNix.GreylistSmtpServer.My.MySettings = TalmeNix.GreylistSmtpServer.My.MySettings.Default
  Private ReadOnly service As New TestService
  Private ReadOnly port As Integer = FreePort()
  Private ReadOnly logFolder As String = NewFolder()

  Public Sub New()
    RestoreDefaults(settings)
    settings.ListenPort = port
    settings.Path_SessionLog = logFolder
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    service.Halt()
    service.Dispose()
  End Sub

  <Fact>
  Public Sub Start_PortAnswersWithTheGreeting()
    service.Start()
    Using client As New SmtpTestClient(port)
      ' Reply skips the 220- banner lines and returns the last one. Only its start is checked,
      ' because the greeting ends with the current time formatted by Format_DateOnBanner.
      Assert.StartsWith("220 mail.server.name whitelabel 0.9b Hello you spammer ", client.Reply())
    End Using
  End Sub

  <Fact>
  Public Sub Session_IsGreylistedAtRcptAndLogged()
    service.Start()
    Using client As New SmtpTestClient(port)
      client.Reply()
      ' What follows the parenthesis is the client's name. That is its reverse DNS name or its IP,
      ' depending on PerformReverseDns, so only the prefix is fixed.
      Assert.StartsWith("250 mail.server.name Hello me (", client.Command("HELO me"))
      Assert.Equal("250 OK", client.Command("MAIL FROM:<a@example.com>"))
      ' Execute answers RCPT with Response_Greylisted, filled in with the server name and the
      ' client's IP, and returns at once. The connection is then closed, so the next read gets
      ' Nothing.
      Assert.Equal("421 4.3.2 Greylisted; Send it in a few mins. mail.server.name 127.0.0.1", client.Command("RCPT TO:<b@example.com>"))
      Assert.True(client.Closed())
    End Using
    Dim log As String = SessionLog(logFolder)
    Assert.Contains(" 127.0.0.1 HELO me" & vbCrLf, log)
    Assert.Contains(" 127.0.0.1 250 OK" & vbCrLf, log)
    Assert.Contains(" 127.0.0.1 421 4.3.2 Greylisted;", log)
  End Sub

  <Fact>
  Public Sub Stop_PortRefuses()
    service.Start()
    service.Halt()
    Assert.Throws(Of SocketException)(Function() New TcpClient("127.0.0.1", port))
  End Sub

  <Fact>
  Public Sub Syslog_TraceLinesReachUdp514()
    Dim datagram As String = SyslogDatagram(GetType(SmtpServer).Assembly, AddressOf service.Start)
    Assert.Matches("^<14>\[TalmeNix\.GreylistSmtpServer\.SmtpServer\.Logger\] \[.*\] OnStart$", datagram)
  End Sub

  <Fact>
  Public Sub Syslog_ReachesAnIPv6HostFromAnIPv4Host()
    Using receiver As New UdpClient(New IPEndPoint(IPAddress.IPv6Loopback, 514))
      receiver.Client.ReceiveTimeout = 5000
      Dim listener As New SyslogTraceListener("::1")
      Try
        listener.WriteLine("hello")
        Assert.EndsWith("] hello", Text.Encoding.ASCII.GetString(receiver.Receive(Nothing)))
      Finally
        listener.Close()
      End Try
    End Using
  End Sub

  <Fact>
  Public Sub Install_HoldsTheServiceInstaller()
    Assert.Equal({"GreyListSmtpServer"}, InstallAndUninstall(GetType(SmtpServer).Assembly))
  End Sub

  <Fact>
  Public Sub Commands_UnknownGets500AndQuitCloses()
    service.Start()
    Using client As New SmtpTestClient(port)
      client.Reply()
      ' Execute has no case for DATA, so it falls to the 500 reply. "noop" in lower case is still
      ' accepted, because the verb is upper-cased before the Select.
      Assert.StartsWith("500 ", client.Command("DATA"))
      Assert.Equal("250 OK", client.Command("noop"))
      Assert.Equal("221 mail.server.name closing", client.Command("QUIT"))
      Assert.True(client.Closed())
    End Using
  End Sub

  <Fact>
  Public Sub SilentClient_IsDroppedAfterReceiveTimeout()
    ' The client reads the banner and sends nothing. After 300 ms the service's read throws and
    ' the session ends, so Closed sees the connection shut well before the client's own 5000 ms
    ' timeout.
    settings.ReceiveTimeout = 300
    service.Start()
    Using client As New SmtpTestClient(port)
      client.Reply()
      Assert.True(client.Closed())
    End Using
  End Sub

  <Fact>
  Public Sub PortTaken_StartFails()
    Dim other As New TcpListener(IPAddress.Any, port)
    other.Start()
    Try
      Assert.Throws(Of SocketException)(AddressOf service.Start)
      Assert.False(service.Server1.Active)
    Finally
      other.Stop()
    End Try
  End Sub

End Class
