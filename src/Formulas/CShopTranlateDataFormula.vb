' Moves stored value, score or message balance between a shop and its parent shop, and records the
' move as one adjustment order with two history rows. The constructor fixes the change type to
' TranslateData and keeps the parent record. It also creates the parent's own history table and a
' new append-state record; the child's history record and the order header come from the base
' formula. OnValid checks the balance of whichever shop gives up the amount. OnUpdateData fills
' the order header first, then both history rows with opposite signs, and OnSubmitExtend writes
' header, child history and parent history in that order.
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Resources.Resource

Namespace Formulas

    Public Class CShopTranlateDataFormula
        Inherits VIPCardLibrary.Formulas.CShopChangeDataFormula

#Region "variables"
        ''' <summary>
        ''' The shop that funds an increase or takes back a decrease; set once in the constructor
        ''' and read by validation, the parent history row, the order note and the log text.
        ''' </summary>
        Protected m_ParentShopDataRecord As VIPCardLibrary.Sales.CShopDataTbl.CShopDataRecord = Nothing

        'Shop Stored Val History
        Private m_PShopStoredValHistoryTbl As VIPCardLibrary.Sales.CShopStoredValHistoryTbl = Nothing
        Private m_PShopStoredValHistoryRecord As VIPCardLibrary.Sales.CShopStoredValHistoryTbl.CShopStoredValHistoryRecord
#End Region

#Region "Constructor & Destructor"
        Public Sub New(ByVal oShopDataRecord As VIPCardLibrary.Sales.CShopDataTbl.CShopDataRecord, _
                        ByVal oParentShopDataRecord As VIPCardLibrary.Sales.CShopDataTbl.CShopDataRecord, _
                       ByVal eShopDataType As VIPCardLibrary.Enums.lbeShopDataType, _
                       ByVal eShopDataOpType As lbeShopDataOpType)
            MyBase.New(oShopDataRecord, eShopDataType, eShopDataOpType)
            m_ShopDataChangeType = lbeShopDataChangeType.TranslateData
            m_ParentShopDataRecord = oParentShopDataRecord

            'Shop Stored Val History
            m_PShopStoredValHistoryTbl = New VIPCardLibrary.Sales.CShopStoredValHistoryTbl(oShopDataRecord.App, False)
            ' Created once per formula object, so each instance records a single transfer;
            ' OnUpdateData fills this record and OnSubmitExtend submits it.
            m_PShopStoredValHistoryRecord = m_PShopStoredValHistoryTbl.NewRecord(lbDataAccessHelper.lbnDataAccess.lbeRecordState.lbmStateAppendNew)

        End Sub
#End Region

#Region "Public Properties"
        Public ReadOnly Property ParentShopDataRecord() As VIPCardLibrary.Sales.CShopDataTbl.CShopDataRecord
            Get
                Return m_ParentShopDataRecord
            End Get
        End Property

        Public ReadOnly Property PShopStoredValHistoryRecord() As VIPCardLibrary.Sales.CShopStoredValHistoryTbl.CShopStoredValHistoryRecord
            Get
                Return m_PShopStoredValHistoryRecord
            End Get
        End Property

        Public ReadOnly Property PShopStoredValHistoryTbl() As VIPCardLibrary.Sales.CShopStoredValHistoryTbl
            Get
                Return m_PShopStoredValHistoryTbl
            End Get
        End Property
#End Region

#Region "Private methods"
        ''' <summary>
        ''' Fills the base sales order header for the transfer; fChangedData arrives already signed,
        ''' negative for a decrease.
        ''' </summary>
        Private Sub pGenOrderHeaders(ByVal fChangedData As Single)

            Dim sOpText As String = IIf(Me.ShopDataOpType = lbeShopDataOpType.Increase, "增加", "扣除")

            Dim sToShop As String = MyBase.GetDataTypeText
            Dim sFromShop As String = Me.ParentShopDataRecord.ShopName

            ' Note names the parent shop first, then the child shop, then the operation and the
            ' GetDataTypeText wording.
            Dim sOrderNote As String = "[" & sFromShop & "]为" & "[" & Me.ShopDataRecord.ShopName & "]," & sOpText & sToShop
            ' The note is cut to the OrderNote column length so it fits the header field, and the
            ' base OrderNote is cut the same way because both history rows copy it as their Note.
            Dim nLen As Integer = Me.m_SalesOrderHeaderTbl.Fields.Item("OrderNote").DataLength
            sOrderNote = Left(sOrderNote, nLen)
            OrderNote = Left(OrderNote, nLen)


            With m_SalesOrderHeaderRecord
                .GenerateValuesForNewRecord()
                ' Only the column matching the data type gets the signed amount; a message
                ' transfer lands in StoredSysScoreQty on the header.
                Select Case Me.ShopDataType
                    Case lbeShopDataType.Value
                        .StoredValueAmount = fChangedData
                    Case lbeShopDataType.Score
                        .StoredScoreQty = fChangedData
                    Case lbeShopDataType.Message
                        .StoredSysScoreQty = fChangedData
                End Select
                .OrderNote = sOrderNote
                ' Both header total fields take the base TotalAmountDiscount value.
                .TotalAmount = Me.TotalAmountDiscount
                .TotalAmountDiscount = Me.TotalAmountDiscount
                .ShopID = Me.ShopDataRecord.ShopID

                .OrderType2 = lbeSaleOrderType2.StoredValueAdjust
            End With
        End Sub
