Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sales
''' <summary>
''' 店内设定参数-时段(折扣)规则 (Sales_ShopParam_TimeRule): the time frames whose discount and score
''' factors a shop applies; each table instance holds the frames of one kind (special dates, or
''' yearly, monthly, weekly frames).
''' </summary>
Public Class CShopParamTimeRuleTbl
    Inherits TKeyLineDetailTbl

    ''' <summary>
    ''' The time-frame kind is fixed for this instance. It filters what is selected, it is stamped
    ''' on new records, and it is passed on to copies made by NewTable.
    ''' </summary>
    Protected m_TimeFrameType As lbeTimeFrameType

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oParentRecord As TVIPCardRecord, ByVal eType As lbeTimeFrameType)
        MyBase.New(oApp, "Sales_ShopParam_TimeRule", oParentRecord, "ShopID", "店面")
        m_TimeFrameType = eType
        TableText = "时段规则"
        With Fields
            .AddNumericField("TimeFrameID", "时段", MyNumericDataType.Integer, 0, 0)
            ' The kind is hidden from the grid because every row of this instance has the same
            ' kind, set by the record constructor.
            .AddNumericField("TimeFrameType", "时段类型", MyNumericDataType.Byte, 0, 0).ShowInGrid = False
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CShopParamTimeRuleRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        ' The copy keeps the kind, so it selects the same subset of rows.
        Return New CShopParamTimeRuleTbl(App, ParentRecord, m_TimeFrameType)
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        ' The kind's integer value is ANDed onto the base condition. An instance built for
        ' EveryWeek selects only the rows stored with EveryWeek's value, even though all kinds
        ' share one database table.
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "TimeFrameType=" & CInt(m_TimeFrameType))
    End Function

    Public Class CShopParamTimeRuleRecord
        Inherits TKeyLineDetailRecord
        Public TimeFrameID As Integer = 0
        Public TimeFrameType As lbeTimeFrameType = lbeTimeFrameType.SpecialDate

        Public Sub New(ByVal oTable As CShopParamTimeRuleTbl)
            MyBase.New(oTable)
            ' New records take the table's kind, so a row saved through this table is found again
            ' by its own filter.
            TimeFrameType = oTable.m_TimeFrameType
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("TimeFrameID").Value = TimeFrameID
                    .Item("TimeFrameType").Value = TimeFrameType
                Else
                    TimeFrameID = .Item("TimeFrameID").Value
                    TimeFrameType = .Item("TimeFrameType").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
