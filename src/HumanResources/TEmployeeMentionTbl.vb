Imports lbDataAccessHelper.lbnDataAccess

Namespace HumanResources
''' <summary>
''' 员工提成比例设定表的基类：each rate row belongs to one shop and one position (PosiID) and is
''' keyed by MentionID. The formulas load one shop's rows with LoadShopMemtions and pick a row
''' with their own Find.
''' </summary>
Public MustInherit Class TEmployeeMentionTbl
    Inherits TWithShopTbl

    Public MustOverride Overrides Function NewTable() As TTableBase
    Protected MustOverride Overrides Function OnNewRecord() As TRecordBase

    Protected Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String)
        MyBase.New(oApp, sTableName, False)
        Dim f As TField
        With Fields
            f = .AddNumericField("MentionID", "提成编号", MyNumericDataType.[Integer], 0, 0)
            f.IsPrimaryKey = True
            f.ShowInGrid = False
            ' Position 0 stands for every position.
            f = .AddNumericField("PosiID", "职位", MyNumericDataType.TinyInt, 0, 0)
            f.IsAllowNull = False
        End With
    End Sub

    ''' <summary>
    ''' Adds a value-type column shown as % (ByPercent, 0) or 元 (ByValue, 1), as in the worker
    ''' commission history.
    ''' </summary>
    Protected Function AddMentionTypeField(ByVal sName As String, ByVal sText As String) As TField
        Dim f As TField = Fields.AddNumericField(sName, sText, MyNumericDataType.TinyInt, 0, 0)
        f.ComboBoxFillItems.Add(lbeMentionValueType.ByPercent, "%", "")
        f.ComboBoxFillItems.Add(lbeMentionValueType.ByValue, "元", "")
        Return f
    End Function

    ''' <summary>
    ''' Loads the rate rows of one shop into Rows, replacing what was loaded before. The caller's
    ''' own UserFilterWhere is restored afterwards.
    ''' </summary>
    Public Sub LoadShopMemtions(ByVal nShopID As Integer)
        Dim sOldFilter As String = UserFilterWhere
        UserFilterWhere = FdPrefix & "ShopID=" & nShopID
        LoadFromTable()
        UserFilterWhere = sOldFilter
    End Sub

    ''' <summary>
    ''' How well a rule fits a position and a member grade. A key of 0 in the rule stands for every
    ''' value. Returns -1 when the rule does not apply, otherwise 2 for an exact position plus 1 for
    ''' an exact grade, so the most specific rule has the highest result.
    ''' </summary>
    Friend Shared Function RuleFit(ByVal nRulePosiID As Short, ByVal nPosiID As Short, _
                                   ByVal nRuleGradeID As Short, ByVal nGradeID As Short) As Integer
        If nRulePosiID <> 0 AndAlso nRulePosiID <> nPosiID Then Return -1
        If nRuleGradeID <> 0 AndAlso nRuleGradeID <> nGradeID Then Return -1
        Return IIf(nRulePosiID <> 0, 2, 0) + IIf(nRuleGradeID <> 0, 1, 0)
    End Function

    Public Overrides Function GetRecycleFieldList() As String
        Return MyBase.GetRecycleFieldList() & ",MentionID,ShopID,PosiID"
    End Function
End Class

''' <summary>
''' One rate row: the shop comes from TWithShopRecord, the key and the position from here.
''' </summary>
Public Class TEmployeeMentionRecord
    Inherits TWithShopRecord
    Public MentionID As Integer = 0
    Public PosiID As Short = 0

    Public Sub New(ByVal oTable As TTableBase)
        MyBase.New(CType(oTable, TWithShopTbl))
    End Sub

    Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        MyBase.SyncWithFields(bRecordToField)
        With Table.Fields
            If bRecordToField Then
                .Item("MentionID").Value = MentionID
                .Item("PosiID").Value = PosiID
            Else
                MentionID = .Item("MentionID").Value
                PosiID = CShort(.Item("PosiID").Value)
            End If
        End With
    End Sub

    Public Overrides Sub GenerateValuesForNewRecord()
        MyBase.GenerateValuesForNewRecord()
        ' Only a record without a key gets the next number of the current register.
        If MentionID < 1 Then MentionID = CInt(Table.GetMaxID("MentionID") + 1L)
    End Sub
End Class
End Namespace
