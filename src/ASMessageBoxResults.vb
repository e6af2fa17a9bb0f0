' Numbers three message box buttons 1 to 3 as Short values.
Option Strict Off
Option Explicit On

Public Enum ASMessageBoxResults As Short
    Button1 = 1
    Button2 = 2
    Button3 = 3
End Enum
