' Byte codes 0-2: no electronic scale, standard weight codes, or standard amount codes.
Namespace Enums
Public Enum lbeElectronicScaleMode As Byte
    不使用电子称
    使用标准重量码
    使用标准金额码
End Enum
End Namespace
