Imports lbDataAccessHelper.lbnDataAccess

Namespace HumanResources
''' <summary>
''' 员工售卡提成比例设定表: the commission a worker of a position earns for selling a card of a
''' member grade, as a percentage of the card amount or a fixed value. PosiID or MemberGradeID 0
''' stand for every position or grade.
''' </summary>
Public Class CEmployeeSaleCardMentionTbl
    Inherits TEmployeeMentionTbl

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Human_EmployeeSaleCardMention")
        TableText = "员工售卡提成比例设定"
        With Fields
            .AddNumericField("MemberGradeID", "会员级别", MyNumericDataType.SmallInt, 0, 0)
            AddMentionTypeField("MentionType", "提成值类型")
            .AddNumericField("MentionValue", "提成值", MyNumericDataType.Money, 0, 0)
        End With
    End Sub

    Public Shared Function gCheckExistOfPosiID(ByVal oApp As TCommonApplicationLib, ByVal nPosiID As Short) As Boolean
        Return gExists(oApp, "Human_EmployeeSaleCardMention", "PosiID=" & nPosiID)
    End Function

    ''' <summary>
    ''' The loaded row that fits the card's member grade and the worker's position best, or
    ''' Nothing.
    ''' </summary>
    Public Function Find(ByVal nMemberGradeID As Short, ByVal nPosiID As Short) As CEmployeeSaleCardMentionRecord
        Dim oRec As CEmployeeSaleCardMentionRecord, oBest As CEmployeeSaleCardMentionRecord = Nothing
        Dim nBest As Integer = -1, nFit As Integer
        For i As Integer = 0 To Rows.UBound
            oRec = Rows(i)
            nFit = RuleFit(oRec.PosiID, nPosiID, oRec.MemberGradeID, nMemberGradeID)
            If nFit > nBest Then
                nBest = nFit
                oBest = oRec
            End If
        Next
        Return oBest
    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CEmployeeSaleCardMentionRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CEmployeeSaleCardMentionTbl(App)
    End Function

    Public Class CEmployeeSaleCardMentionRecord
        Inherits TEmployeeMentionRecord
        Public MemberGradeID As Short = 0
        Public MentionType As lbeMentionValueType = lbeMentionValueType.ByPercent
        Public MentionValue As Single = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("MemberGradeID").Value = MemberGradeID
                    .Item("MentionType").Value = MentionType
                    .Item("MentionValue").Value = MentionValue
                Else
                    MemberGradeID = CShort(.Item("MemberGradeID").Value)
                    MentionType = .Item("MentionType").Value
                    MentionValue = .Item("MentionValue").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
