Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports SmallSmtpServer
Imports Xunit

''' <summary>
''' Part 002, started and stopped through the OnStart and OnStop that ServiceBase calls.
''' </summary>
Public Class SmallSmtpServerTests
    Implements IDisposable

    ''' <summary>
    ''' ServiceBase's OnStart and OnStop are Protected, so this subclass exposes them to the tests.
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

    Private ReadOnly settings As Global.SmallSmtpServer.My.MySettings = Global.SmallSmtpServer.My.MySettings.Default
    Private ReadOnly service As New TestService
    Private ReadOnly port As Integer = FreePort()
    Private ReadOnly logFolder As String = NewFolder()

    Public Sub New()
        RestoreDefaults(settings)
        settings.ListenPort = port
        settings.Path_SessionLog = logFolder
        ' Each test gets a fresh mail drop, so the mail drop test can expect exactly one file in
        ' it.
        settings.Path_MailDrop = NewFolder()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' OnStop lets go of the listener, so it runs once.
        If service.Server1 IsNot Nothing Then
            service.Halt()
        End If
        service.Dispose()
    End Sub

    <Fact>
    Public Sub Start_PortAnswersWithTheGreeting()
        service.Start()
        Using client As New SmtpTestClient(port)
            Assert.StartsWith("220 smtp.example whitelabel 0.9b Welcome ", client.Reply())
        End Using
    End Sub

    <Fact>
    Public Sub Session_IsGreylistedAtRcptAndLogged()
        service.Start()
        Using client As New SmtpTestClient(port)
            client.Reply()
            ' The whole reply is checked here, including the client's IP in parentheses, not only
            ' its prefix.
            Assert.Equal("250 smtp.example Hello me (127.0.0.1)", client.Command("EHLO me"))
            Assert.Equal("250 OK", client.Command("MAIL FROM:<a@example.com>"))
            Assert.Equal("421 4.3.2 Greylisted; Send it in a few mins. smtp.example 127.0.0.1", client.Command("RCPT TO:<b@example.com>"))
            Assert.True(client.Closed())
        End Using
        Dim log As String = SessionLog(logFolder)
        Assert.Contains(" 127.0.0.1 EHLO me" & vbCrLf, log)
        ' Send trims every trailing CR and LF from the reply and SessionLog adds one CRLF, so the
        ' greylisted reply appears in the log as exactly one line.
        Assert.Contains(" 127.0.0.1 421 4.3.2 Greylisted; Send it in a few mins. smtp.example 127.0.0.1" & vbCrLf, log)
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
        Assert.Matches("^<14> \[SmallSmtpServer\] \S+ - OnStart$", datagram)
    End Sub

    <Fact>
    Public Sub Install_HoldsTheServiceInstaller()
        Assert.Equal({"SmallSMTP"}, InstallAndUninstall(GetType(SmtpServer).Assembly))
    End Sub

    <Fact>
    Public Sub GreylistAfterHelo_GreylistsAtHelo()
        ' With this setting, the greylisted reply replaces the 250 to HELO, and the session ends
        ' before MAIL.
        settings.Greylist_After_HELO = True
        service.Start()
        Using client As New SmtpTestClient(port)
            client.Reply()
            Assert.StartsWith("421 4.3.2 Greylisted;", client.Command("HELO me"))
            Assert.True(client.Closed())
        End Using
    End Sub

    <Fact>
    Public Sub GreylistAfterRcptOff_MessageGoesToTheMailDrop()
        ' With RCPT greylisting off, RCPT marks a recipient as taken, and only then does DATA get
        ' 354 instead of a 500.
        settings.Greylist_After_RCPT = False
        service.Start()
        Using client As New SmtpTestClient(port)
            client.Reply()
            client.Command("HELO me")
            client.Command("MAIL FROM:<a@example.com>")
            Assert.Equal("250 OK", client.Command("RCPT TO:<b@example.com>"))
            Assert.StartsWith("354 ", client.Command("DATA"))
            client.Send("Subject: hello")
            ' DropMessage strips one leading dot, so this line is stored as ".a line that began
            ' with a dot".
            client.Send("..a line that began with a dot")
            ' The line "." ends the message and is not stored. The 250 is sent only after the file
            ' has been written.
            Assert.Equal("250 OK", client.Command("."))
            Assert.Equal("221 smtp.example closing", client.Command("QUIT"))
        End Using
        ' Each message is written under a new GUID name, so one DATA gives one file.
        Dim drop As String = Directory.GetFiles(settings.Path_MailDrop).Single()
        Assert.Equal("Subject: hello" & vbCrLf & ".a line that began with a dot" & vbCrLf, File.ReadAllText(drop))
    End Sub

    <Fact>
    Public Sub IllegalCommands_CloseTheSessionAtTheLimit()
        ' The count never resets on good commands. DATA without a recipient makes it 1, NOOP
        ' leaves it alone, and VRFY makes it 2. After that 500 the loop exits, because 2 >= 2.
        settings.MaxIllegalCommands = 2
        service.Start()
        Using client As New SmtpTestClient(port)
            client.Reply()
            Assert.Equal("500 Illegal Command", client.Command("DATA"))
            Assert.Equal("250 OK", client.Command("NOOP"))
            Assert.Equal("500 Illegal Command", client.Command("VRFY me"))
            Assert.True(client.Closed())
        End Using
    End Sub

    <Fact>
    Public Sub SilentClient_IsDroppedAfterReceiveTimeout()
        ' 300 ms is far under the client's 5000 ms, so the service closes the connection before
        ' the client's own read would time out.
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
            ' Server's Start binds before it keeps the listener, so a failed bind leaves Active
            ' False.
            Assert.Throws(Of SocketException)(AddressOf service.Start)
            Assert.False(service.Server1.Active)
        Finally
            other.Stop()
        End Try
    End Sub

End Class
