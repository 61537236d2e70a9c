' Shop balance kinds as Byte: All 0, stored value 1, points 2, SMS 3; the later names repeat 1-3,
' and StoredRecharge is a separate 4.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeShopDataType As Byte
    All
    StoredValue
    StoredScore
    StoredMsg
    Value = StoredValue : Score = StoredScore : Message = StoredMsg
    StoredValueAmount = StoredValue : StoredScoreQty = StoredScore : StoredMsgCount = StoredMsg
    StoredRecharge = 4 ' 充值记录: all entries, no data-kind condition
End Enum
End Namespace
