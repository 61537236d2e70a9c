' Gathers what is needed to view one sales order, all inside the constructor. It makes the given
' header the current record of its table and then loads that header's detail lines. It loads the
' order's member by MemberID. It also builds two enquiries over member and worker stored-value
' history, both filtered by the order's ID. The properties only return what the constructor built.
Imports lbDataAccessHelper

Namespace Sales.Order

Public Class CGetOrderDetail
    Protected m_SalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
    Protected m_MemberRecord As CMemberTbl.CMemberRecord
    Protected m_OrderStoredValHistoryEnquiry As COrderStoredValHistoryEnquiry
	Protected m_OrderWorkerStoredValEnqiry As HumanResources.COrderWorkerStoredValEnqiry

    Public Sub New(ByVal oSalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord)
        Dim oMemberTable As CMemberTbl

        m_SalesOrderHeaderRecord = oSalesOrderHeaderRecord
        With CType(m_SalesOrderHeaderRecord.Table, CSalesOrderHeaderTbl)
            ' The header becomes the table's current record before its detail table is loaded.
            .CurRecord = m_SalesOrderHeaderRecord
            m_SalesOrderHeaderRecord.OrderDetailTbl.LoadFromTable()

            oMemberTable = New CMemberTbl(m_SalesOrderHeaderRecord.App, False, False)
			' Starts from an empty member record and sets only the ID, so GetDetail can fill in
			' the rest for that member.
			m_MemberRecord = oMemberTable.NewRecord(lbnDataAccess.lbeRecordState.EmptyRecord)
			m_MemberRecord.MemberID = m_SalesOrderHeaderRecord.MemberID
            m_MemberRecord.GetDetail()

            Dim oTable As New CMemberStoredValHistoryTblEx(oSalesOrderHeaderRecord.App)
            m_OrderStoredValHistoryEnquiry = New COrderStoredValHistoryEnquiry(oTable, m_SalesOrderHeaderRecord.OrderID)

			Dim oWorkerStoredValHistoryTbl As New HumanResources.CWorkerStoredValHistoryTblEx(m_SalesOrderHeaderRecord.App)
			m_OrderWorkerStoredValEnqiry = New HumanResources.COrderWorkerStoredValEnqiry(oWorkerStoredValHistoryTbl, m_SalesOrderHeaderRecord.OrderID)
        End With
    End Sub

    Public ReadOnly Property MemberRecord() As CMemberTbl.CMemberRecord
        Get
            Return m_MemberRecord
        End Get
    End Property

    Public ReadOnly Property OrderStoredValHistoryEnquiry() As COrderStoredValHistoryEnquiry
        Get
            Return m_OrderStoredValHistoryEnquiry
        End Get
    End Property

    Public ReadOnly Property SalesOrderHeaderRecord() As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
        Get
            Return m_SalesOrderHeaderRecord
        End Get
    End Property

    ''' <summary>
    ''' Returns the header record's own detail table, which the constructor already loaded, rather
    ''' than a separate instance.
    ''' </summary>
    Public ReadOnly Property OrderDetailTbl() As CSalesOrderDetailTbl
        Get
            Return m_SalesOrderHeaderRecord.OrderDetailTbl
        End Get
    End Property

	Public ReadOnly Property OrderWorkerStoredValEnqiry() As HumanResources.COrderWorkerStoredValEnqiry
		Get
			Return m_OrderWorkerStoredValEnqiry
		End Get
	End Property
End Class

End Namespace
