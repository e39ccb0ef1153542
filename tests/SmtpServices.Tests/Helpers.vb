Imports System.ComponentModel
Imports System.Configuration
Imports System.Configuration.Install
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.ServiceProcess
Imports Xunit

' The services share their settings and UDP port 514 across the process: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Talks SMTP to a service on loopback.
''' </summary>
Public Class SmtpTestClient
    Implements IDisposable

    Private ReadOnly client As TcpClient
    Private ReadOnly reader As StreamReader

    Public Sub New(ByVal port As Integer)
        client = New TcpClient("127.0.0.1", port)
        client.ReceiveTimeout = 5000
        reader = New StreamReader(client.GetStream(), Text.Encoding.ASCII)
    End Sub

    ''' <summary>
    ''' Reads one reply, all its lines, and returns the last.
    ''' </summary>
    Public Function Reply() As String
        Dim line As String
        Do
            line = reader.ReadLine()
        Loop While line IsNot Nothing AndAlso line.Length > 3 AndAlso line(3) = "-"c
        Return line
    End Function

    Public Function Command(ByVal line As String) As String
        Send(line)
        Return Reply()
    End Function

    Public Sub Send(ByVal line As String)
        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(line & vbCrLf)
        client.GetStream().Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>
    ''' True when the service has closed the connection.
    ''' </summary>
    Public Function Closed() As Boolean
        Return reader.ReadLine() Is Nothing
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        client.Close()
    End Sub
End Class

Public Module Helpers

    Public Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    Public Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)).FullName
    End Function

    ''' <summary>
    ''' Puts every setting back to its compiled default, as the service host starts with them. Reset
    ''' would write a user.config.
    ''' </summary>
    Public Sub RestoreDefaults(ByVal settings As ApplicationSettingsBase)
        For Each setting As SettingsProperty In settings.Properties
            settings(setting.Name) = TypeDescriptor.GetConverter(setting.PropertyType).ConvertFromInvariantString(CStr(setting.DefaultValue))
        Next
    End Sub

    ''' <summary>
    ''' All that the session logs in the folder hold.
    ''' </summary>
    Public Function SessionLog(ByVal folder As String) As String
        Return String.Concat(Directory.GetFiles(folder, "*.log").Select(AddressOf File.ReadAllText))
    End Function

    ''' <summary>
    ''' Registers the trace listener that the program's .config names, as the program's host does,
    ''' runs the action and returns the first datagram that reaches 127.0.0.1:514.
    ''' </summary>
    Public Function SyslogDatagram(ByVal program As Assembly, ByVal action As Action) As String
        Dim add As XElement = XDocument.Load(program.Location & ".config").Descendants("listeners").Elements("add").Single()
        Using receiver As New UdpClient(New IPEndPoint(IPAddress.Loopback, 514))
            receiver.Client.ReceiveTimeout = 5000
            Dim listener As TraceListener = CType(Activator.CreateInstance(Type.GetType(add.@type, True), add.@initializeData), TraceListener)
            Trace.Listeners.Add(listener)
            Try
                action()
                Return Text.Encoding.ASCII.GetString(receiver.Receive(Nothing))
            Finally
                Trace.Listeners.Remove(listener)
                listener.Close()
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Installs, commits and uninstalls the program's installers as Mono's installutil does, and
    ''' returns the names of the services that they hold a ServiceInstaller for. Mono's
    ''' AssemblyInstaller loads no installers, and Mono's Installer.Install runs none of the
    ''' installers it holds, so on Mono no ServiceInstaller runs.
    ''' </summary>
    Public Function InstallAndUninstall(ByVal program As Assembly) As String()
        Dim services As New List(Of String)
        For Each installerType As Type In program.GetTypes().Where(Function(t) t.GetCustomAttributes(GetType(RunInstallerAttribute), False).OfType(Of RunInstallerAttribute)().Any(Function(a) a.RunInstaller))
            Using installer As Installer = CType(Activator.CreateInstance(installerType), Installer)
                Dim state As New Hashtable
                installer.Install(state)
                installer.Commit(state)
                installer.Uninstall(state)
                services.AddRange(installer.Installers.OfType(Of ServiceInstaller)().Select(Function(service) service.ServiceName))
            End Using
        Next
        Return services.ToArray()
    End Function

End Module
