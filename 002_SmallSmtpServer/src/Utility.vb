Public Class Utility

    ''' <summary>
    ''' Log a client connection.
    ''' </summary>
    ''' <param name="IP">IP Address of the connected client</param>
    ''' <param name="Command">A command received from the client.</param>
    ''' <remarks>Not sure if I want to log the client IP
    ''' on each log line, yet.</remarks>
    Public Shared Sub LogEntry(ByVal IP As String, ByVal Command As String)
        Dim Line As String = ""

        ' hh is the 12-hour clock, so with the default format 14:05:09 is logged as 02:05:09.
        Line = DateTime.Now.ToString(My.Settings.Format_SessionDatestamp)
        Line = Line & " "
        Line = Line & IP
        Line = Line & " "
        Line = Line & Command
        Line = Line & Microsoft.VisualBasic.ControlChars.CrLf

        ' Removes every CrLf, including any inside Command, so a multi-line entry becomes one
        ' syslog datagram.
        Line = Line.Replace(Microsoft.VisualBasic.ControlChars.CrLf, "") 'fix syslog weirdness
        Trace.WriteLine(Line)

    End Sub

End Class
