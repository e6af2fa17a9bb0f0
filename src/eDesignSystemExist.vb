' Zero means exist, so an unset variable reads as kDSExist.
Option Strict Off
Option Explicit On

Public Enum eDesignSystemExist
    kDSExist = 0
    kDSNotExist = 1
End Enum
