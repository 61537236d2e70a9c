' Registers the sales tables under the group name "Sales", each with False as its fourth
' constructor argument. It then tags the whole group with a table-type pair through the cache
' manager. This group builds no table objects, because its CreateTableByName returns Nothing for
' every name.
Imports lbDataAccessHelper.lbnDataAccess


Namespace Cache

Public Class CTableCacheSalesGroup
	Inherits TTableCacheGroupBase

	''' <summary>
	''' After the Adds, the constructor casts the manager to CTableCacheManager to call
	''' F_SetGroupTblTypes. CType throws InvalidCastException for any other TTableCacheManagerBase
	''' subtype, so this group needs that concrete manager. The call comes last, so the group
	''' already holds all its entries when it is passed.
	''' </summary>
	Public Sub New(ByVal oTableCacheManager As TTableCacheManagerBase)
		MyBase.New(oTableCacheManager, "Sales")

		' Several names here, such as Sales_Shop, Sales_MemberGrade and Sales_ShopParameter, are
		' also registered in CTableCacheMustGroup. Here they use False as the fourth argument and
		' have no StopClearCache.
		Me.Add(New CTableCache(Me, "Sales_IntroducerRule", True, False)) '介绍人公式表
		Me.Add(New CTableCache(Me, "Sales_Member", True, False)) '会员表
		Me.Add(New CTableCache(Me, "Sales_MemberCallInHistory", True, False)) '会员来电历史
		Me.Add(New CTableCache(Me, "Sales_MemberData", True, False)) '会员资料表
		Me.Add(New CTableCache(Me, "Sales_MemberExchangeGift", True, False)) '会员积分兑换赠品历史
		Me.Add(New CTableCache(Me, "Sales_MemberFile", True, False)) '会员附件关联表
		Me.Add(New CTableCache(Me, "Sales_MemberGrade", True, False)) '会员等级表
		Me.Add(New CTableCache(Me, "Sales_MemberGradeInit", True, False)) '会员初始等级规则设定表
		Me.Add(New CTableCache(Me, "Sales_MemberManagementFee", True, False)) '会员管理费记录历史
		Me.Add(New CTableCache(Me, "Sales_MemberProductInventory", True, False)) '会员售卡充值商品库存表
		Me.Add(New CTableCache(Me, "Sales_MemberStoredValHistory", True, False)) '会员充值历史
		Me.Add(New CTableCache(Me, "Sales_MemberUpgrade", True, False)) '会员升级提升资料表
		Me.Add(New CTableCache(Me, "Sales_RuleStoredValHistory", True, False)) '规则充值历史
		Me.Add(New CTableCache(Me, "Sales_SalesOrderDetail", True, False)) '销售订单明细资料表
		Me.Add(New CTableCache(Me, "Sales_SalesOrderDetailCache", True, False)) '销售订单资料缓存区明细
		Me.Add(New CTableCache(Me, "Sales_SalesOrderHeader", True, False)) '销售订单资料表
		Me.Add(New CTableCache(Me, "Sales_SalesOrderHeaderCache", True, False)) '销售订单资料缓存区表头
		Me.Add(New CTableCache(Me, "Sales_Shop", True, False)) '商店信息设定表
		Me.Add(New CTableCache(Me, "Sales_ShopParam_OrderRule", True, False)) '店内设定参数-预定规则设定
		Me.Add(New CTableCache(Me, "Sales_ShopParam_TimeRule", True, False)) '店内设定参数-时段(折扣)规则设定
		Me.Add(New CTableCache(Me, "Sales_ShopParameter", True, False)) '店内设定参数表
		Me.Add(New CTableCache(Me, "Sales_ShopTimeFrameD", True, False)) '时段明细表
		Me.Add(New CTableCache(Me, "Sales_ShopTimeFrameH", True, False)) '时段资料表
		Me.Add(New CTableCache(Me, "Sales_Summary", True, False)) '营业汇总主表
		Me.Add(New CTableCache(Me, "Sales_SummaryHandIn", True, False)) '营业汇总上交记录表

		'设置组对应的表类型
		CType(Me.TableCacheManager, CTableCacheManager).F_SetGroupTblTypes(Me, lbeTblTypeA.销售相关表, lbeTblTypeB.未设定)
	End Sub

	''' <summary>
	''' Both arguments are ignored, so any lookup by name through this group yields Nothing.
	''' </summary>
	Public Overrides Function CreateTableByName(ByVal oApp As lbDataAccessHelper.TApplicationBase, ByVal sTableName As String) As lbDataAccessHelper.lbnDataAccess.TTableBase
		Return Nothing
	End Function
End Class


End Namespace
