Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Diagnostics

Public Class SyslogTraceListener
  Inherits TraceListener

  Private c As UdpClient
  Private syslogPort As Integer = 514

  ''' <summary>
  ''' Binds to any local address of the family of the syslog host's first address, with port 0
  ''' so the OS picks the address and port. Connect fixes the remote end, so Send needs no endpoint.
  ''' </summary>
  Public Sub New(ByVal host As String)
    Dim remoteIp As IPAddress = Dns.GetHostAddresses(host)(0)
    Dim localIp As IPAddress = If(remoteIp.AddressFamily = AddressFamily.InterNetworkV6, IPAddress.IPv6Any, IPAddress.Any)
    Dim localEndPoint As IPEndPoint = New IPEndPoint(localIp, 0)
    c = New UdpClient(localEndPoint)
    c.Connect(host, syslogPort)
  End Sub

  Public Overrides Sub Close()
    c.Close()
    MyBase.Close()
  End Sub

  Public Overrides Sub Write(ByVal message As String)
    Dim bytesToSend() As Byte

    Try
      ' Build a stack so that we get the actual caller, not ourselves
      Dim st As New StackTrace(True)
      Dim li As Integer = 0 ' current location in stack.  keep trying deeper ones
      Dim sf As StackFrame
      Dim mb As Reflection.MethodBase
      Dim rt As String

      ' Starts at frame 1 to skip Write itself, then skips System and listener frames. If the
      ' stack runs out, the null frame throws and the catch below handles it.
      Do
        li = li + 1
        sf = st.GetFrame(li)

        mb = sf.GetMethod()
        rt = mb.ReflectedType.FullName
      Loop While rt.StartsWith("System") Or _
              rt.EndsWith("SyslogTraceListener")
      ' Don't list us.... Priority: <14>
      Dim debugMessage As String = String.Format("<{0}>[{1}.{2}] [{3}:{4}] {5}", 14, rt, mb.Name, _
                              sf.GetFileName(), sf.GetFileLineNumber(), message)
      ' <14> is facility User (1) × 8 + Information (6). Encoding.ASCII turns non-ASCII characters
      ' into '?'.
      bytesToSend = System.Text.Encoding.ASCII.GetBytes(debugMessage)
      c.Send(bytesToSend, bytesToSend.Length)
    Catch ex As Exception
      ' The message is dropped, and only the exception reaches the console.
      Console.WriteLine("Cannot get stackframe info: {0}", ex)
    End Try
  End Sub

  ''' <summary>
  ''' No newline is added, so each call is sent as one datagram.
  ''' </summary>
  Public Overrides Sub WriteLine(ByVal message As String)
    Me.Write(message)
  End Sub

End Class
