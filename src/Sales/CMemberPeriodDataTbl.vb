' Builds a per-member summary of stored value and points over a date range. The constructor fixes
' the range and declares the three output fields. The select SQL sums StoredValueAmount and
' StoredScoreQty from Sales_MemberStoredValHistory for each RegisterID and MemberID pair, and the
' where segment keeps only rows whose StoredDate falls inside the range. Each result row becomes a
' CMemberPeriodDataRecord, which copies values between its public members and the table's fields
' through SyncWithFields.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.VBAFuncRef.TCollectionUcaseKey

Namespace Sales
    ''' <summary>
    ''' 获取会员储值卡储值，扣款，存量等信息明细
    ''' </summary>
    Public Class CMemberPeriodDataTbl
        Inherits VIPCardLibrary.TVIPCardTable

        ''' <summary>
        ''' Holds the start after CFormat.GetEnquiryStartDate has adjusted it, so StartDate, the
        ''' where segment and NewTable all use the adjusted value rather than the caller's date.
        ''' </summary>
        Private m_StartDate As Date
        ''' <summary>
        ''' Holds the end after CFormat.GetEnquiryEndDate has adjusted it, used the same way as
        ''' m_StartDate.
        ''' </summary>
        Private m_EndDate As Date
        Sub New(ByVal oApp As TCommonApplicationLib, ByVal dStartDate As Date, ByVal dEndDate As Date)
            MyBase.New(oApp, "Sales_MemberStoredValHistory")
            Me.TableText = "会员区间储值，积分数据汇总"
            m_StartDate = CFormat.GetEnquiryStartDate(dStartDate)
            m_EndDate = CFormat.GetEnquiryEndDate(dEndDate)

            With Me.Fields
                ' MemberID is the only key field, the same value the record returns from
                ' UniqueKey.
                .AddNumericField("MemberID", "MemberID", MyNumericDataType.Integer, 0, 0).IsPrimaryKey = True
                .AddNumericField("StoredValueAmount", "可用储值", MyNumericDataType.Decimal, 0, 0)
                With .AddNumericField("StoredScoreQty", "可用积分", MyNumericDataType.Integer, 0, 0)
                    ' Shown with no decimals, even though the record holds this value as a Single.
                    .TextFormat = "0"
                End With
            End With

            Me.Rows.HasKeyList = True
        End Sub
        Public ReadOnly Property StartDate() As Date
            Get
                Return m_StartDate
            End Get
        End Property
        Public ReadOnly Property EndDate() As Date
            Get
                Return m_EndDate
            End Get
        End Property

        Public Overrides Function GenValuesForRecAddModify(sender As Object, e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean

        End Function

        Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
            Return New CMemberPeriodDataRecord(Me)
        End Function

        Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
            ' The copy gets the same App and the same date range, so it selects the same period.
            Return New CMemberPeriodDataTbl(Me.App, Me.StartDate, Me.EndDate)
        End Function
        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            Dim sSql As String

            ' BETWEEN includes both ends. The range is ANDed with the base where text so that the
            ' base filters still apply.
            sSql = "(StoredDate between " & DB.AddC(Me.StartDate) & " and " & DB.AddC(Me.EndDate) & ")"
            sSql = MergeWhere_And(sSql, MyBase.OnGetWhereSegment_SelectAll)

            Return sSql
        End Function

        Public Overrides Function GetSelectAllSql() As String
            Dim sFieldList As String
            Dim sWhere As String
            Dim sSql As String

            ' Each RegisterID and MemberID pair gives one row. For example, three history rows of
            ' 100, 30 and 20 in range give a StoredValueAmount of 150.
            sFieldList = "RegisterID,MemberID,Sum(StoredValueAmount) as StoredValueAmount,Sum(StoredScoreQty) as StoredScoreQty"

            sWhere = Me.GetWhereSegment_SelectAll


            ' The group by lists exactly the two columns in sFieldList that are not summed, which
            ' SQL requires. The order by returns rows sorted by register and then by member.
            sSql = DB.SelectHead & sFieldList & " from " & Me.TableName & ValidatedWhere(sWhere) & " group by RegisterID,MemberID order by RegisterID,MemberID"
            Return sSql
        End Function

        Public Class CMemberPeriodDataRecord
            Inherits VIPCardLibrary.TVIPCardRecord

            Public MemberID As Integer = 0
            Public StoredValueAmount As Decimal = 0
            Public StoredScoreQty As Single = 0

            Public Overrides Function UniqueKey() As String
                ' The Integer is converted to String implicitly, so a MemberID of 42 gives the key
                ' "42".
                Return MemberID
            End Function

            Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
                MyBase.New(oTable)

            End Sub

            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                ' Base fields are synced first, then this record's three members.
                MyBase.SyncWithFields(bRecordToField)
                Dim userFields As TFieldList = Table.Fields

                ' True pushes the members into the fields. False reads each field Value back,
                ' converted to the member's type.
                If bRecordToField Then '---记录到字段值
                    userFields("MemberID").Value = MemberID
                    userFields("StoredValueAmount").Value = StoredValueAmount
                    userFields("StoredScoreQty").Value = StoredScoreQty
                Else '---字段值到记录
                    MemberID = userFields("MemberID").Value
                    StoredValueAmount = userFields("StoredValueAmount").Value
                    StoredScoreQty = userFields("StoredScoreQty").Value
                End If
            End Sub
        End Class

    End Class
End Namespace
