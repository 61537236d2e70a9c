Namespace Sys
    ''' <summary>
    ''' Equal is 0; LessAndEnqual is 5, then TextLike 6 and InWhere 7.
    ''' </summary>
    Public Enum lbeOpType As Byte
        Equal '等于
        BetweenAdd '介于
        MoreThan '大于
        MoreAndEqual '大于等于
        LessThan '小于
        LessAndEnqual '小于等于
        TextLike
        InWhere
    End Enum
End Namespace
