' Defines the Sys_AutoTasksTime table, which holds a run time and an on/off flag for each of three
' automatic jobs. The table constructor declares the columns, and the nested record copies its
' public fields to and from those columns by name in SyncWithFields, so a name must match in both
' places. OnNewRecord makes the base table create this record type.
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDataAccess
Namespace AutoTasks
Public Class CAutoTasksTimeTbl
    Inherits TVIPCardTable
    Public Class CAutoTasksTimeRecord
        Inherits TVIPCardRecord
        ''' <summary>
        ''' Each of the three times starts at the current date when a record object is created,
        ''' until values are read from the fields.
        ''' </summary>
        Public RuleStoreValTime As Date = CFormat.CurrentDate
        Public ServicePlanTime As Date = CFormat.CurrentDate
        Public ManageFeeTime As Date = CFormat.CurrentDate
        ''' <summary>
        ''' Each flag is a Byte kept in a one-digit numeric column declared in the table
        ''' constructor.
        ''' </summary>
        Public AutoStoreVal As Byte = 0 '自动执行传充值
        Public AutoServicePlan As Byte = 0
        Public AutoManageFee As Byte = 0
        ''' <summary>
        ''' With True, the record's values are written into the table fields; with False, the fields
        ''' are read back. The base sync runs first so that inherited columns stay in step.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            Dim oFlds As TFieldList = Me.Table.Fields
            If bRecordToField Then
                oFlds("RuleStoreValTime").Value = Me.RuleStoreValTime
                oFlds("ServicePlanTime").Value = Me.ServicePlanTime
                oFlds("ManageFeeTime").Value = Me.ManageFeeTime

                oFlds("AutoStoreVal").Value = Me.AutoStoreVal
                oFlds("AutoServicePlan").Value = Me.AutoServicePlan
                oFlds("AutoManageFee").Value = Me.AutoManageFee

            Else
                ' Field values are assigned straight to typed members, relying on implicit
                ' conversion from the field value.
                Me.RuleStoreValTime = oFlds("RuleStoreValTime").Value
                Me.ServicePlanTime = oFlds("ServicePlanTime").Value
                Me.ManageFeeTime = oFlds("ManageFeeTime").Value

                Me.AutoStoreVal = oFlds("AutoStoreVal").Value
                Me.AutoServicePlan = oFlds("AutoServicePlan").Value
                Me.AutoManageFee = oFlds("AutoManageFee").Value
            End If
        End Sub
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
    End Class
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_AutoTasksTime")
        Dim oFlds As TFieldList = Me.Fields
        Dim oFld As TField
        oFld = oFlds.AddDateTimeField("RuleStoreValTime", "每日规则充值时间", False)
        oFld = oFlds.AddDateTimeField("ServicePlanTime", "每日服务计划时间", False)
        oFld = oFlds.AddDateTimeField("ManageFeeTime", "每月收管理费时间", False)

        oFld = oFlds.AddNumericField("AutoStoreVal", "启动自动执行", 1, 0, 0)
        ' The flag columns stay out of the grid display; only the three times are shown.
        oFld.ShowInGrid = False
        oFld = oFlds.AddNumericField("AutoServicePlan", "启动自动执行", 1, 0, 0)
        oFld.ShowInGrid = False
        oFld = oFlds.AddNumericField("AutoManageFee", "启动自动执行", 1, 0, 0)
        oFld.ShowInGrid = False

        Me.AddInsertModifyTimeFds()
    End Sub
    ''' <summary>
    ''' With no body, this returns the Boolean default of False.
    ''' </summary>
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As System.Object, ByVal e As CUserFuncArgs) As Boolean

    End Function
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CAutoTasksTimeRecord(Me)
    End Function
    ''' <summary>
    ''' Gives a fresh, empty table on the same App wherever the base class needs another instance.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New CAutoTasksTimeTbl(App)
    End Function
End Class
End Namespace
