Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sales
''' <summary>
''' 会员等级快速充值: per grade, the amounts offered for a quick top-up and the bonus percent given
''' on top (1000 at GivePercent 10 stores 1100).
''' </summary>
Public Class CMemberGradeQuickStoreValueTbl
    Inherits TKeyLineDetailTbl

    ''' <summary>
    ''' Rows are keyed to the parent grade through MemberGradeID. GivePercent is a plain Single, not
    ''' money. State is stored as a Byte, and its combo items show the two lbeState values with
    ''' their shop texts.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, "Sales_MemberGradeQkStoreValue", oParentRecord, "MemberGradeID", "会员级别")
        TableText = "快速充值"
        With Fields
            .AddNumericField("StoredValueAmount", "充值金额", MyNumericDataType.Money, 0, 0)
            .AddNumericField("GivePercent", "赠送(%)", MyNumericDataType.Single, 0, 0)
            With .AddNumericField("State", "状态", MyNumericDataType.Byte, 0, 0)
                .ComboBoxFillItems.Add(lbeState.Enabled, "可用")
                .ComboBoxFillItems.Add(lbeState.Disabled, "不可用")
            End With
        End With
    End Sub

    ''' <summary>
    ''' Makes the base table build CMemberGradeQuickStoreValueRecord objects, whose members
    ''' SyncWithFields fills.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberGradeQuickStoreValueRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CMemberGradeQuickStoreValueTbl(App, ParentRecord)
    End Function

    Public Class CMemberGradeQuickStoreValueRecord
        Inherits TKeyLineDetailRecord
        Public StoredValueAmount As Single = 0
        Public GivePercent As Single = 0
        ''' <summary>
        ''' New rows start enabled, matching the first combo item added in the constructor.
        ''' </summary>
        Public State As lbeState = lbeState.Enabled

        Public Sub New(ByVal oTable As CMemberGradeQuickStoreValueTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' Copies members to fields when bRecordToField is True and back when False, after the base
        ''' record syncs its own columns. Reading State assigns the stored numeric field value
        ''' straight to the lbeState member, which needs VB's implicit conversion.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("StoredValueAmount").Value = StoredValueAmount
                    .Item("GivePercent").Value = GivePercent
                    .Item("State").Value = State
                Else
                    StoredValueAmount = .Item("StoredValueAmount").Value
                    GivePercent = .Item("GivePercent").Value
                    State = .Item("State").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
