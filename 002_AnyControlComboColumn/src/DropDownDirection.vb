''' <summary>
''' Three drop-down directions; Automatic is zero, so it is the default.
''' </summary>
Public Enum DropDownDirection
    Automatic
    Up
    Down
End Enum
