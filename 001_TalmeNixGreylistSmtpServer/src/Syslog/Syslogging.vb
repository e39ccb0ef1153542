'Ports are usually 514

Namespace Syslog
''' <summary>
''' Facility codes; numbers 10 to 15 are unused here.
''' </summary>
Public Enum Facility
  Kernel = 0
  User = 1
  Mail = 2
  Daemon = 3
  Auth = 4
  Syslog = 5
  Lpr = 6
  News = 7
  UUCP = 8
  Cron = 9
  Local0 = 16
  Local1 = 17
  Local2 = 18
  Local3 = 19
  Local4 = 20
  Local5 = 21
  Local6 = 22
  Local7 = 23
End Enum
''' <summary>
''' Severity codes, where a lower number is more severe.
''' </summary>
Public Enum Level
  Emergency = 0
  Alert = 1
  Critical = 2
  [Error] = 3
  Warning = 4
  Notice = 5
  Information = 6
  Debug = 7
End Enum
End Namespace
