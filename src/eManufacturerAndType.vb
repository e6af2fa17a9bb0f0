Option Strict Off
Option Explicit On
''' <summary>
''' Values start at zero, so an unset variable reads as kMivira.
''' </summary>
Public Enum eManufacturerAndType
    kMivira = 0
    kJalvitix = 1
End Enum
