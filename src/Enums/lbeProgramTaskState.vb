' Task progress codes starting at 1: new 1, in progress 2, done 3.
Namespace Enums
Public Enum lbeProgramTaskState As Byte
    新建 = 1
    进行中 = 2
    完成 = 3
End Enum
End Namespace
