Namespace Enums
'*************************************************************************
'  Function:    lbeGroupMemberAccessRight
'  Description: 会员信息的访问权限
'*************************************************************************
Public Enum lbeGroupMemberAccessRight As Byte
    '所属店的会员
    访问所有会员

    '本店的会员
    访问本店会员

    '自已的会员
    访问自已会员
End Enum
End Namespace
