' Two argument holders describe an order-detail line that is being added or removed. Each one
' carries the member record and the order header record, and reads OrderType through from the
' header. The add arguments take either a bare product ID or a full product record. With a bare
' ID, ProductRecord stays Nothing, so only ProductID identifies the product. ServiceTotalAmount is
' the only writable member, and nothing here sets it beyond its starting zero.
Imports VIPCardLibrary.Products

Namespace Sales
Public Class COrderDetailRecordAddArgs
    Protected m_MemberRecord As CMemberTbl.CMemberRecord
    Protected m_ProductID As String = ""
    Protected m_QtyOrdered As Single = 0
    Protected m_ProductRecord As CProductTbl.CProductRecord
    Protected m_OrderRecord As COrderHeaderTable.COrderHeaderRecord

    Public ServiceTotalAmount As Single = 0


    Public Sub New(ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oOrderRecord As COrderHeaderTable.COrderHeaderRecord, ByVal sProductID As String, ByVal nQtyOrdered As Single)
        ' A quantity of zero or below becomes 1, so -2 or 0 is stored as 1, while 0.5 is kept as
        ' it is.
        If nQtyOrdered <= 0 Then nQtyOrdered = 1
        m_MemberRecord = oMemberRecord
        m_ProductID = sProductID
        m_QtyOrdered = nQtyOrdered
        m_OrderRecord = oOrderRecord
    End Sub
    ''' <summary>
    ''' The product ID is taken from the record itself, so both overloads leave ProductID filled.
    ''' </summary>
    Public Sub New(ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oOrderRecord As COrderHeaderTable.COrderHeaderRecord, ByVal oProductRecord As CProductTbl.CProductRecord, ByVal nQtyOrdered As Single)

        ' The record must exist because ProductID is read from it. The string overload has no such
        ' check and stores whatever ID it is given.
        If oProductRecord Is Nothing Then
            Throw New Exception("oProductRecord is nothing.")
        End If

        If nQtyOrdered <= 0 Then nQtyOrdered = 1

        m_MemberRecord = oMemberRecord
        m_ProductID = oProductRecord.ProductID
        m_OrderRecord = oOrderRecord
        m_QtyOrdered = nQtyOrdered
        m_ProductRecord = oProductRecord
    End Sub
    ''' <summary>
    ''' Reads the order record on every call and needs it to be non-Nothing, which neither
    ''' constructor checks.
    ''' </summary>
    ReadOnly Property OrderType() As lbeOrderType
        Get
            Return m_OrderRecord.FNOrderType
        End Get
    End Property
    ReadOnly Property MemberRecord() As CMemberTbl.CMemberRecord
        Get
            Return m_MemberRecord
        End Get
    End Property
    ReadOnly Property ProductRecord() As CProductTbl.CProductRecord
        Get
            Return m_ProductRecord
        End Get
    End Property
    ReadOnly Property ProductID() As String
        Get
            Return m_ProductID
        End Get
    End Property
    ''' <summary>
    ''' The Single is converted to String on return, so a quantity of 3 comes back as "3".
    ''' </summary>
    ReadOnly Property QtyOrdered() As String
        Get
            Return m_QtyOrdered
        End Get
    End Property
End Class
Public Class COrderDetailRecordRemoveArgs
    Protected m_MemberRecord As CMemberTbl.CMemberRecord
    Protected m_OrderRecord As COrderHeaderTable.COrderHeaderRecord
    Protected m_OrderDetailRecord As COrderDetailTable.COrderDetailRecord
    Public Sub New(ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal oOrderRecord As COrderHeaderTable.COrderHeaderRecord, ByVal oOrderDetailRecord As COrderDetailTable.COrderDetailRecord)
        m_OrderDetailRecord = oOrderDetailRecord
        m_MemberRecord = oMemberRecord
        m_OrderRecord = oOrderRecord
    End Sub
    ''' <summary>
    ''' Like the add arguments, this depends on the order record passed to the constructor not being
    ''' Nothing.
    ''' </summary>
    ReadOnly Property OrderType() As lbeOrderType
        Get
            Return m_OrderRecord.FNOrderType
        End Get
    End Property
    ReadOnly Property MemberRecord() As CMemberTbl.CMemberRecord
        Get
            Return m_MemberRecord
        End Get
    End Property
    ReadOnly Property OrderDetailRecord() As COrderDetailTable.COrderDetailRecord
        Get
            Return m_OrderDetailRecord
        End Get
    End Property
End Class
End Namespace
