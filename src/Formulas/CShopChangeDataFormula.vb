' Records a manual adjustment to one of a shop's stored balances (stored value, score or message
' count) as a new sales order header plus a shop stored-value history row. The constructor picks
' the order type from the data type and creates both empty records. Callers then set
' ShopAdjustdData, OrderNote and TotalAmountDiscount and call OnValid to check a deduction against
' the current balance. SubmitExtend then fills both records and submits them. GetLogMsg and
' AddSysLog write a text log line describing the same operation.
Option Explicit On
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports VIPCardLibrary.Sales.Order
Imports lbDataAccessHelper.lbnDataAccess
Namespace Formulas
Public Class CShopChangeDataFormula
    ''' <summary>
    ''' Only ever set to ChangeData in this class; exposed read-only through ShopDataChangeType.
    ''' </summary>
    Protected m_ShopDataChangeType As lbeShopDataChangeType = lbeShopDataChangeType.ChangeData
    Private m_ShopDataType As lbeShopDataType = lbeShopDataType.StoredValue
    Private m_ShopDataOpType As lbeShopDataOpType = lbeShopDataOpType.Increase
    Protected m_ShopDataRecord As CShopDataTbl.CShopDataRecord = Nothing
    Private m_ShopStoredValHistoryTbl As CShopStoredValHistoryTbl = Nothing
    Private m_ShopStoredValHistoryRecord As CShopStoredValHistoryTbl.CShopStoredValHistoryRecord

    Protected m_SalesOrderHeaderTbl As CSalesOrderHeaderTbl = Nothing
    Protected m_SalesOrderHeaderRecord As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord = Nothing
    
    ''' <summary>
    ''' Magnitude of the adjustment. OnUpdateData negates it for Decrease, so callers pass a
    ''' positive number in either direction.
    ''' </summary>
    Public ShopAdjustdData As Single = 0
    Public OrderNote As String = ""

    ''' <summary>
    ''' Written to both TotalAmount and TotalAmountDiscount of the order header.
    ''' </summary>
    Public TotalAmountDiscount As Double = 0

    Public Sub New(ByVal oShopDataRecord As CShopDataTbl.CShopDataRecord, ByVal eShopDataType As lbeShopDataType, ByVal eShopDataOpType As lbeShopDataOpType)
        m_ShopDataChangeType = lbeShopDataChangeType.ChangeData
        ' Must be assigned before the Select below, because App reads ShopDataRecord.App to build
        ' the order table.
        m_ShopDataRecord = oShopDataRecord
        m_ShopStoredValHistoryTbl = New CShopStoredValHistoryTbl(oShopDataRecord.App, False)
        m_ShopStoredValHistoryRecord = m_ShopStoredValHistoryTbl.NewRecord()
        m_ShopDataType = eShopDataType
        m_ShopDataOpType = eShopDataOpType
        ' Any data type not listed here falls back to the 店面充储值 order type.
        Select Case ShopDataType
            Case lbeShopDataType.StoredValue
                m_SalesOrderHeaderTbl = New CSalesOrderHeaderTbl(App, False, lbeSalesOrderType.店面充储值)
            Case lbeShopDataType.StoredScore
                m_SalesOrderHeaderTbl = New CSalesOrderHeaderTbl(App, False, lbeSalesOrderType.店面充积分)
            Case lbeShopDataType.StoredMsg
                m_SalesOrderHeaderTbl = New CSalesOrderHeaderTbl(App, False, lbeSalesOrderType.店面充短信)
            Case Else
                m_SalesOrderHeaderTbl = New CSalesOrderHeaderTbl(App, False, lbeSalesOrderType.店面充储值)
        End Select
        m_SalesOrderHeaderRecord = m_SalesOrderHeaderTbl.NewRecord()
    End Sub
    Public ReadOnly Property SalesOrderHeaderTbl() As CSalesOrderHeaderTbl
        Get
            Return m_SalesOrderHeaderTbl
        End Get
    End Property

    Public ReadOnly Property ShopDataType() As lbeShopDataType
        Get
            Return m_ShopDataType
        End Get
    End Property
    Public Property ShopDataOpType() As lbeShopDataOpType
        Get
            Return m_ShopDataOpType
        End Get
        Set(ByVal value As lbeShopDataOpType)
            m_ShopDataOpType = value
        End Set
    End Property
    
    Public ReadOnly Property ShopStoredValHistoryRecord() As CShopStoredValHistoryTbl.CShopStoredValHistoryRecord
        Get
            Return m_ShopStoredValHistoryRecord
        End Get
    End Property
    Public ReadOnly Property ShopStoredValHistoryTbl() As CShopStoredValHistoryTbl
        Get
            Return m_ShopStoredValHistoryTbl
        End Get
    End Property

    Public ReadOnly Property ShopDataChangeType() As lbeShopDataChangeType
        Get
            Return m_ShopDataChangeType
        End Get
    End Property
    Public ReadOnly Property ShopDataRecord() As CShopDataTbl.CShopDataRecord
        Get
            Return m_ShopDataRecord
        End Get
    End Property
    Public ReadOnly Property SalesOrderHeaderRecord() As CSalesOrderHeaderTbl.CSalesOrderHeaderRecord
        Get
            Return m_SalesOrderHeaderRecord
        End Get
    End Property

    Public Overridable Function OnValid() As Boolean
        ' The balance is compared with the absolute value, so 80 and -80 are checked alike; with
        ' StoredValueAmount 50, either one fails and shows a critical message box.
        Dim AbsAdjustdData As Single = Math.Abs(ShopAdjustdData)
        ' Increase is never checked and always passes.
        If ShopDataOpType = lbeShopDataOpType.Decrease Then
            Select Case ShopDataType
                Case lbeShopDataType.StoredValue
                    If m_ShopDataRecord.StoredValueAmount < AbsAdjustdData Then
                        MsgBox("该店铺拥有的储值不足，不能扣除！", MsgBoxStyle.Critical, "系统提示")
                        Return False
                    End If
                Case lbeShopDataType.StoredScore
                    If m_ShopDataRecord.StoredScoreQty < AbsAdjustdData Then
                        MsgBox("该店铺拥有的积分不足，不能扣除！", MsgBoxStyle.Critical, "系统提示")
                        Return False
                    End If
                Case lbeShopDataType.StoredMsg
                    If m_ShopDataRecord.StoredMsgCount < AbsAdjustdData Then
                        MsgBox("该店铺拥有的短信不足，不能扣除！", MsgBoxStyle.Critical, "系统提示")
                        Return False
                    End If
            End Select
        End If
        Return True
    End Function
    Protected Overridable Function OnUpdateData() As Boolean
        ' Example: ShopAdjustdData 30 with Decrease gives -30, which is stored on both records and
        ' selects the deduction reason below.
        Dim AdjustdData As Single = ShopAdjustdData
        If Me.ShopDataOpType = lbeShopDataOpType.Decrease Then
            AdjustdData = -Me.ShopAdjustdData
        End If
        With m_SalesOrderHeaderRecord
            ' Values are generated only when there is no order ID yet, so running this again on
            ' the same formula keeps the same order.
            If .OrderID < 1 Then
                .GenerateValuesForNewRecord()
            End If
            .MemberID = 0
            Select Case ShopDataType
                Case lbeShopDataType.StoredValue
                    .StoredValueAmount = AdjustdData
                Case lbeShopDataType.StoredScore
                    .StoredScoreQty = AdjustdData
                Case lbeShopDataType.StoredMsg
                    ' The message count is stored in the header's StoredSysScoreQty field.
                    .StoredSysScoreQty = AdjustdData
            End Select
            .OrderNote = OrderNote
            .TotalAmount = TotalAmountDiscount
            .TotalAmountDiscount = TotalAmountDiscount
            ' The order is tagged with the operating shop, while the history row below carries the
            ' adjusted shop's ID.
            .ShopID = App.OpShopID
        End With

        ' This block reads OrderID and OrderNumber from the header, so the header block above must
        ' run first.
        With Me.ShopStoredValHistoryRecord
            .GenerateValuesForNewRecord()
            .EmptyCalcValues()
            .RefOrderID = m_SalesOrderHeaderRecord.OrderID
            .RefOrderNumber = m_SalesOrderHeaderRecord.OrderNumber
            .ShopID = Me.ShopDataRecord.ShopID

            Select Case ShopDataType
                Case lbeShopDataType.StoredValue
                    .StoredValueAmount = AdjustdData
                    ' The test is >= 0, so a zero adjustment counts as an increase.
                    .StoredValueReasonID = IIf(AdjustdData >= 0.0, _
                        lbeShopStoredValueReason.运营商增加储值, _
                        lbeShopStoredValueReason.运营商扣除储值)
                    .RefReasonID = lbeStoredValReasonID.店面充储值
                Case lbeShopDataType.StoredScore
                    .StoredScoreQty = AdjustdData
                    .StoredScoreReasonID = IIf(AdjustdData >= 0.0, _
                        lbeShopStoredScoreReason.总店增加积分, _
                        lbeShopStoredScoreReason.总店扣除积分)
                    .RefReasonID = lbeStoredValReasonID.店面充积分
                Case lbeShopDataType.StoredMsg
                    ' CInt rounds halves to even, so 2.5 messages becomes 2.
                    .StoredMsgCount = CInt(AdjustdData)
                    .StoredMsgReasonID = IIf(AdjustdData >= 0.0, _
                        lbeShopStoredMsgReason.总店增加短信, _
                        lbeShopStoredMsgReason.总店减少短信)
                    .RefReasonID = lbeStoredValReasonID.店面充短信
            End Select
            .StoredType = lbeShopStoredType.DirectStored
            .Note = OrderNote
        End With
    End Function
    ''' <summary>
    ''' The header is submitted before the history row that references it.
    ''' </summary>
    Protected Overridable Sub OnSubmitExtend()
        Me.m_SalesOrderHeaderRecord.SubmitExtend(False)
        Me.ShopStoredValHistoryRecord.SubmitExtend(False)
    End Sub
    Public Function SubmitExtend() As Boolean
        ' OnValid is not called here, so the caller must validate first; the result is True
        ' whatever happens.
        OnUpdateData()
        OnSubmitExtend()
        Return True
    End Function
    Public Overridable Function GetDataTypeText() As String
        Select Case Me.ShopDataType
            Case lbeShopDataType.StoredValue
                Return "储值"
            Case lbeShopDataType.StoredScore
                Return "积分"
            Case lbeShopDataType.StoredMsg
                Return "短信"
        End Select
        ' Unlisted types get the same text as StoredScore.
        Return "积分"
    End Function
    Public Function GetStoredData(ByVal oShopDataRecord As CShopDataTbl.CShopDataRecord) As String
        Return oShopDataRecord.GetStoredData(Me.ShopDataType)
    End Function
    Public Overridable Function GetLogMsg() As String
        ' Any op type other than Increase reads as a deduction. The amount appended is
        ' ShopAdjustdData as entered, without the sign that OnUpdateData applies.
        Dim szOpText As String = IIf(Me.ShopDataOpType = lbeShopDataOpType.Increase, "增加", "扣除")
        Dim szDataType As String = GetDataTypeText()
        Return "[" & Me.ShopDataRecord.ShopName & "]," & szOpText & szDataType & Me.ShopAdjustdData
    End Function
    Public ReadOnly Property App() As TVIPCardApplicationLib
        Get
            Return Me.ShopDataRecord.App
        End Get
    End Property
    Public Sub AddSysLog()
        ' Logging errors are shown in a message box and not rethrown, so a failed log does not
        ' stop the caller.
        Try
            App.AddSysLog(lbeLogOpType.店面操作, GetLogMsg)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, App.MsgBoxTitle)
        End Try
    End Sub
End Class 
End Namespace
