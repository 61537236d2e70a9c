' Shop data change kinds: direct quantity edit (0) or data conversion (1).
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeShopDataChangeType As Byte
    ChangeData  ' 直接修改数量
    TranslateData ' 转换数据
End Enum
End Namespace
