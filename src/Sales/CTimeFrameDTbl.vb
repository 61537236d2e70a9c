Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sales
''' <summary>
''' 时段明细表 (Sales_ShopTimeFrameD): the periods of a time frame with the discount and score
''' factors (percent) that apply in them, for one product or, with ProductID 0, for all. Which
''' day fields count depends on the frame's kind: BeginDate..EndDate for special dates, and
''' BeginDay..EndDay as month*100+day (every year), day of month (every month) or weekday 1-7 from
''' Sunday (every week). BeginTime..EndTime (hour*100+minute) narrows the day; 0..0 is all day.
''' The frame's name and kind are read with the lines.
''' </summary>
Public Class CTimeFrameDTbl
    Inherits TKeyLineDetailTbl

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, "Sales_ShopTimeFrameD", oParentRecord, "TimeFrameID", "时段")
        TableText = "时段明细"
        With Fields
            Dim oField As TField
            oField = .AddDateTimeField("BeginDate", "开始日期", False)
            oField.TextFormat = "yyyy-MM-dd"
            oField = .AddDateTimeField("EndDate", "结束日期", False)
            oField.TextFormat = "yyyy-MM-dd"
            .AddNumericField("BeginDay", "开始日", MyNumericDataType.Integer, 0, 0)
            .AddNumericField("EndDay", "结束日", MyNumericDataType.Integer, 0, 0)
            .AddNumericField("BeginTime", "开始时间", MyNumericDataType.Integer, 0, 0)
            .AddNumericField("EndTime", "结束时间", MyNumericDataType.Integer, 0, 0)
            .AddNumericField("ProductID", "商品", MyNumericDataType.Integer, 0, 0)
            .AddNumericField("DiscountFactor", "折扣(%)", MyNumericDataType.Single, 0, 0)
            .AddNumericField("ScoreFactor", "积分(%)", MyNumericDataType.Single, 0, 0)
            .InsertAfter("TimeFrameID", "TimeFrameType", "时段类型", MyDataCategory.NumericData, lbeFieldCategory.RelatedFromTypeTable1)
            .InsertAfter("TimeFrameID", "TFName", "时段名称", MyDataCategory.TextData, lbeFieldCategory.RelatedFromTypeTable1)
        End With
        TableAlias = "a"
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CTimeFrameDRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CTimeFrameDTbl(App, ParentRecord)
    End Function

    Public Overrides Function OnGetConnectSegment() As String
        TableAlias = "a"
        Return TableName & " a inner join Sales_ShopTimeFrameH b on a.RegisterID=b.RegisterID and a.TimeFrameID=b.TimeFrameID and b.DeleteFlag=0"
    End Function

    ''' <summary>
    ''' Special dates first, then yearly, monthly and weekly frames; within each, lines for a
    ''' product before lines for all products.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        Return "b.TimeFrameType,a.ProductID desc,a.TimeFrameID,a.LineNumber"
    End Function

    Public Class CTimeFrameDRecord
        Inherits TKeyLineDetailRecord
        Public TFName As String = ""
        Public TimeFrameType As lbeTimeFrameType = lbeTimeFrameType.SpecialDate
        Public BeginDate As Date = CFormat.ZeroDate
        Public EndDate As Date = CFormat.ZeroDate
        Public BeginDay As Integer = 0
        Public EndDay As Integer = 0
        Public BeginTime As Integer = 0
        Public EndTime As Integer = 0
        Public ProductID As Integer = 0
        Public DiscountFactor As Single = 100
        Public ScoreFactor As Single = 100

        Public Sub New(ByVal oTable As CTimeFrameDTbl)
            MyBase.New(oTable)
        End Sub

        Public Function GetTFName() As String
            Return TFName
        End Function

        ''' <summary>
        ''' True when dTime falls in this line's period and the line is for nProductID or for all
        ''' products.
        ''' </summary>
        Friend Function IsMatched(ByVal dTime As Date, ByVal nProductID As Integer) As Boolean
            If ProductID <> 0 AndAlso ProductID <> nProductID Then Return False
            Dim nDay As Integer
            Select Case TimeFrameType
                Case lbeTimeFrameType.SpecialDate
                    If dTime.Date < BeginDate.Date OrElse dTime.Date > EndDate.Date Then Return False
                Case Else
                    Select Case TimeFrameType
                        Case lbeTimeFrameType.EveryYear : nDay = dTime.Month * 100 + dTime.Day
                        Case lbeTimeFrameType.EveryMonth : nDay = dTime.Day
                        Case Else : nDay = Weekday(dTime, FirstDayOfWeek.Sunday)
                    End Select
                    If nDay < BeginDay OrElse nDay > EndDay Then Return False
            End Select
            Dim nTime As Integer = dTime.Hour * 100 + dTime.Minute
            If (BeginTime > 0 OrElse EndTime > 0) AndAlso (nTime < BeginTime OrElse nTime > EndTime) Then Return False
            Return True
        End Function

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("TFName").Value = TFName
                    .Item("TimeFrameType").Value = TimeFrameType
                    .Item("BeginDate").Value = BeginDate
                    .Item("EndDate").Value = EndDate
                    .Item("BeginDay").Value = BeginDay
                    .Item("EndDay").Value = EndDay
                    .Item("BeginTime").Value = BeginTime
                    .Item("EndTime").Value = EndTime
                    .Item("ProductID").Value = ProductID
                    .Item("DiscountFactor").Value = DiscountFactor
                    .Item("ScoreFactor").Value = ScoreFactor
                Else
                    TFName = .Item("TFName").Value
                    TimeFrameType = .Item("TimeFrameType").Value
                    BeginDate = .Item("BeginDate").Value
                    EndDate = .Item("EndDate").Value
                    BeginDay = .Item("BeginDay").Value
                    EndDay = .Item("EndDay").Value
                    BeginTime = .Item("BeginTime").Value
                    EndTime = .Item("EndTime").Value
                    ProductID = .Item("ProductID").Value
                    DiscountFactor = .Item("DiscountFactor").Value
                    ScoreFactor = .Item("ScoreFactor").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
