' Form sizing modes 0-6 plus HugeSize 7; None and WorkingAreaSize are other names for Normal and
' WorkingArea.
Namespace Enums
Public Enum lbeFormSizeType As Byte
    Normal
    WorkingArea
    ScreenSize
    SmallSize
    MiddleSize
    BigSize
    PopupFormSize
    None = Normal : WorkingAreaSize = WorkingArea : HugeSize = 7
End Enum
End Namespace
