Namespace Teldelix
''' <summary>
''' LogOff, Shutdown, Reboot and PowerOff are the flags of WMI's Win32Shutdown. Nothing, Standby
''' and Hibernate take values that are none of them.
''' </summary>
Public Enum ShutdownMode
    [Nothing] = -1
    Standby = -2
    Hibernate = -3
    LogOff = 0
    Shutdown = 1
    Reboot = 2
    PowerOff = 8
End Enum
End Namespace
