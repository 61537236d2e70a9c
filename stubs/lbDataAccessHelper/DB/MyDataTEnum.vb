' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
Namespace lbDataAccessHelper.lbnDataAccess

    ''' <summary>
    ''' Type code of a procedure parameter (CProcParamList.AddParam) and of a Sys_Field column
    ''' (Sys_Field.FieldType stores the number: 3 字符, 8 数字, 10 日期, 14 图片).
    ''' </summary>
    Public Enum MyDataTEnum
        tString = 3
        VarChar = 3
        mdtText = 3
        TinyInt = 4
        Int = 6
        MDT_Int32 = 6
        mdtInteger = 6
        BigInt = 7
        Real = 8
        DateTime = 10
        Image = 14
    End Enum
End Namespace
