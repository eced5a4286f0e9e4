' Defines two script language choices, VBScript as 0 and JScript as 1.
Namespace Teldelix
Public Enum WindowsScriptLanguage
    VBScript = 0
    JScript = 1
End Enum
End Namespace
