' Editor height modes 0-5: custom, or one to five row heights, each with an English second name.
Namespace Sys
Public Enum lbeEditorHeightMode As Byte
    自定义高度
    一倍行高
    二倍行高
    三倍行高
    四倍行高
    五倍行高
    CustomHeigth = 自定义高度 : Occupy1Row = 一倍行高 : Occupy2Row = 二倍行高 : Occupy3Row = 三倍行高 : Occupy4Row = 四倍行高 : Occupy5Row = 五倍行高
End Enum
End Namespace
