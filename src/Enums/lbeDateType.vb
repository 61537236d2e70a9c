Namespace Enums
''' <summary>
''' 日期类型
''' </summary>
''' <remarks></remarks>
Public Enum lbeDateType As Integer
    工作日
    周末
    法定假日
End Enum

End Namespace
