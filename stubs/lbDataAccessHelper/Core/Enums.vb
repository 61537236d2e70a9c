' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
' The enums of the data-access core. Callers spell one meaning many ways, so aliases repeat the value
' of their group's first member.
Namespace lbDataAccessHelper.lbnDataAccess

    ''' <summary>Numeric column kinds (AddNumericField). The kind only formats; stored values are never narrowed.</summary>
    Public Enum MyNumericDataType
        [Boolean] = 0
        [Byte] = 1 : Bytes1 = 1 : FByte1 = 1 : TinyInt = 1 : Tiny = 1 : UInt8 = 1 : NumTinyInt = 1 : NTinyInt = 1
        bytTinyInt = 1 : ftByte = 1 : nftByte = 1 : ndtByte = 1 : ntTinyInt = 1 : ntUInt8 = 1 : tByte = 1
        一字节整数 = 1 : N001_0v = 1 : Integer_ByteSigned = 1 : TinyIntUnsigned = 1
        Int16 = 2 : [Short] = 2 : ShortIntDt = 2 : SmallIntDt = 2 : SmallInt = 2 : NumSmallInt = 2 : ftSmallInt = 2
        lbnSmallInt = 2 : mdtSmallInteger = 2 : nftShort = 2 : ntInt16 = 2 : shtSmallInt = 2 : tSmallInt = 2
        [Integer] = 3 : Int = 3 : Int32 = 3 : MyInt = 3 : NDT_Int32 = 3 : Integer_Int32 = 3 : Integer_UInt32 = 3
        aInteger = 3 : jlInteger = 3 : lbnInt = 3 : lbnInteger = 3 : lbIntegerDataType = 3 : NInt = 3 : NumInt = 3
        Normal = 3 : FByte4 = 3 : Bytes4 = 3 : IDType = 3 : ndIsInteger = 3 : ndtInteger = 3 : nftInteger = 3
        ntInt32 = 3 : ntInteger = 3 : tInteger = 3 : tpNumber_Integer = 3 : efInt = 3 : efRefTo = 3 : ftInteger = 3
        lngInteger = 3 : mdtInteger = 3 : mntInteger4 = 3 : myTypeInt32 = 3 : lbgLongNo = 3 : 重复序号 = 3
        N005_0v = 3 : N010_0v = 3 : N100_0v = 3 : LongIntDt = 3
        Int64 = 4 : BigInteger = 4 : lbnBigInt = 4 : mntInteger8 = 4 : IntignerDt = 4 : DoubleUnsigned = 4
        [Long] = 4 : ndIsLong = 4
        Money = 5 : NumMoney = 5 : Amount = 5 : Currency = 5 : aCurrency = 5 : ntCurrency = 5 : lbMoneyDataType = 5
        [Decimal] = 5 : Decimal_18_4 = 5 : jlNumeric = 5
        [Single] = 6 : SinglePrecision = 6 : ftSingle = 6 : lbnSingle = 6 : lbgFloat = 6 : efSingle = 6 : ntFloat = 6
        FloatDt = 6 : tpNumber_Single = 6 : tpNumber_VariableSingle = 6 : ndIsfloat = 6 : jlReal = 6
        NDT_Double = 7 : ntDouble = 7 : lbgDouble = 7 : FByte8 = 7
    End Enum

    ''' <summary>What kind of value a field holds. 0 and 2 are fixed by callers.</summary>
    Public Enum MyDataCategory
        UnspeifiedData = 0
        TextData = 1 : Text = 1 : StringType = 1 : [String] = 1 : CtText = 1 : CtIntStr = 1 : lbgString = 1
        TextType = 1 : tString = 1 : dcString = 1 : Name20Type = 1 : Numeric_Chinese = 1
        NumericData = 2 : DecimalType = 2 : MoneyData = 2 : CtFloat = 2 : tNumeric = 2 : [Integer] = 2 : Key = 2
        DateTimeData = 3 : CtDateTime = 3 : lbgDatetime = 3 : tDateTime = 3
        Lng1Data = 4
        Lng2Data = 5
        Lng8Data = 6
        Image32K = 7
        ImageUnLimited = 8
        MDC_Calc = 9
        tEnumBound = 10
    End Enum

    ''' <summary>Where a field comes from: the main table, or a joined table with the fixed alias b..f.</summary>
    Public Enum lbeFieldCategory
        IsInTable = 0
        NotVisible = 1
        RelatedFromTypeTable1 = 2 : FactField = 2 : lbeSelectOnlyRealField = 2 : General = 2 : StdField = 2
        Derived = 2 : lbnJoinField = 2 : lbgSystemField = 2 : Item_Com = 2 : TableName = 2 : FldBeParam = 2
        External = 2 : CalcAndStored = 2 : StoredValueInfo = 2 : Lookups = 2
        RelatedFromTypeTable2 = 3 : DetailField = 3 : lbeSelectOnlyVirtualField = 3 : Special = 3 : UserCanUse = 3
        FieldCategory_Value = 3
        RelatedFromTypeTable3 = 4 : JoinField = 4 : lbeReadOnlyVirtualField = 4
        RelatedFromTypeTable4 = 5
        RelatedFromTypeTable5 = 6
        ExpandMergeDisplay = 7
        ExpandMergeEdit = 8
        ''' <summary>Read from whichever joined table holds the column: selected by its bare name.</summary>
        JustLink = 9
    End Enum

    ''' <summary>State of a record: decides insert or update on submit.</summary>
    Public Enum lbeRecordState
        Empty = 0 : lbEmpty = 0 : TempEmpty = 0 : EmptyRecord = 0
        Added = 1 : rsNew = 1 : NewAdd = 1 : EditNew = 1 : lbnAdding = 1 : lbnNew = 1 : lbmStateAppendNew = 1
        lbrsNewRecord_SysCreated = 1 : lbrsNeedUpdate = 1
        Modified = 2
        Deleted = 3
        Detail = 4 : tDetail = 4 : Browse = 4 : [ReadOnly] = 4 : Normal = 4 : Unchanged = 4 : LoadedFromTable = 4
        Original_ = 4 : lbiValueFromFields = 4
    End Enum

    ''' <summary>What happened to a record or table (CRecordSubmittedArgs).</summary>
    Public Enum lbeExpandEditStatus
        Added = 0
        Modified = 1
        Deleted = 2
        EmptyTable = 3
        PutAllToRecycle = 4
        PutToRecycle = 5
        RestoreFromRecycle = 6
    End Enum

    Public Enum lbeApplicationType
        tServerApplication = 0
        tClientApplication = 1
        tCacheApplication = 2
    End Enum

    ''' <summary>Editor control kind; stored as a byte in Sys_Field.EditorType, so the numbers stay.</summary>
    Public Enum lbeEditorType
        TextBox = 0
        CheckBox = 1
        ComboBox = 2
        DateTimePicker = 3
        Label = 4
        ListBox = 5
        NumericUpDown = 6
        ImageControl = 7
        FreeSizeLabel = 8
        ImageFileID = 9
        SelFromSql = 10
        fxSelFromSql = 11
        SelFrom_0_1 = 12
        TextEditor = 13
    End Enum

    ''' <summary>Kind of file a FileID field points to.</summary>
    Public Enum MyFileType
        DataFileType = 0
        ApplicationFileType = 1
        Image = 2 : lbnImage = 2 : ProductInfo = 2
    End Enum

    Public Enum lbeFieldGetOption
        All = 0
    End Enum

    Public Enum lbeControlOption
        None = 0
    End Enum

    ''' <summary>Which fields of the main table an enquiry starts with (flags).</summary>
    <Flags()> Public Enum lbeEnquiryFieldGetOption
        SelectAll = 0 : lbgDefault = 0 : Table_Enquiry = 0
        FieldGetSaveValue = 1 : SelectByFlag = 1
        FieldGetChangeValue = 2 : lbePartialSelection = 2
        ShowGridField = 4 : Visible = 4 : eFieldTarget = 4
        Detail = 8
    End Enum

End Namespace
