Imports System.IO
Imports System.Net
Imports Dart.PowerTCP.SslSockets

''' <summary>
''' One SMTP session. No mail is taken: every sender is greylisted at RCPT.
''' </summary>
Public Class Connection

  ''' <summary>
  ''' The program's title and version, as the service's log lines show them.
  ''' </summary>
  Public Shared ReadOnly AppName As String = _
      My.Application.Info.Title & " " & My.Application.Info.Version.ToString

  ' Sessions run on threads of their own and share the hour's log file.
  Private Shared ReadOnly sessionLogLock As New Object

  Private tcp As Tcp
  Private clientIP As String

  Public Sub New(ByVal tcp As Tcp)
    Me.tcp = tcp
  End Sub

  ''' <summary>
  ''' Runs until the client says QUIT, is greylisted or hangs up. A read that times out throws.
  ''' </summary>
  Public Sub Execute()
    clientIP = tcp.RemoteEndPoint.Address.ToString
    Dim clientName As String = clientIP
    If My.Settings.PerformReverseDns Then
      Try
        clientName = Dns.GetHostEntry(tcp.RemoteEndPoint.Address).HostName
      Catch ex As Exception
        ' No reverse entry: the IP stands for the name.
      End Try
    End If

    For Each bannerLine As String In My.Settings.ServerBanner.Split(New String() {vbCrLf}, StringSplitOptions.None)
      Send("220-" & bannerLine & vbCrLf)
    Next
    Send("220 " & My.Settings.ServerName & " " & My.Settings.ServerIdentifier & " " & _
        My.Settings.ServerGreeting & " " & Now.ToString(My.Settings.Format_DateOnBanner) & vbCrLf)

    Dim reader As New StreamReader(tcp.Stream, Text.Encoding.ASCII)
    Do
      Dim line As String = reader.ReadLine()
      If line Is Nothing Then
        Return
      End If
      SessionLog(line)
      Dim verb As String = line.Split(" "c)(0)
      Dim argument As String = line.Substring(verb.Length).Trim
      Select Case verb.ToUpperInvariant
        Case "HELO", "EHLO"
          Send("250 " & String.Format(My.Settings.Response_AfterHELO, My.Settings.ServerName, argument, clientName) & vbCrLf)
        Case "MAIL", "RSET", "NOOP"
          Send("250 " & My.Settings.Response_GenericOK & vbCrLf)
        Case "RCPT"
          ' Response_Greylisted ends in CRLF of its own.
          Send(String.Format(My.Settings.Response_Greylisted, My.Settings.ServerName, clientIP))
          Return
        Case "QUIT"
          Send("221 " & My.Settings.ServerName & " closing" & vbCrLf)
          Return
        Case Else
          Send("500 Command not recognized" & vbCrLf)
      End Select
    Loop
  End Sub

  Private Sub Send(ByVal reply As String)
    Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(reply)
    tcp.Stream.Write(bytes, 0, bytes.Length)
    SessionLog(reply.TrimEnd(ControlChars.Cr, ControlChars.Lf))
  End Sub

  ''' <summary>
  ''' Appends the line to this hour's session log, with the time and the client's IP.
  ''' </summary>
  Private Sub SessionLog(ByVal text As String)
    Dim logFile As String = Path.Combine(My.Settings.Path_SessionLog, _
        Now.ToString(My.Settings.Format_SessionLogFilename) & ".log")
    SyncLock sessionLogLock
      File.AppendAllText(logFile, Now.ToString(My.Settings.Format_SessionDatestamp) & " " & _
          clientIP & " " & text & vbCrLf)
    End SyncLock
  End Sub

End Class
