''' <summary>
''' Five grip corners; None is zero, so an unset value means no grip.
''' </summary>
<CLSCompliant(True)> _
Public Enum GripLocation
    None
    TopLeft
    TopRight
    BottomLeft
    BottomRight
End Enum
