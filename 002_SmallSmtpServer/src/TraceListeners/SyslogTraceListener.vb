' Sends trace output as UDP datagrams to a syslog host on port 514. The constructor resolves the
' host and connects the socket once, and each Write formats one ASCII message with a fixed
' priority and sends it.
Imports System.Net, System.Net.Sockets, System.Text

Namespace TraceListeners
Public Class SyslogTraceListener
    Inherits System.Diagnostics.TraceListener

    Private c As UdpClient
    Private syslogPort As Integer = 514

    Public Sub New(ByVal host As String)
        Console.WriteLine("SyslogTraceListener Started: " & host)
        Dim localAddress As IPAddress
        ' Binds to any local address of the family of the syslog host's first address. Port 0
        ' lets the system pick the local port.
        localAddress = If(Dns.GetHostAddresses(host)(0).AddressFamily = AddressFamily.InterNetworkV6, IPAddress.IPv6Any, IPAddress.Any)
        Dim localEndPoint As IPEndPoint = New IPEndPoint(localAddress, 0)

        c = New UdpClient(localEndPoint)
        c.Connect(host, syslogPort)
    End Sub

    Public Overrides Sub Close()
        c.Close()
        MyBase.Close()
    End Sub

    Public Overrides Sub Write(ByVal message As String)
        Try
            ' The priority is facility times 8 plus level. User (1) shifted left by 3 gives 8,
            ' plus Information (6) gives 14, so every message starts with <14>.
            Dim output As String = String.Format("<{0}> [{1}] {2}", (Syslog.Facility.User << 3) + Syslog.Level.Information, My.Application.Info.AssemblyName, message)
            Dim sendBytes() As System.Byte = ASCIIEncoding.ASCII.GetBytes(output)
            c.Send(sendBytes, sendBytes.Length)
        Catch ex As Exception
            Console.WriteLine("Cannot get stackframe info: {0}", ex)
        End Try
    End Sub

    Public Overrides Sub WriteLine(ByVal message As String)
        Me.Write(message)
    End Sub
End Class
End Namespace
