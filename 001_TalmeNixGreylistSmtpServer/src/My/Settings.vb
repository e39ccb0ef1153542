' Typed, user-scoped settings for the SMTP greylisting service, where each property reads and
' writes a named entry of ApplicationSettingsBase and falls back to the default in its attribute.
' One synchronized instance is created once and reached through MySettings.Default or the
' My.Settings module property, so every caller shares the same values. In WindowsForms builds the
' first read of Default also hooks application shutdown, so the settings can be saved on exit.
' SmtpServer replaces an empty or zero server name, port and log path at start-up, then uses
' ListenIP, ListenPort and ReceiveTimeout to open the listener and configure each connection.
Option Strict On
Option Explicit On


Namespace My
  
  <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
   Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0"), _
   Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
  Partial Friend NotInheritable Class MySettings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' Built once when the class is first used. Synchronized wraps the instance so the indexer is
    ''' thread-safe, and the result is cast back to MySettings. Connection handlers can then read
    ''' settings concurrently without locking.
    ''' </summary>
    Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    ''' <summary>
    ''' True once the shutdown handler is attached. It keeps repeated reads of Default from adding
    ''' AutoSaveSettings more than once, which would save the settings once per handler at exit.
    ''' </summary>
    Private Shared addedHandler As Boolean

    ''' <summary>
    ''' Lock used only for the one-time handler registration in Default, never for reading or
    ''' writing setting values.
    ''' </summary>
    Private Shared addedHandlerLockObject As New Object

    ''' <summary>
    ''' Shutdown handler. It saves only when the application's SaveMySettingsOnExit switch is on;
    ''' otherwise changes made through the setters are lost at exit unless Save is called elsewhere.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
      If My.Application.SaveMySettingsOnExit Then
        My.Settings.Save()
      End If
    End Sub
#End If
#End Region

    ''' <summary>
    ''' Shared entry point that My.Settings forwards to. It returns the same synchronized instance
    ''' on every call.
    ''' </summary>
    Public Shared ReadOnly Property [Default]() As MySettings
      Get

#If _MyType = "WindowsForms" Then
        ' Double-checked locking. The outer test skips the lock on every later read. The inner
        ' test stops a second thread that waited on the lock from attaching the handler again.
        If Not addedHandler Then
          SyncLock addedHandlerLockObject
            If Not addedHandler Then
              AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
              ' Set only after AddHandler succeeds, so a failed attach leaves the flag False and a
              ' later read tries again.
              addedHandler = True
            End If
          End SyncLock
        End If
