''' <summary>
''' Lists two sides, Right and Left; Right is zero, the default.
''' </summary>
Public Enum DropDownAnchor
    Right
    Left
End Enum
