Imports lbDataAccessHelper.lbnDataAccess

Namespace HumanResources
''' <summary>
''' 员工充值提成比例设定表: commission tiers for storing value (and counts). Each row starts at
''' StartAmount; an amount earns the rate of the highest tier it reaches, as a percentage of the
''' amount or a fixed value. The store-value formulas choose by amount only, so PosiID records the
''' position a tier was set up for and protects that position from deletion.
''' </summary>
Public Class CEmployeeStoreValMentionTbl
    Inherits TEmployeeMentionTbl

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Human_EmployeeStoreValMention")
        TableText = "员工充值提成比例设定"
        With Fields
            .AddNumericField("StartAmount", "起始金额", MyNumericDataType.Money, 0, 0)
            AddMentionTypeField("MentionType", "提成值类型")
            .AddNumericField("MentionValue", "提成值", MyNumericDataType.Money, 0, 0)
        End With
    End Sub

    Public Shared Function gCheckExistOfPosiID(ByVal oApp As TCommonApplicationLib, ByVal nPosiID As Short) As Boolean
        Return gExists(oApp, "Human_EmployeeStoreValMention", "PosiID=" & nPosiID)
    End Function

    ''' <summary>
    ''' The loaded tier with the highest StartAmount not above fAmount, or Nothing when the amount
    ''' is below every tier. Tiers at 0 and 500 give the 500 tier for 800 and the 0 tier for 300.
    ''' </summary>
    Public Function Find(ByVal fAmount As Single) As CEmployeeStoreValMentionRecord
        Dim oRec As CEmployeeStoreValMentionRecord, oBest As CEmployeeStoreValMentionRecord = Nothing
        For i As Integer = 0 To Rows.UBound
            oRec = Rows(i)
            If oRec.StartAmount <= fAmount AndAlso (oBest Is Nothing OrElse oRec.StartAmount > oBest.StartAmount) Then
                oBest = oRec
            End If
        Next
        Return oBest
    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CEmployeeStoreValMentionRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CEmployeeStoreValMentionTbl(App)
    End Function

    Public Class CEmployeeStoreValMentionRecord
        Inherits TEmployeeMentionRecord
        Public StartAmount As Single = 0
        Public MentionType As lbeMentionValueType = lbeMentionValueType.ByPercent
        Public MentionValue As Single = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("StartAmount").Value = StartAmount
                    .Item("MentionType").Value = MentionType
                    .Item("MentionValue").Value = MentionValue
                Else
                    StartAmount = .Item("StartAmount").Value
                    MentionType = .Item("MentionType").Value
                    MentionValue = .Item("MentionValue").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
