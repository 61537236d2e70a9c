Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.Order
Imports VIPCardLibrary.HumanResources

Namespace Formulas.Undo
    ''' <summary>
    ''' 撤消一张已结账的单据：会员（及推荐人）储值历史记录放入回收站并冲回会员数据，员工提成记录放入回收站，
    ''' 冲回库存，最后把单据本身放入回收站。All of it runs in one transaction.
    ''' </summary>
    Public MustInherit Class CUndoSalesOrderBase
        Implements IUndoOrder

        Private m_App As TVIPCardApplicationLib
        Private m_OrderID As Long
        ''' <summary>
        ''' Set before OnLoadOrderInfo runs, so an override that reads RefSalesOrderHeaderRecord or
        ''' MemberRecord does not start a second load, and a load that throws is not retried.
        ''' </summary>
        Private m_Loaded As Boolean = False
        ''' <summary>
        ''' Subclasses read these two fields directly. They stay Nothing until a property read,
        ''' CanUndo or ExecUndo has triggered pLoadOrderInfo.
        ''' </summary>
        Protected m_RefSalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord = Nothing
        Protected m_MemberRecord As CMemberTbl.CMemberRecord = Nothing

        Public Sub New(ByVal oApp As TVIPCardApplicationLib, ByVal nOrderID As Long)
            If oApp Is Nothing Then Throw New Exception("oApp is nothing.")
            m_App = oApp
            m_OrderID = nOrderID
        End Sub

        Public ReadOnly Property App() As TVIPCardApplicationLib
            Get
                Return m_App
            End Get
        End Property

        Public ReadOnly Property OrderID() As Long
            Get
                Return m_OrderID
            End Get
        End Property

        ''' <summary>
        ''' The order being undone, as read from the database.
        ''' </summary>
        Public ReadOnly Property RefSalesOrderHeaderRecord() As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
            Get
                ' Reading this property the first time loads the order, its lines and its member
                ' in one go.
                pLoadOrderInfo()
                Return m_RefSalesOrderHeaderRecord
            End Get
        End Property

        Public ReadOnly Property MemberRecord() As CMemberTbl.CMemberRecord
            Get
                pLoadOrderInfo()
                Return m_MemberRecord
            End Get
        End Property

        Private Sub pLoadOrderInfo()
            If m_Loaded Then Exit Sub
            m_Loaded = True
            Me.OnLoadOrderInfo()
        End Sub

        ''' <summary>
        ''' 读出单据、明细和会员。A missing order leaves RefSalesOrderHeaderRecord with OrderID 0.
        ''' </summary>
        Protected Overridable Sub OnLoadOrderInfo()
            Dim oOrderTbl As New CSalesOrderHeaderTbl(m_App, False, lbeSalesOrderType.Unknown)
            ' The record starts empty and carries only the requested ID. GetDetail fills it only
            ' when that order exists.
            m_RefSalesOrderHeaderRecord = oOrderTbl.NewRecord(lbeRecordState.EmptyRecord)
            m_RefSalesOrderHeaderRecord.OrderID = m_OrderID
            If m_OrderID > 0 AndAlso m_RefSalesOrderHeaderRecord.GetDetail() Then
                ' The header is set on the table before the detail lines are loaded.
                oOrderTbl.CurOrderHeaderRecord = m_RefSalesOrderHeaderRecord
                m_RefSalesOrderHeaderRecord.OrderDetailTbl.LoadFromTable()
            Else
                ' A zero or negative nOrderID skips the lookup entirely. Either way the ID ends at
                ' 0, which CanUndo rejects.
                m_RefSalesOrderHeaderRecord.OrderID = 0
            End If

            Dim oMemberTbl As New CMemberTbl(m_App, False, False)
            m_MemberRecord = oMemberTbl.NewRecord(lbeRecordState.EmptyRecord)
            ' With no member, MemberRecord is still an empty record rather than Nothing, so
            ' pUndoInventory can always hand it to CMemberProductInventoryTbl.
            m_MemberRecord.MemberID = m_RefSalesOrderHeaderRecord.MemberID
            If m_MemberRecord.MemberID > 0 Then m_MemberRecord.GetDetail()
        End Sub

        ''' <summary>
        ''' 能否撤单：单据必须存在且未撤消，并且其类型允许撤单（CanDelete 把原因放入 DB.Errors）。
        ''' </summary>
        Public Overridable Function CanUndo() As Boolean Implements IUndoOrder.CanUndo
            pLoadOrderInfo()
            ' A nonzero DeleteFlag marks an order that was already undone. Error 1001 in DB.Errors
            ' gives the caller the reason for the refusal.
            If m_RefSalesOrderHeaderRecord.OrderID <= 0 OrElse m_RefSalesOrderHeaderRecord.DeleteFlag <> 0 Then
                m_App.DB.Errors.Add(1001, "CanUndo", "单据不存在或已撤消")
                Return False
            End If
            Return m_RefSalesOrderHeaderRecord.CanDelete()
        End Function

        Public Function ExecUndo() As Boolean Implements IUndoOrder.ExecUndo
            ' A refusal starts no transaction; the reason is already in DB.Errors.
            If Not Me.CanUndo() Then Return False
            With m_App.DB
                .BeginTransaction()
                Me.OnExecUndo()
                ' Success depends only on DB.Errors, not on anything OnExecUndo returns. Any entry
                ' in the collection, even one added before this call, rolls back every write of
                ' the undo.
                If .Errors.Count > 0 Then
                    .RollbackTransaction()
                    Return False
                End If
                .CommitTransaction()
            End With
            ' Undone: the same object refuses a second undo.
            m_RefSalesOrderHeaderRecord.DeleteFlag = 1
            Return True
        End Function

        ''' <summary>
        ''' The reversal itself; subclasses add their own records after calling it.
        ''' </summary>
        Protected Overridable Sub OnExecUndo()
            ' 会员及推荐人的储值历史：回收时冲回各自的会员数据。
            Dim oMemberHistoryTbl As New CMemberStoredValHistoryTblEx(m_App)
            oMemberHistoryTbl.UserFilterWhere = "OrderID=" & CStr(m_OrderID)
            oMemberHistoryTbl.LoadFromTable()
            For i As Integer = 0 To oMemberHistoryTbl.Rows.UBound
                ' Each history row belongs to this order, whether it is the member's or the
                ' introducer's. Recycling a row also reverses that member's data.
                CType(oMemberHistoryTbl.Rows(i), CMemberStoredValHistoryTblEx.CMemberStoredValHistoryRecordEx).PutToRecycle()
            Next

            ' 员工提成记录。
            Dim oWorkerHistoryTbl As New CWorkerStoredValHistoryTblEx(m_App)
            oWorkerHistoryTbl.LoadByOrderID(m_OrderID)
            For i As Integer = 0 To oWorkerHistoryTbl.Rows.UBound
                CType(oWorkerHistoryTbl.Rows(i), TVIPCardRecord).PutToRecycle()
            Next

            ' pUndoInventory reads the header's StoredOrderType and the detail lines loaded
            ' earlier, so it runs before the header is recycled.
            pUndoInventory()

            ' The header goes to the recycle bin last, after every record that depends on it.
            m_RefSalesOrderHeaderRecord.PutToRecycle()
        End Sub

        ''' <summary>
        ''' 冲回库存：销售单退回店面库存；计次消费单退回会员的计次数量；储次单扣回存入的计次数量。
        ''' </summary>
        Private Sub pUndoInventory()
            Dim oDetailTbl As CSalesOrderDetailTbl = m_RefSalesOrderHeaderRecord.OrderDetailTbl
            Dim oMemberInventoryTbl As CMemberProductInventoryTbl = Nothing
            For i As Integer = 0 To oDetailTbl.Rows.UBound
                Dim oDetailRecord As CSalesOrderDetailTbl.CSalesOrderDetailRecord = oDetailTbl.Rows(i)
                ' The sale and consumption branches use this unsigned quantity. For example,
                ' QtyOrdered of -3 or 3 both give fQty 3. The storing branch uses the signed
                ' QtyOrdered instead.
                Dim fQty As Single = System.Math.Abs(oDetailRecord.QtyOrdered)
                ' Any other order type leaves stock untouched.
                Select Case m_RefSalesOrderHeaderRecord.StoredOrderType
                    Case lbeSalesOrderType.销售单
                        ' The sale applied (0, -qty, -qty) to the shop's stock.
                        Products.CProductInventoryTbl.Undo_SalesProductInventory(m_App, m_RefSalesOrderHeaderRecord.ShopID, oDetailRecord.ProductID, 0, -fQty, -fQty)
                    Case lbeSalesOrderType.计次消费单, lbeSalesOrderType.储次单
                        ' The member inventory table is created at most once per undo, and only
                        ' for count orders.
                        If oMemberInventoryTbl Is Nothing Then oMemberInventoryTbl = New CMemberProductInventoryTbl(m_App, m_MemberRecord)
                        Dim oInventoryRecord As CMemberProductInventoryTbl.CMemberProductInventoryRecord = oMemberInventoryTbl.NewRecord(lbeRecordState.EmptyRecord)
                        oInventoryRecord.ProductID = oDetailRecord.ProductID
                        ' A product that is not in the member's inventory is skipped without
                        ' adding an error, so the undo still commits.
                        If oInventoryRecord.GetDetail() Then
                            ' A consumption's counts come back, its lifetime total stays; a storing takes both back.
                            If m_RefSalesOrderHeaderRecord.StoredOrderType = lbeSalesOrderType.计次消费单 Then
                                ' Consumption of 3 with Quantity 15 gives Quantity 18; TotalQty
                                ' stays the same.
                                oInventoryRecord.Quantity += fQty
                            Else
                                ' Storing 10 with Quantity 25 and TotalQty 40 gives Quantity 15
                                ' and TotalQty 30.
                                oInventoryRecord.Quantity -= oDetailRecord.QtyOrdered
                                oInventoryRecord.TotalQty -= oDetailRecord.QtyOrdered
                            End If
                            ' The record is marked modified before it is submitted, so the changed
                            ' counts are written.
                            oInventoryRecord.SetModified()
                            oInventoryRecord.SubmitExtend(False)
                        End If
                End Select
            Next
        End Sub
    End Class
End Namespace
