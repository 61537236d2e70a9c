' Registers the system tables under the group name "Sys", each with False as its fourth
' constructor argument. It then tags the group with a table-type pair through the cache manager.
' This group produces no table objects by name, because its CreateTableByName returns Nothing
' unconditionally.
Imports lbDataAccessHelper.lbnDataAccess


Namespace Cache

Public Class CTableCacheSysGroup
	Inherits TTableCacheGroupBase

	''' <summary>
	''' The constructor ends by casting the manager to CTableCacheManager for F_SetGroupTblTypes.
	''' Passing any other TTableCacheManagerBase subtype makes CType throw InvalidCastException. The
	''' call follows every Add, so the full list of entries is in place when the group is handed
	''' over.
	''' </summary>
	Public Sub New(ByVal oTableCacheManager As TTableCacheManagerBase)
		MyBase.New(oTableCacheManager, "Sys")

		' Sys_NavigateHeader, Sys_Table, Sys_TableField, Sys_MsgSetting, Sys_MsgTemplate,
		' Sys_OwnerConfig, Sys_PrinterSetup and the sort and search headers also appear in
		' CTableCacheMustGroup. There they use True as the fourth argument and have a factory
		' Case, which this group lacks.
		Me.Add(New CTableCache(Me, "Sys_AutoTasksTime", True, False))
		Me.Add(New CTableCache(Me, "Sys_BackupHistory", True, False))
		Me.Add(New CTableCache(Me, "Sys_BackupSetup", True, False))
		Me.Add(New CTableCache(Me, "Sys_Files", True, False))
		Me.Add(New CTableCache(Me, "Sys_FirstNavNotice", True, False))
		Me.Add(New CTableCache(Me, "Sys_HelpInfo", True, False))
		Me.Add(New CTableCache(Me, "Sys_IDGenerator", True, False))
		Me.Add(New CTableCache(Me, "Sys_Log", True, False))
		Me.Add(New CTableCache(Me, "Sys_Login", True, False))
		Me.Add(New CTableCache(Me, "Sys_LoginHistory", True, False))
		Me.Add(New CTableCache(Me, "Sys_LtdInfo", True, False))
		Me.Add(New CTableCache(Me, "Sys_MsgCost", True, False))
		Me.Add(New CTableCache(Me, "Sys_MsgMember", True, False))
		Me.Add(New CTableCache(Me, "Sys_MsgSendDetail", True, False))
		Me.Add(New CTableCache(Me, "Sys_MsgSendHeader", True, False))
		Me.Add(New CTableCache(Me, "Sys_MsgSetting", True, False))
		Me.Add(New CTableCache(Me, "Sys_MsgTask", True, False))
		Me.Add(New CTableCache(Me, "Sys_MsgTemplate", True, False))
		Me.Add(New CTableCache(Me, "Sys_MsgWorker", True, False))
		Me.Add(New CTableCache(Me, "Sys_NavigateDetail", True, False))
		' Unlike the CTableCacheMustGroup entry with the same name, this one has no StopClearCache
		' set.
		Me.Add(New CTableCache(Me, "Sys_NavigateHeader", True, False))
		Me.Add(New CTableCache(Me, "Sys_OwnerConfig", True, False))
		Me.Add(New CTableCache(Me, "Sys_PCLocation", True, False))
		Me.Add(New CTableCache(Me, "Sys_Perio", True, False))
		Me.Add(New CTableCache(Me, "Sys_PrinterSetup", True, False))
		Me.Add(New CTableCache(Me, "Sys_ProgramTask", True, False))
		Me.Add(New CTableCache(Me, "Sys_ProgramTaskType", True, False))
		Me.Add(New CTableCache(Me, "Sys_Recycle", True, False))
		Me.Add(New CTableCache(Me, "Sys_SearchCtlValues", True, False))
		Me.Add(New CTableCache(Me, "Sys_SearchDetail", True, False))
		Me.Add(New CTableCache(Me, "Sys_SearchHeader", True, False))
		Me.Add(New CTableCache(Me, "Sys_Setting", True, False))
		Me.Add(New CTableCache(Me, "Sys_SortDetail", True, False))
		Me.Add(New CTableCache(Me, "Sys_SortHeader", True, False))
		Me.Add(New CTableCache(Me, "Sys_Table", True, False))
		Me.Add(New CTableCache(Me, "Sys_TableField", True, False))
		Me.Add(New CTableCache(Me, "Sys_TableUpdateTime", True, False))
		Me.Add(New CTableCache(Me, "Sys_TemplateFile", True, False))

		'设置组对应的表类型
		CType(Me.TableCacheManager, CTableCacheManager).F_SetGroupTblTypes(Me, lbeTblTypeA.系统相关表, lbeTblTypeB.未设定)
	End Sub

	''' <summary>
	''' Ignores oApp and sTableName, so no Sys table is built through this group.
	''' </summary>
	Public Overrides Function CreateTableByName(ByVal oApp As lbDataAccessHelper.TApplicationBase, ByVal sTableName As String) As lbDataAccessHelper.lbnDataAccess.TTableBase
		Return Nothing
	End Function
End Class


End Namespace