#End If
        Return defaultInstance
      End Get
    End Property

    ''' <summary>
    ''' Default 25. User-scoped, so a per-user value can override it once saved. GetAppSettings in
    ''' SmtpServer also turns a stored 0 into 25 before the listener opens.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("25")> _
    Public Property ListenPort() As Integer
      Get
        ' The indexer returns Object. Option Strict requires the explicit CType, which throws if
        ' the stored value cannot convert to Integer.
        Return CType(Me("ListenPort"), Integer)
      End Get
      Set(ByVal value As Integer)
        ' Changes the in-memory value only; nothing is written to storage until Save runs.
        Me("ListenPort") = value
      End Set
    End Property

    ''' <summary>
    ''' Empty by default. StartServer treats an empty string as "listen on the port alone" and
    ''' otherwise passes this text as the local address to bind.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ListenIP() As String
      Get
        Return CType(Me("ListenIP"), String)
      End Get
      Set(ByVal value As String)
        Me("ListenIP") = value
      End Set
    End Property

    ''' <summary>
    ''' The default is not empty, so the start-up replacement with the machine name happens only
    ''' when a stored value is an empty string.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("mail.server.name")> _
    Public Property ServerName() As String
      Get
        Return CType(Me("ServerName"), String)
      End Get
      Set(ByVal value As String)
        Me("ServerName") = value
      End Set
    End Property

    ''' <summary>
    ''' A composite format string with two placeholders that already ends in CR LF, so the formatted
    ''' text is a complete reply line. The 4xx code is an SMTP transient failure, which asks the
    ''' client to retry later. Any String.Format call with this text needs at least two arguments or
    ''' it throws FormatException.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("421 4.3.2 Greylisted; Send it in a few mins. {0} {1}" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))> _
    Public Property Response_Greylisted() As String
      Get
        Return CType(Me("Response_Greylisted"), String)
      End Get
      Set(ByVal value As String)
        Me("Response_Greylisted") = value
      End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Hello you spammer")> _
    Public Property ServerGreeting() As String
      Get
        Return CType(Me("ServerGreeting"), String)
      End Get
      Set(ByVal value As String)
        Me("ServerGreeting") = value
      End Set
    End Property

    ''' <summary>
    ''' Defaults to a fixed folder. GetAppSettings replaces only an empty value, with the
    ''' application's directory, so the default folder is used unchanged when it is not overridden.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("d:\temp")> _
    Public Property Path_SessionLog() As String
      Get
        Return CType(Me("Path_SessionLog"), String)
      End Get
      Set(ByVal value As String)
        Me("Path_SessionLog") = value
      End Set
    End Property

    ''' <summary>
    ''' Same default folder as the session log. Unlike Path_SessionLog, the start-up code does not
    ''' replace an empty value.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("d:\temp")> _
    Public Property Path_MailDrop() As String
      Get
        Return CType(Me("Path_MailDrop"), String)
      End Get
      Set(ByVal value As String)
        Me("Path_MailDrop") = value
      End Set
    End Property

    ''' <summary>
    ''' Custom DateTime format where HH is the 24-hour hour (00-23), so 14:05 gives 14 in the name.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("yyyyMMddHH")> _
    Public Property Format_SessionLogFilename() As String
      Get
        ' Because the pattern stops at the hour, stamps taken at 14:05 and 14:59 on the same day
        ' format to the same text. Every session within one hour therefore shares one file name.
        Return CType(Me("Format_SessionLogFilename"), String)
      End Get
      Set(ByVal value As String)
        Me("Format_SessionLogFilename") = value
      End Set
    End Property

    ''' <summary>
    ''' hh is the 12-hour hour with no AM/PM marker, so a stamp taken at 14:05:09 reads 02:05:09.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("hh:mm:ss")> _
    Public Property Format_SessionDatestamp() As String
      Get
        ' The pattern has no date part and no AM/PM marker, so the same text repeats every twelve
        ' hours.
        Return CType(Me("Format_SessionDatestamp"), String)
      End Get
      Set(ByVal value As String)
        Me("Format_SessionDatestamp") = value
      End Set
    End Property

    ''' <summary>
    ''' Stored as text and converted with CType. A stored value that is not a valid Boolean string
    ''' makes the getter throw.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property PerformReverseDns() As Boolean
      Get
        Return CType(Me("PerformReverseDns"), Boolean)
      End Get
      Set(ByVal value As Boolean)
        Me("PerformReverseDns") = value
      End Set
    End Property

    ''' <summary>
    ''' Unlike Response_Greylisted, this default has no trailing CR LF, so a line ending must come
    ''' from wherever it is sent.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("OK")> _
    Public Property Response_GenericOK() As String
      Get
        Return CType(Me("Response_GenericOK"), String)
      End Get
      Set(ByVal value As String)
        Me("Response_GenericOK") = value
      End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("whitelabel 0.9b")> _
    Public Property ServerIdentifier() As String
      Get
        Return CType(Me("ServerIdentifier"), String)
      End Get
      Set(ByVal value As String)
        Me("ServerIdentifier") = value
      End Set
    End Property

    ''' <summary>
    ''' Multi-line banner text. Each line ends in CR LF except the final "Okay, what now?" line,
    ''' which has no line break. The whole block is one attribute string, so changing it means
    ''' editing this attribute or overriding the user-scoped value.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("Our servers are monitored and all connections are logged." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Please make sure to clean up after yourself." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                                .   .                                           " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                                :D8?:                                           " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                              ,::....O8~ ..                                     " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                             .I~=......D8..                                     " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                           . 8,.7.......8:                                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                           . 8..8......?DO                                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                            .8I..Z88887..8                                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                             88.........8+                                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                             =8.........8I                                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                            .,8.........8D.                                     " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                             .O......,O888                                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                             :+.........8?.                                     " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                           ..+..........88                                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                             8..........78.                                     " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                           ..8..........O8                                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                     .  .?8888..........8D                                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                       =I ..:8.........$88                                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                      ..    .8,.........88:...                                  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                    7  .    .8..........8888..                                  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                ..ID$..888D8D8,.........+DD8OO88...                             " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                .8O.......~OD8..........888......=O...I.                        " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "             ..88+..........88...........88.....OO.7 I88+.                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "           . .Z,8...........:8,,.........88,.......8..  ,.                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "          ...8,$I...........D8...........?8+.......88    =.                     " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "           .8..8~...........I8............8$.......O8   ..I                     " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "           .O..8I...........$8............88.......78.  ..:~ .                  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "          ..7..8O...........88...........:88.......=8,  ...8                    " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "             Z.D+...........8I...........,8O.......:8+   ..8.                   " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "             .887...........8Z...........+88.......I8=   .~8=.                  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "             ..8=...........88...........887.......O8.  . .8+                   " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "             ..=7..........,8OZ..........88O.......O8.   ..O8                   " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "             . ,:..........+Z............888.......8,.   .,88.                  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "             ..=?..........O............~DD8.......8.    ..88                   " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "               ,,..........8.............888I...,.88,.  ..~88                   " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                .........................Z.Z.....DDD.....~DD?.                  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                =........................,8,.....DDDDDDD8D8:.                   " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                O.........................8=....,8DDDDNN88                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                8.........................8,...,DDDDD8: . .                     " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                .Z.................88.....~D..$DDDD+ .                          " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                .7...........=~....88O.....7DDDDDDI .                           " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                  =8?Z7...,~ODDD,:DDNDDDDDDDD88I, .                             " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                  .  ..~,?+~+,?DNDNNNDDDD:.                                     " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                     .  .......  :DDDD:...                                      " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "                                                     " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
        "Okay, what now?")> _
        Public Property ServerBanner() As String
      Get
        Return CType(Me("ServerBanner"), String)
      End Get
      Set(ByVal value As String)
        Me("ServerBanner") = value
      End Set
    End Property

    ''' <summary>
    ''' Three placeholders. Formatting with the arguments "a", "b" and "c" gives "a Hello b (c)".
    ''' Fewer than three arguments make String.Format throw.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("{0} Hello {1} ({2})")> _
    Public Property Response_AfterHELO() As String
      Get
        Return CType(Me("Response_AfterHELO"), String)
      End Get
      Set(ByVal value As String)
        Me("Response_AfterHELO") = value
      End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property Setting() As String
      Get
        Return CType(Me("Setting"), String)
      End Get
      Set(ByVal value As String)
        Me("Setting") = value
      End Set
    End Property

    ''' <summary>
    ''' The "/" and ":" in a custom .NET pattern are culture date and time separators. "hh" is the
    ''' 12-hour hour and "zzz" is the UTC offset as hours and minutes. Under the invariant culture,
    ''' 14:05:09 at offset +02:00 gives a time part of "02:05:09+02:00".
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("MM/dd/yyyy hh:mm:sszzz")> _
    Public Property Format_DateOnBanner() As String
      Get
        Return CType(Me("Format_DateOnBanner"), String)
      End Get
      Set(ByVal value As String)
        Me("Format_DateOnBanner") = value
      End Set
    End Property

    ''' <summary>
    ''' Default 30000. SmtpServer copies it to each accepted connection's ReceiveTimeout before the
    ''' session runs.
    ''' </summary>
    <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("30000")> _
    Public Property ReceiveTimeout() As Integer
      Get
        Return CType(Me("ReceiveTimeout"), Integer)
      End Get
      Set(ByVal value As Integer)
        Me("ReceiveTimeout") = value
      End Set
    End Property
  End Class
End Namespace

Namespace My

  ''' <summary>
  ''' HideModuleName lets callers write My.Settings instead of naming MySettingsProperty.
  ''' </summary>
  <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
   Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
   Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
  Friend Module MySettingsProperty

    <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
    Friend ReadOnly Property Settings() As Global.TalmeNix.GreylistSmtpServer.My.MySettings
      Get
        ' Goes through Default rather than the shared field, so in WindowsForms builds the first
        ' My.Settings read also registers the auto-save handler.
        Return Global.TalmeNix.GreylistSmtpServer.My.MySettings.Default
      End Get
    End Property
  End Module
End Namespace
