Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales

Namespace Formulas
''' <summary>
''' Nine members valued 0 to 8 by position; ftCalcResult is 8.
''' </summary>
Public Enum lbeCalcFactorType As Byte
    ftBirthday '生日
    ftShop '店面
    ftMemberGrade '会员等级
    ftProduct '产品
    ftTimeSection '时段
    ftWholeOrder '整单
    ftMemtionType   '提成类别
    ftMemtionValue '提成值
    ftCalcResult '计算结果
End Enum

End Namespace
