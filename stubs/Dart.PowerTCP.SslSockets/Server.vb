' Stand-in for the commercial socket component's Server, which no registry serves: a TCP listener
' on System.Net.Sockets with only the members that the two services call.
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

''' <summary>
''' Listens for TCP clients and raises Connection for each one on a thread of its own. The client
''' is closed when the handler returns.
''' </summary>
Public Class Server
    Inherits Component

    Private listener As TcpListener
    Private ReadOnly clients As New List(Of TcpClient)

    Public Event ActiveChanged As EventHandler
    Public Event Connection(ByVal sender As Object, ByVal e As ConnectionEventArgs)

    Public Sub New(ByVal container As IContainer)
        container.Add(Me)
    End Sub

    ''' <summary>
    ''' Not used: this stand-in has no TLS.
    ''' </summary>
    Public Property Certificate As X509Certificate

    Public Property Editor As Object

    Public ReadOnly Property Active As Boolean
        Get
            Return listener IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property LocalEndPoint As IPEndPoint
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint)
        End Get
    End Property

    ''' <summary>
    ''' Listens on every IPv4 address.
    ''' </summary>
    Public Sub Listen(ByVal port As Integer)
        Start(New TcpListener(IPAddress.Any, port))
    End Sub

    Public Sub Listen(ByVal address As String, ByVal port As Integer)
        Start(New TcpListener(IPAddress.Parse(address), port))
    End Sub

    ''' <summary>
    ''' Throws when the address can't be bound, and then stays inactive.
    ''' </summary>
    Private Sub Start(ByVal newListener As TcpListener)
        newListener.Start()
        listener = newListener
        RaiseEvent ActiveChanged(Me, EventArgs.Empty)
        Dim acceptor As New Thread(Sub() Accept(newListener))
        acceptor.IsBackground = True
        acceptor.Start()
    End Sub

    Private Sub Accept(ByVal source As TcpListener)
        Do
            Dim client As TcpClient
            Try
                client = source.AcceptTcpClient()
            Catch ex As Exception
                ' Stop was called on the listener.
                Return
            End Try
            SyncLock clients
                clients.Add(client)
            End SyncLock
            Dim session As New Thread(Sub() Serve(client))
            session.IsBackground = True
            session.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Try
            RaiseEvent Connection(Me, New ConnectionEventArgs(New Tcp(client)))
        Finally
            SyncLock clients
                clients.Remove(client)
            End SyncLock
            client.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Stops listening; clients already connected carry on.
    ''' </summary>
    Public Sub Close()
        If listener Is Nothing Then Return
        listener.Stop()
        listener = Nothing
        RaiseEvent ActiveChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Stops listening and drops every open client at once.
    ''' </summary>
    Public Sub Abort()
        Close()
        SyncLock clients
            For Each client As TcpClient In clients
                client.Close()
            Next
        End SyncLock
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then Close()
        MyBase.Dispose(disposing)
    End Sub
End Class
