Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.HumanResources

Namespace Sales
''' <summary>
''' 介绍人公式表 (Sales_IntroducerRule): the reward of each introducer level. Level 0 is the member's
''' own introducer, level 1 that introducer's introducer, and so on. An order above
''' MinSalesAmountLtd gives the introducer MemtionValue percent of its points (ByPercent) or
''' MemtionValue points (ByValue).
''' </summary>
Public Class CIntroducerRuleTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' Passed on by NewTable so a copy is built with the same flag.
    ''' </summary>
    Protected m_bFillComboBoxItems As Boolean

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bFillComboBoxItems As Boolean)
        MyBase.New(oApp, "Sales_IntroducerRule")
        m_bFillComboBoxItems = bFillComboBoxItems
        TableText = "介绍人奖励规则"
        With Fields
            Dim oField As TField
            ' The level alone is the key, so there is at most one rule per level.
            oField = .AddNumericField("IntroducerLevel", "推荐级别", MyNumericDataType.Integer, 0, 0)
            oField.IsPrimaryKey = True
            oField = .AddNumericField("MemtionType", "奖励方式", MyNumericDataType.Byte, 0, 0)
            ' The stored byte selects how MemtionValue is read: as a percentage of the order's
            ' points, or as a fixed number of points.
            oField.ComboBoxFillItems.Add(lbeMentionValueType.ByPercent, "按百分比计")
            oField.ComboBoxFillItems.Add(lbeMentionValueType.ByValue, "按值计")
            oField = .AddNumericField("MemtionValue", "奖励积分", MyNumericDataType.Single, 0, 0)
            oField = .AddNumericField("MinSalesAmountLtd", "消费金额超过", MyNumericDataType.Money, 0, 0)
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CIntroducerRuleRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CIntroducerRuleTbl(App, m_bFillComboBoxItems)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    Public Overrides Function GetRecycleFieldList() As String
        ' Adds the prefixed level and reward value columns to the base recycle list.
        Return MyBase.GetRecycleFieldList() & "," & FdPrefix & "IntroducerLevel," & FdPrefix & "MemtionValue"
    End Function

    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        ' Rules always come back in ascending level order. The passed fields and alias are not
        ' used.
        Return FdPrefix & "IntroducerLevel"
    End Function

    ''' <summary>
    ''' The rules keyed by level, loaded from the table.
    ''' </summary>
    Public Function GetSortedList() As SortedList(Of Integer, CIntroducerRuleRecord)
        ' Reloads the rows on every call, so the list reflects the table at that moment. An empty
        ' table gives an empty list.
        LoadFromTable()
        Dim oList As New SortedList(Of Integer, CIntroducerRuleRecord)
        For i As Integer = 0 To Rows.UBound
            Dim oRecord As CIntroducerRuleRecord = Rows(i)
            ' When two rows share a level, the first one met is kept. For rows with levels 0, 1,
            ' 1, the list holds levels 0 and 1, and level 1 maps to the first of the two.
            If Not oList.ContainsKey(oRecord.IntroducerLevel) Then oList.Add(oRecord.IntroducerLevel, oRecord)
        Next
        Return oList
    End Function

    Public Class CIntroducerRuleRecord
        Inherits TVIPCardRecord

        Public IntroducerLevel As Integer = 0
        ''' <summary>
        ''' New rules default to the percentage mode with a zero value and a zero threshold.
        ''' </summary>
        Public MemtionType As lbeMentionValueType = lbeMentionValueType.ByPercent
        Public MemtionValue As Single = 0
        Public MinSalesAmountLtd As Single = 0

        Public Sub New(ByVal oTable As CIntroducerRuleTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' True copies the four values into the fields for writing. False reads them back from a
        ''' loaded row.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("IntroducerLevel").Value = IntroducerLevel
                    .Item("MemtionType").Value = MemtionType
                    .Item("MemtionValue").Value = MemtionValue
                    .Item("MinSalesAmountLtd").Value = MinSalesAmountLtd
                Else
                    IntroducerLevel = .Item("IntroducerLevel").Value
                    MemtionType = .Item("MemtionType").Value
                    MemtionValue = .Item("MemtionValue").Value
                    MinSalesAmountLtd = .Item("MinSalesAmountLtd").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
