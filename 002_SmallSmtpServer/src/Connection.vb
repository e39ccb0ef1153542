Imports System.IO
Imports System.Net
Imports Dart.PowerTCP.SslSockets

''' <summary>
''' One SMTP session. Greylists after HELO or RCPT as the settings say; otherwise takes the
''' message into the mail drop.
''' </summary>
Public Class Connection

    ' Sessions run on threads of their own and share the hour's log file.
    Private Shared ReadOnly sessionLogLock As New Object

    Private tcp As Tcp
    Private clientIP As String

    Public Sub New(ByVal tcp As Tcp)
        Me.tcp = tcp
    End Sub

    ''' <summary>
    ''' Runs until the client says QUIT, is greylisted, has sent MaxIllegalCommands illegal
    ''' commands or hangs up. A read that times out throws.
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
        Dim greylisted As String = String.Format(My.Settings.Response_Greylisted, My.Settings.ServerName, clientIP) & vbCrLf
        Dim recipientTaken As Boolean = False
        Dim illegalCommands As Integer = 0

        For Each bannerLine As String In My.Settings.ServerBanner.Split(New String() {vbCrLf}, StringSplitOptions.None)
            Send("220-" & bannerLine & vbCrLf)
        Next
        Send("220 " & My.Settings.ServerName & " " & My.Settings.ServerIdentifier & " " _
            & My.Settings.ServerGreeting & " " & Now.ToString(My.Settings.Format_DateOnBanner) & vbCrLf)

        Dim reader As New StreamReader(tcp.Stream, Text.Encoding.ASCII)
        Do
            Dim line As String = reader.ReadLine()
            If line Is Nothing Then
                Exit Sub
            End If
            SessionLog(line)
            Utility.LogEntry(clientIP, line)
            Dim verb As String = line.Split(" "c)(0)
            Dim argument As String = line.Substring(verb.Length).Trim
            Select Case verb.ToUpperInvariant
                Case "HELO", "EHLO"
                    If My.Settings.Greylist_After_HELO Then
                        Send(greylisted)
                        Exit Sub
                    End If
                    Send("250 " & String.Format(My.Settings.Response_AfterHELO, My.Settings.ServerName, argument, clientName) & vbCrLf)
                Case "MAIL", "NOOP"
                    Send("250 " & My.Settings.Response_GenericOK & vbCrLf)
                Case "RSET"
                    recipientTaken = False
                    Send("250 " & My.Settings.Response_GenericOK & vbCrLf)
                Case "RCPT"
                    If My.Settings.Greylist_After_RCPT Then
                        Send(greylisted)
                        Exit Sub
                    End If
                    recipientTaken = True
                    Send("250 " & My.Settings.Response_GenericOK & vbCrLf)
                Case "DATA"
                    If recipientTaken Then
                        Send("354 Start mail input; end with <CRLF>.<CRLF>" & vbCrLf)
                        DropMessage(reader)
                        recipientTaken = False
                        Send("250 " & My.Settings.Response_GenericOK & vbCrLf)
                    Else
                        illegalCommands += 1
                        Send("500 " & My.Settings.Response_IllegalCommand & vbCrLf)
                    End If
                Case "QUIT"
                    Send("221 " & My.Settings.ServerName & " closing" & vbCrLf)
                    Exit Sub
                Case Else
                    illegalCommands += 1
                    Send("500 " & My.Settings.Response_IllegalCommand & vbCrLf)
            End Select
            If illegalCommands >= My.Settings.MaxIllegalCommands Then
                Exit Sub
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Reads the message up to the line "." and writes it, dot-stuffing undone, as a new file in
    ''' the mail drop.
    ''' </summary>
    Private Sub DropMessage(ByVal reader As StreamReader)
        Dim message As New Text.StringBuilder
        Dim line As String = reader.ReadLine()
        Do Until line = "."
            If line Is Nothing Then
                Throw New IOException("The client hung up in the middle of a message.")
            End If
            If line.StartsWith(".") Then
                line = line.Substring(1)
            End If
            message.Append(line & vbCrLf)
            line = reader.ReadLine()
        Loop
        File.WriteAllText(Path.Combine(My.Settings.Path_MailDrop, Guid.NewGuid.ToString & ".eml"), message.ToString)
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
            File.AppendAllText(logFile, Now.ToString(My.Settings.Format_SessionDatestamp) & " " _
                & clientIP & " " & text & vbCrLf)
        End SyncLock
    End Sub

End Class
