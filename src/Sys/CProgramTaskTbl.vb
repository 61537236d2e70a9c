' Defines the program-task table. The constructor registers the task columns and can fill the
' task-type combo from CProgramTaskTypeTbl. It then adds the insert/modify audit columns and makes
' OpUserID visible in the grid. Rows are built as CProgramTaskRecord and listed newest first by
' TaskID. The delete-all condition is narrowed to tasks the current user created or that are
' shared with everyone, AND-ed with the base condition.
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace Sys
    Partial Public Class CProgramTaskTbl
        Inherits VIPCardLibrary.TVIPCardTable

        ''' <summary>
        ''' Passing False skips building a CProgramTaskTypeTbl when task-type labels are not needed;
        ''' the one-argument constructor always passes True.
        ''' </summary>
        Sub New(ByVal oApp As VIPCardLibrary.TCommonApplicationLib, ByVal bFillComboBoxItems As Boolean)
            MyBase.New(oApp, "Sys_ProgramTask")
            Me.TableText = "我和任务"
            With Me.Fields
                Dim oFd As TField

                '字段：TaskID
                oFd = .AddNumericField("TaskID", "TaskID", MyNumericDataType.N010_0v)
                ' The key stays out of the grid, since it is generated rather than entered.
                oFd.IsPrimaryKey = True
                oFd.ShowInGrid = False
                '字段：TaskType1
                oFd = .AddNumericField("TaskType1", "TaskType1", MyNumericDataType.N001_0v)
                oFd.ShowInGrid = False
                '字段：TaskType2
                oFd = .AddNumericField("TaskType2", "TaskType2", MyNumericDataType.N001_0v)
                oFd.ShowInGrid = False
                '字段：TaskType3
                oFd = .AddNumericField("TaskType3", "TaskType3", MyNumericDataType.N001_0v)
                oFd.ShowInGrid = False
                '字段：SharedWithAll
                oFd = .AddNumericField("SharedWithAll", "是否共享", MyNumericDataType.N001_0v)
                ' Value 1 is also the literal the delete-all filter treats as shared.
                oFd.ComboBoxFillItems.Add(0, "否", "")
                oFd.ComboBoxFillItems.Add(1, "是", "")
                '字段：TaskName
                oFd = .AddTextField("TaskName", "任务名", 50)
                '字段：TaskTypeID
                oFd = .AddNumericField("TaskTypeID", "任务类型", MyNumericDataType.N010_0v)
                oFd.ShowInGrid = True
                If bFillComboBoxItems Then
                    ' A second table object is created on each construction just to copy its
                    ' task-type items into this combo.
                    Dim oTbl As New CProgramTaskTypeTbl(oApp)
                    oFd.ComboBoxFillItems.AddFrom(oTbl.TaskTypeComboBoxFillItems(False), True)
                End If
                '字段：FileID
                oFd = .AddNumericField("FileID", "FileID", MyNumericDataType.N100_0v)
                oFd.ShowInGrid = False
                '字段：SovledFileID
                oFd = .AddNumericField("SovledFileID", "SovledFileID", MyNumericDataType.N100_0v)
                oFd.ShowInGrid = False
                '字段：TaskState
                oFd = .AddNumericField("TaskState", "任务状态", MyNumericDataType.N001_0v)
                ' Labels for the stored states 1 to 3; new records start at 新建.
                oFd.ComboBoxFillItems.Add(1, "新建", "")
                oFd.ComboBoxFillItems.Add(2, "进行中", "")
                oFd.ComboBoxFillItems.Add(3, "完成", "")
                '字段：TaskStartDate
                oFd = .AddDateTimeField("TaskStartDate", "开始日期", False)
                ' Displays to the minute even though the constructor default is a date.
                oFd.TextFormat = "yyyy-MM-dd HH:mm"
                '字段：TaskDays
                oFd = .AddNumericField("TaskDays", "任务估计天数", MyNumericDataType.N005_0v)
                '字段：TaskNote
                oFd = .AddTextField("TaskNote", "任务备注", 100)
                'Add InsertTime,ModifyTime,ModifyUserID,OpUserID
                Me.AddInsertModifyTimeFds()
                ' This must follow AddInsertModifyTimeFds, which adds OpUserID. The column is made
                ' visible here, and it is the same column the delete-all filter matches against
                ' the current user.
                oFd = .Item("OpUserID")
                oFd.ShowInGrid = True
                oFd.Hidden = False

            End With
        End Sub

        Public Sub New(ByVal oApp As TCommonApplicationLib)
            ' Defaults to filling the task-type combo.
            Me.New(oApp, True)
        End Sub

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function

        '2010-10-25 AUTO：
        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CProgramTaskRecord(Me)
        End Function

        Public Overrides Function NewTable() As TTableBase
            ' Goes through the one-argument constructor, so each copy also fills the task-type
            ' combo and creates another CProgramTaskTypeTbl.
            Return New CProgramTaskTbl(Me.App)
        End Function
        Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
            Return "TaskID desc"
        End Function

        Public Overrides Function OnGetWhereSegment_DeleteAll() As String
            Dim sWhere As String
            ' If FdPrefix is empty and the current user ID is 7, this gives "(OpUserID=7 or
            ' SharedWithAll=1)"; the parentheses keep the "or" intact once the condition is
            ' AND-merged.
            sWhere = "(" & Me.FdPrefix _
              & "OpUserID=" & Me.App.CurrentUser.UserID _
              & " or " & Me.FdPrefix & "SharedWithAll=" & CType(1, Byte) _
              & ")"
            ' Delete-all touches only rows that pass the base condition and also belong to, or are
            ' shared with, the current user.
            Return Me.MergeWhere_And(MyBase.OnGetWhereSegment_DeleteAll, sWhere)

        End Function


    End Class
End Namespace
