Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace HumanResources
''' <summary>
''' 用户权限组表 (VIP_UGroup): the groups a login user belongs to. A group has a type, which sets
''' the rows its users see (CUserRecord.LoginUserWhereSegment), the list of function IDs it may
''' use, and whether its users must read card numbers instead of typing them.
''' </summary>
Public Class CUGroupTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' bFillComboBoxItems loads the group type captions into GroupType.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bFillComboBoxItems As Boolean)
        MyBase.New(oApp, "VIP_UGroup")
        TableText = "用户权限组"
        Dim f As TField
        With Fields
            f = .AddNumericField("GroupID", "权限组编号", MyNumericDataType.[Integer], 0, 0)
            f.IsPrimaryKey = True
            f = .AddTextField("GroupName", "权限组名称", 35)
            f.IsAllowNull = False
            f = .AddNumericField("GroupType", "权限组类型", MyNumericDataType.TinyInt, 0, 0)
            If bFillComboBoxItems Then
                For Each eType As lbeUserGroupType In [Enum].GetValues(GetType(lbeUserGroupType))
                    f.ComboBoxFillItems.Add(eType, eType.ToString(), "")
                Next
            End If
            f = .AddNumericField("StopInputCardNoManually", "禁止手工输入卡号", MyNumericDataType.TinyInt, 0, 0)
            f.ComboBoxFillItems.Add(0, "否", "")
            f.ComboBoxFillItems.Add(1, "是", "")
            ' The rights, as a comma list of function IDs (see CFuncs.GenFuncIDList).
            f = .AddTextField("FuncIDList", "FuncIDList", 8000)
            f.ShowInGrid = False
            f.Hidden = True
        End With
        UniqueConstraints.AddObject(New TVIPCardUniqueConstraint(Me, "GroupName"))
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CUGroupRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CUGroupTbl(App, False)
    End Function

    ''' <summary>
    ''' The registrant's group of the merchant (GroupID 1, lbeDefaultGroupID.联盟运营商) of type 注册人,
    ''' made with the registrant user by CUserTbl.gCreateTopUser when the merchant has none yet.
    ''' </summary>
    Friend Shared Sub gCreateRegisterGroup(ByVal oApp As TCommonApplicationLib)
        Dim oRecord As CUGroupRecord = New CUGroupTbl(oApp, False).NewRecord(lbeRecordState.Readonly)
        oRecord.GroupID = lbeDefaultGroupID.联盟运营商
        If oRecord.GetDetail() Then Return
        oRecord.GroupName = lbeDefaultGroupID.联盟运营商.ToString()
        oRecord.GroupType = lbeUserGroupType.注册人
        oRecord.SubmitExtend(False)
    End Sub

    Public Class CUGroupRecord
        Inherits TVIPCardRecord
        Public GroupID As Integer = 0
        Public GroupName As String = ""
        Public GroupType As lbeUserGroupType = lbeUserGroupType.普通用户
        Public StopInputCardNoManually As Boolean = False
        Public FuncIDList As String = ""

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub

        ''' <summary>
        ''' The group's rights as a dictionary of function IDs, rebuilt from FuncIDList on each call.
        ''' </summary>
        Public Function GetFuncDict() As Dictionary(Of Integer, Integer)
            Return CFuncs.GenFuncIDDict(FuncIDList)
        End Function

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("GroupID").Value = GroupID
                    .Item("GroupName").Value = GroupName
                    .Item("GroupType").Value = GroupType
                    .Item("StopInputCardNoManually").Value = IIf(StopInputCardNoManually, 1, 0)
                    .Item("FuncIDList").Value = FuncIDList
                Else
                    GroupID = .Item("GroupID").Value
                    GroupName = .Item("GroupName").Value
                    GroupType = .Item("GroupType").Value
                    StopInputCardNoManually = (CInt(.Item("StopInputCardNoManually").Value) <> 0)
                    FuncIDList = .Item("FuncIDList").Value
                End If
            End With
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' Groups made by users never take one of the predefined group IDs (1 to 4).
            If GroupID < 1 Then GroupID = Math.Max(CInt(Table.GetMaxID("GroupID") + 1L), CInt(lbeDefaultGroupID.DefaultGroupCount))
        End Sub
    End Class
End Class
End Namespace
