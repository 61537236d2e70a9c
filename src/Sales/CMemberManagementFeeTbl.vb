Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales
''' <summary>
''' 会员管理费: per grade, a fee taken once or every day/week/month/year (lbeMgFeeDeductType) by
''' deducting stored value or points, or by clearing them (lbeMgFeeDeductAction).
''' </summary>
Public Class CMemberManagementFeeTbl
    Inherits TKeyLineDetailTbl

    ''' <summary>
    ''' The base table gets the table name, the parent card record and MemberGradeID as the line
    ''' key, captioned 会员级别, so fee lines are held under their parent and told apart by grade.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, "Sales_MemberManagementFee", oParentRecord, "MemberGradeID", "会员级别")
        TableText = "会员管理费"
        With Fields
            With .AddNumericField("DeductType", "收取方式", MyNumericDataType.Byte, 0, 0)
                ' The choices are filled from every value of the enum, each shown by its name, so
                ' a new enum value appears in the list without further code; it must still fit the
                ' Byte column.
                For Each e As lbeMgFeeDeductType In [Enum].GetValues(GetType(lbeMgFeeDeductType))
                    .ComboBoxFillItems.Add(e, e.ToString())
                Next
            End With
            With .AddNumericField("DeductAction", "收取动作", MyNumericDataType.Byte, 0, 0)
                ' Filled the same way as DeductType: one entry per lbeMgFeeDeductAction value,
                ' shown by its name.
                For Each e As lbeMgFeeDeductAction In [Enum].GetValues(GetType(lbeMgFeeDeductAction))
                    .ComboBoxFillItems.Add(e, e.ToString())
                Next
            End With
            ' The column is declared as Money, but the record holds the fee as a Single.
            .AddNumericField("FeeValue", "管理费", MyNumericDataType.Money, 0, 0)
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        ' Returning the fee record type makes SyncWithFields map the three fee columns for every
        ' row of this table.
        Return New CMemberManagementFeeRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        ' A copy is built with the same parent record, so it stays bound to the same card record.
        Return New CMemberManagementFeeTbl(App, ParentRecord)
    End Function

    Public Class CMemberManagementFeeRecord
        Inherits TKeyLineDetailRecord
        ''' <summary>
        ''' A new line defaults to a one-off fee taken from stored value, with a fee of 0.
        ''' </summary>
        Public DeductType As lbeMgFeeDeductType = lbeMgFeeDeductType.一次性
        Public DeductAction As lbeMgFeeDeductAction = lbeMgFeeDeductAction.扣除储值
        Public FeeValue As Single = 0

        Public Sub New(ByVal oTable As CMemberManagementFeeTbl)
            MyBase.New(oTable)
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            ' The base maps its own columns first; this record then copies the fee fields to the
            ' field buffer (True) or reads them back from it (False).
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("DeductType").Value = DeductType
                    .Item("DeductAction").Value = DeductAction
                    .Item("FeeValue").Value = FeeValue
                Else
                    DeductType = .Item("DeductType").Value
                    DeductAction = .Item("DeductAction").Value
                    FeeValue = .Item("FeeValue").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