#End Region

#Region "Implement from base"
        Protected Overrides Function OnUpdateData() As Boolean

            ' Signs the amount. With ShopAdjustdData 50, Increase gives 50 and Decrease gives -50;
            ' the child row keeps this sign and the parent row takes the opposite, so the two rows
            ' always sum to zero.
            Dim fChangedData As Single = Me.ShopAdjustdData

            If Me.ShopDataOpType = lbeShopDataOpType.Decrease Then
                fChangedData = -Me.ShopAdjustdData
            End If

            ' The header is filled first because both history rows copy its OrderID and
            ' OrderNumber.
            pGenOrderHeaders(fChangedData)

            With Me.ShopStoredValHistoryRecord
                .GenerateValuesForNewRecord()
                .EmptyCalcValues()
                .RefOrderID = Me.m_SalesOrderHeaderRecord.OrderID
                .RefOrderNumber = Me.m_SalesOrderHeaderRecord.OrderNumber
                .ShopID = Me.ShopDataRecord.ShopID
                Select Case Me.ShopDataType
                    Case lbeShopDataType.Value
                        .StoredValueAmount = fChangedData
                        ' The reason is chosen by sign, so a zero amount counts as an increase;
                        ' RefReasonID is set on the child row only.
                        .StoredValueReasonID = IIf(fChangedData >= 0, _
                                                    lbeShopStoredValueReason.上级店面增加储值, _
                                                    lbeShopStoredValueReason.上级店面减少储值)
                        .RefReasonID = lbeStoredValReasonID.店面充储值
                    Case lbeShopDataType.Score
                        .StoredScoreQty = fChangedData
                        .StoredScoreReasonID = IIf(fChangedData >= 0, _
                                                    lbeShopStoredScoreReason.上级店面增加积分, _
                                                    lbeShopStoredScoreReason.上级店面减少积分)
                        .RefReasonID = lbeStoredValReasonID.店面充积分
                    Case lbeShopDataType.Message
                        .StoredMsgCount = fChangedData
                        .StoredMsgReasonID = IIf(fChangedData >= 0, _
                                                    lbeShopStoredMsgReason.上级店面增加短信, _
                                                    lbeShopStoredMsgReason.上级店面减少短信)
                        .RefReasonID = lbeStoredValReasonID.店面充短信
                End Select
                .StoredType = lbeShopStoredType.TranslateData
                .Note = OrderNote
            End With

            ' The parent shop's mirror row has the same order references and note, the parent's
            ' ShopID and the negated amount, e.g. -50 when the child gains 50, with the matching
            ' lower-shop reason.
            With Me.PShopStoredValHistoryRecord

                .GenerateValuesForNewRecord()
                .EmptyCalcValues()
                .RefOrderID = Me.m_SalesOrderHeaderRecord.OrderID
                .RefOrderNumber = Me.m_SalesOrderHeaderRecord.OrderNumber
                .ShopID = Me.ParentShopDataRecord.ShopID

                .StoredType = lbeShopStoredType.TranslateData
                Select Case Me.ShopDataType
                    Case lbeShopDataType.Value
                        .StoredValueAmount = -fChangedData
                        .StoredValueReasonID = IIf(fChangedData >= 0, _
                                                  lbeShopStoredValueReason.下级店面增加储值_本店储值减少, _
                                                  lbeShopStoredValueReason.下级店面减少储值_本店储值增加)
                    Case lbeShopDataType.Score
                        .StoredScoreQty = -fChangedData
                        .StoredScoreReasonID = IIf(fChangedData >= 0, _
                                                  lbeShopStoredScoreReason.下级店面增加积分_本店积分减少, _
                                                  lbeShopStoredScoreReason.下级店面减少积分_本店积分增加)
                    Case lbeShopDataType.Message
                        .StoredMsgCount = -fChangedData
                        .StoredMsgReasonID = IIf(fChangedData >= 0, _
                                                  lbeShopStoredMsgReason.下级店面增加短信_本店短信减少, _
                                                  lbeShopStoredMsgReason.下级店面减少短信_本店短信增加)
                End Select
                .Note = OrderNote
            End With
        End Function

        ''' <summary>
        ''' Submits the header before the two history rows, child first and parent second; each call
        ''' passes False to SubmitExtend.
        ''' </summary>
        Protected Overrides Sub OnSubmitExtend()
            Me.SalesOrderHeaderRecord.SubmitExtend(False)

            Me.ShopStoredValHistoryRecord.SubmitExtend(False)
            Me.PShopStoredValHistoryRecord.SubmitExtend(False)
        End Sub

        ''' <summary>
        ''' Checks that the giving shop can cover the size of the adjustment: a decrease draws on
        ''' the child shop, an increase draws on the parent shop.
        ''' </summary>
        Public Overrides Function OnValid() As Boolean
            Dim nCheckValue As Single


            ' Abs lets a negative ShopAdjustdData be checked by size. A parent holding 30 value
            ' with an increase of 50 fails since 30 < 50, while a balance of exactly 50 passes
            ' because the test is strict less-than.
            nCheckValue = Math.Abs(Me.ShopAdjustdData)
            If Me.ShopDataOpType = lbeShopDataOpType.Decrease Then
                Select Case Me.ShopDataType
                    Case lbeShopDataType.Value
                        If m_ShopDataRecord.StoredValueAmount < nCheckValue Then
                            MsgBox("该店铺拥有的储值不足，不能扣除！", MsgBoxStyle.Critical, "系统提示")
                            Return False
                        End If
                    Case lbeShopDataType.Score
                        If m_ShopDataRecord.StoredScoreQty < nCheckValue Then
                            MsgBox("该店铺拥有的积分不足，不能扣除！", MsgBoxStyle.Critical, "系统提示")
                            Return False
                        End If
                    Case lbeShopDataType.Message
                        If m_ShopDataRecord.StoredMsgCount < nCheckValue Then
                            MsgBox("该店铺拥有的短信不足，不能扣除！", MsgBoxStyle.Critical, "系统提示")
                            Return False
                        End If
                End Select
            ElseIf Me.ShopDataOpType = lbeShopDataOpType.Increase Then
                ' An increase is paid out of the parent, so the parent's balance is the one
                ' tested; a shortfall shows a message box and stops validation at once.
                Select Case Me.ShopDataType
                    Case lbeShopDataType.Value
                        If m_ParentShopDataRecord.StoredValueAmount < nCheckValue Then
                            MsgBox("上级店铺拥有的储值不足，不能为当前店面充值！", MsgBoxStyle.Critical, "系统提示")
                            Return False
                        End If
                    Case lbeShopDataType.Score
                        If m_ParentShopDataRecord.StoredScoreQty < nCheckValue Then
                            MsgBox("上级店铺拥有的积分不足，不能为当前店面充积分！", MsgBoxStyle.Critical, "系统提示")
                            Return False
                        End If
                    Case lbeShopDataType.Message
                        If m_ParentShopDataRecord.StoredMsgCount < nCheckValue Then
                            MsgBox("上级店铺拥有的短信不足，不能为当前店面充短信！", MsgBoxStyle.Critical, "系统提示")
                            Return False
                        End If
                End Select
            End If

            ' Reached when the balance covers the amount, or when the operation is neither
            ' Increase nor Decrease.
            Return True
        End Function

        ''' <summary>
        ''' Builds the same wording as the order note, without length truncation, and appends the
        ''' unsigned ShopAdjustdData; a decrease of 50 logs 50, not -50.
        ''' </summary>
        Public Overrides Function GetLogMsg() As String

            Dim sOpText As String = IIf(Me.ShopDataOpType = lbeShopDataOpType.Increase, "增加", "扣除")

            Dim sToShop As String = MyBase.GetDataTypeText
            Dim sFromShop As String = Me.ParentShopDataRecord.ShopName

            Dim sMsg As String = "[" & sFromShop & "]为" & "[" & Me.ShopDataRecord.ShopName & "]," & _
                            sOpText & sToShop & Me.ShopAdjustdData

            Return sMsg
        End Function

#End Region

    End Class


End Namespace
