Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Products
Imports VIPCardLibrary.Sales

Namespace HumanResources
''' <summary>
''' 员工消费提成比例设定表. A row gives the commission a worker of a position earns when a member
''' of a grade consumes a product. A row with ProductID 0 and a CategoryID is a rule for the whole
''' product category; CProductCategMemtionList collects those. PosiID or MemberGradeID 0 stand for
''' every position or grade. Rows are also deleted by ProductID when a product is deleted forever.
''' </summary>
Public Class CEmployeeConsumeMentionTbl
    Inherits TEmployeeMentionTbl

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        Me.New(oApp, "Human_EmployeeConsumeMention")
        TableText = "员工消费提成比例设定"
    End Sub

    ''' <summary>
    ''' Used by CEmployeeCountConsumeMentionTbl, whose table has the same columns.
    ''' </summary>
    Protected Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String)
        MyBase.New(oApp, sTableName)
        Dim f As TField
        With Fields
            f = .AddNumericField("MemberGradeID", "会员级别", MyNumericDataType.SmallInt, 0, 0)
            f = .AddNumericField("ProductID", "消费项目", MyNumericDataType.[Integer], 0, 0)
            f = .AddNumericField("CategoryID", "商品分类", MyNumericDataType.[Integer], 0, 0)
            AddMentionTypeField("CashMentionType", "提成值类型")
            f = .AddNumericField("CashMentionValue", "提成值", MyNumericDataType.Money, 0, 0)
            ' Paid instead of CashMentionValue when the customer pointed at the worker.
            f = .AddNumericField("CashMentionValue2", "指定提成值", MyNumericDataType.Money, 0, 0)
        End With
    End Sub

    Public Shared Function gCheckExistOfPosiID(ByVal oApp As TCommonApplicationLib, ByVal nPosiID As Short) As Boolean
        Return gExists(oApp, "Human_EmployeeConsumeMention", "PosiID=" & nPosiID)
    End Function

    ''' <summary>
    ''' The loaded product rule that fits the product, the member's grade and the worker's
    ''' position best, or Nothing. Category rules are not looked at here.
    ''' </summary>
    Public Function Find(ByVal oProduct As CProductTbl.CProductRecord, ByVal oMember As CMemberTbl.CMemberRecord, _
                         ByVal oWorker As CWorkerTbl.CWorkerRecord) As CEmployeeConsumeMentionRecord
        Dim oCandidates As New List(Of CEmployeeConsumeMentionRecord)
        Dim oRec As CEmployeeConsumeMentionRecord
        For i As Integer = 0 To Rows.UBound
            oRec = Rows(i)
            If oRec.ProductID > 0 AndAlso oRec.ProductID = oProduct.ProductID Then oCandidates.Add(oRec)
        Next
        Return gFindBest(oCandidates, oMember, oWorker)
    End Function

    ''' <summary>
    ''' The candidate with the highest RuleFit for the worker's position and the member's grade; a
    ''' missing member counts as grade 0. Nothing when no candidate applies.
    ''' </summary>
    Friend Shared Function gFindBest(ByVal oCandidates As List(Of CEmployeeConsumeMentionRecord), _
                                     ByVal oMember As CMemberTbl.CMemberRecord, _
                                     ByVal oWorker As CWorkerTbl.CWorkerRecord) As CEmployeeConsumeMentionRecord
        Dim nGradeID As Short = 0
        If Not oMember Is Nothing Then nGradeID = oMember.MemberGradeID
        Dim oBest As CEmployeeConsumeMentionRecord = Nothing, nBest As Integer = -1, nFit As Integer
        For Each oRec As CEmployeeConsumeMentionRecord In oCandidates
            nFit = RuleFit(oRec.PosiID, oWorker.PosiID, oRec.MemberGradeID, nGradeID)
            If nFit > nBest Then
                nBest = nFit
                oBest = oRec
            End If
        Next
        Return oBest
    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CEmployeeConsumeMentionRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CEmployeeConsumeMentionTbl(App)
    End Function

    Public Class CEmployeeConsumeMentionRecord
        Inherits TEmployeeMentionRecord
        Public MemberGradeID As Short = 0
        Public ProductID As Integer = 0
        Public CategoryID As Integer = 0
        Public CashMentionType As lbeMentionValueType = lbeMentionValueType.ByPercent
        Public CashMentionValue As Single = 0
        Public CashMentionValue2 As Single = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("MemberGradeID").Value = MemberGradeID
                    .Item("ProductID").Value = ProductID
                    .Item("CategoryID").Value = CategoryID
                    .Item("CashMentionType").Value = CashMentionType
                    .Item("CashMentionValue").Value = CashMentionValue
                    .Item("CashMentionValue2").Value = CashMentionValue2
                Else
                    MemberGradeID = CShort(.Item("MemberGradeID").Value)
                    ProductID = .Item("ProductID").Value
                    CategoryID = .Item("CategoryID").Value
                    CashMentionType = .Item("CashMentionType").Value
                    CashMentionValue = .Item("CashMentionValue").Value
                    CashMentionValue2 = .Item("CashMentionValue2").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
