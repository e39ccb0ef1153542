' Stand-in for the commercial socket component's Tcp and ConnectionEventArgs, which no registry
' serves: one accepted client on System.Net.Sockets.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Public Class Tcp
    Private ReadOnly client As TcpClient

    Friend Sub New(ByVal client As TcpClient)
        Me.client = client
    End Sub

    Public ReadOnly Property RemoteEndPoint As IPEndPoint
        Get
            Return CType(client.Client.RemoteEndPoint, IPEndPoint)
        End Get
    End Property

    ''' <summary>
    ''' Milliseconds that each read of Stream waits before it throws an IOException; 0 waits for ever.
    ''' </summary>
    Public Property ReceiveTimeout As Integer
        Get
            Return client.ReceiveTimeout
        End Get
        Set(ByVal value As Integer)
            client.ReceiveTimeout = value
        End Set
    End Property

    ''' <summary>
    ''' Reads what the client sends and writes to it.
    ''' </summary>
    Public ReadOnly Property Stream As Stream
        Get
            Return client.GetStream()
        End Get
    End Property
End Class

Public Class ConnectionEventArgs
    Inherits EventArgs

    Public Sub New(ByVal tcp As Tcp)
        Me.Tcp = tcp
    End Sub

    Public ReadOnly Property Tcp As Tcp
End Class
