Namespace Sys
    ''' <summary>
    ''' 搜索子窗口类型
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum lbeSearchLineType As Byte

        ''单值选择
        SingleValue
        ''两个值的选择
        TwoValues
    End Enum
End Namespace
