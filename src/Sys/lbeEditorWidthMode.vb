' Editor width modes 0-4: custom or one to four column widths, with English second names.
Namespace Sys
Public Enum lbeEditorWidthMode As Byte
    自定义宽度
    一倍列宽
    二倍列宽
    三倍列宽
    四倍列宽
    CustomWidth = 自定义宽度 : Occupy1Col = 一倍列宽 : Occupy2Col = 二倍列宽 : Occupy3Col = 三倍列宽 : Occupy4Col = 四倍列宽
End Enum
End Namespace
