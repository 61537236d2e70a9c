' Shop stored record sources 0-3; the two long names are other names for DirectStored 1 and
' TranslateData 2.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeShopStoredType As Byte
    All
    DirectStored '直接储值
    TranslateData '转化数据
    MemberStored '会员消费
    OpUserStoredValueChanged = DirectStored : TransferedFromSuperior = TranslateData
End Enum
End Namespace
