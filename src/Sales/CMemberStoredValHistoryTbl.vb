Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales
''' <summary>
''' The stored-value history (Sales_MemberStoredValHistory) of one member, optionally of one order.
''' It is CMemberStoredValHistoryTblEx bound to a member and order: new entries take the member's
''' MemberID and the order's OrderID and OrderNumber, and loads select only their entries.
''' </summary>
Public Class CMemberStoredValHistoryTbl
    Inherits CMemberStoredValHistoryTblEx

    Protected m_MemberRecord As CMemberTbl.CMemberRecord
    Protected m_SalesOrderHeaderRecord As Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord)
        Me.New(oApp, oMemberRecord, Nothing)
    End Sub

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oSalesOrderHeaderRecord As Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
        MyBase.New(oApp)
        m_MemberRecord = oMemberRecord
        m_SalesOrderHeaderRecord = oSalesOrderHeaderRecord
    End Sub

    Public ReadOnly Property MemberRecord() As CMemberTbl.CMemberRecord
        Get
            Return m_MemberRecord
        End Get
    End Property

    Public ReadOnly Property SalesOrderHeaderRecord() As Order.CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
        Get
            Return m_SalesOrderHeaderRecord
        End Get
    End Property

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberStoredValHistoryRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CMemberStoredValHistoryTbl(App, m_MemberRecord, m_SalesOrderHeaderRecord)
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sWhere As String = ""
        If Not m_MemberRecord Is Nothing Then sWhere = FdPrefix & "MemberID=" & m_MemberRecord.MemberID
        If Not m_SalesOrderHeaderRecord Is Nothing Then sWhere = MergeWhere_And(sWhere, FdPrefix & "OrderID=" & m_SalesOrderHeaderRecord.OrderID)
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), sWhere)
    End Function

    Public Class CMemberStoredValHistoryRecord
        Inherits CMemberStoredValHistoryRecordEx

        Public OrderNumber As Long = 0

        Public Sub New(ByVal oTable As CMemberStoredValHistoryTbl)
            MyBase.New(oTable)
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            If bRecordToField Then Table.Fields("OrderNumber").Value = OrderNumber Else OrderNumber = Table.Fields("OrderNumber").Value
        End Sub

        ''' <summary>
        ''' Besides the ID, date and shop of the base, a new entry takes the member and the order
        ''' (saved before it in the same batch, so its OrderID is known) and the entry's year and month.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            With CType(Table, CMemberStoredValHistoryTbl)
                If Not .MemberRecord Is Nothing Then MemberID = .MemberRecord.MemberID
                If Not .SalesOrderHeaderRecord Is Nothing Then
                    OrderID = .SalesOrderHeaderRecord.OrderID
                    OrderNumber = .SalesOrderHeaderRecord.OrderNumber
                End If
            End With
            YearID = StoredDate.Year
            MonthID = StoredDate.Month
        End Sub
    End Class
End Class
End Namespace
