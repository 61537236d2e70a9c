' Builds a cache group of configuration and master-data tables under an empty group name, and
' provides the factory that turns each listed table name into a table object. The constructor
' registers one CTableCache per name, each with both constructor flags True, and sets
' StopClearCache on three of them. CreateTableByName maps a name to its table class for a given
' application. Every name registered in the constructor has a matching Case there, and an
' unmatched name yields Nothing.
Imports lbDataAccessHelper.lbnDataAccess

Namespace Cache

Public Class CTableCacheMustGroup
	Inherits CTableCacheGroupBase

	''' <summary>
	''' The names added here are the keys that CreateTableByName has to recognise. A name added here
	''' without a matching Case would get Nothing from the factory.
	''' </summary>
	Public Sub New(ByVal oTableCacheManager As TTableCacheManagerBase)
		MyBase.New(oTableCacheManager, "")

		Dim TblCache As CTableCache
		' Sys_NavigateHeader, VIP_Registry and Sales_Shop are the only entries in this group with
		' StopClearCache set to True. The rest keep the CTableCache default.
		TblCache = New CTableCache(Me, "Sys_NavigateHeader", True, True)
		TblCache.StopClearCache = True
		Me.Add(TblCache)

		' Reassigning TblCache does not affect the object already passed to Add. It only lets the
		' same variable set StopClearCache on the next entry before that entry is added.
		TblCache = New CTableCache(Me, "VIP_Registry", True, True)
		TblCache.StopClearCache = True
		Me.Add(TblCache)

		' Every entry in this group passes True as the fourth constructor argument. The Sales and
		' Sys groups pass False for theirs.
		Me.Add(New CTableCache(Me, "Human_EmployeeConsumeMention", True, True)) '员工消费提成比例设定表
		Me.Add(New CTableCache(Me, "Human_EmployeeSaleCardMention", True, True)) '员工售卡提成比例设定表
		Me.Add(New CTableCache(Me, "Human_EmployeeStoreValMention", True, True)) '员工充值提成比例设定表
		Me.Add(New CTableCache(Me, "Human_WKType", True, True)) '工种表
		Me.Add(New CTableCache(Me, "Human_Worker", True, True)) '员工档案表
		Me.Add(New CTableCache(Me, "Prod_Gift", True, True)) '赠品档案表
		Me.Add(New CTableCache(Me, "Prod_GiftCategory", True, True)) '赠品类别表
		Me.Add(New CTableCache(Me, "Prod_Product", True, True))
		Me.Add(New CTableCache(Me, "Prod_ProductCategory", True, True)) '商品分类表
		Me.Add(New CTableCache(Me, "Prod_ProductMention", True, True)) '商品提成比例设定表
		Me.Add(New CTableCache(Me, "Prod_Unit", True, True)) '计量单位表
		Me.Add(New CTableCache(Me, "Prod_ProductCategoryShop", True, True)) '各店商品分类表
		Me.Add(New CTableCache(Me, "Sales_MemberGrade", True, True)) '会员等级表
		Dim oTbl As CTableCache
		' A separate variable is used so StopClearCache can be set before Add. The effect is the
		' same as the TblCache pattern above.
		oTbl = New CTableCache(Me, "Sales_Shop", True, True) '商店信息设定表
		oTbl.StopClearCache = True
		Me.Add(oTbl)
		Me.Add(New CTableCache(Me, "Sales_ShopParameter", True, True)) '店内设定参数表
		Me.Add(New CTableCache(Me, "Sales_ShopParam_OrderRule", True, True)) '店内设定参数-预定规则设定
		Me.Add(New CTableCache(Me, "Sales_ShopParam_TimeRule", True, True)) '店内设定参数-时段(折扣)规则设定
		Me.Add(New CTableCache(Me, "Sales_ShopTimeFrameH", True, True)) '时段资料表
		Me.Add(New CTableCache(Me, "Sales_ShopTimeFrameD", True, True)) '时段明细表
		Me.Add(New CTableCache(Me, "Sales_MemberUpgrade", True, True)) '会员升级提升资料表
		Me.Add(New CTableCache(Me, "Sales_MemberGradeInit", True, True))
		Me.Add(New CTableCache(Me, "Sales_MemberManagementFee", True, True))
		Me.Add(New CTableCache(Me, "Sales_MemberGradeStoreValRule", True, True))
		Me.Add(New CTableCache(Me, "Sales_MemberGradeQkStoreValue", True, True))
		Me.Add(New CTableCache(Me, "Sales_IntroducerRule", True, True))

		Me.Add(New CTableCache(Me, "Purch_Vendor", True, True)) '厂商信息表 采购模块迁移 [Purchase_]

		Me.Add(New CTableCache(Me, "Sys_Table", True, True)) '系统资料库中的表
		Me.Add(New CTableCache(Me, "Sys_TableField", True, True)) '系统资料库中的字段
		Me.Add(New CTableCache(Me, "Sys_SortHeader", True, True)) '排序主表设定表
		Me.Add(New CTableCache(Me, "Sys_SearchHeader", True, True)) '查询主表设定表
		Me.Add(New CTableCache(Me, "Sys_MsgSetting", True, True)) '消息模板设定表
		Me.Add(New CTableCache(Me, "Sys_MsgTemplate", True, True)) '信息模板表
		Me.Add(New CTableCache(Me, "Sys_OwnerConfig", True, True)) '企业信息维护表
		Me.Add(New CTableCache(Me, "Sys_PrinterSetup", True, True)) '打印设定表
		Me.Add(New CTableCache(Me, "VIP_CoreParameter", True, True)) 'VIP核心参数设定表
		Me.Add(New CTableCache(Me, "VIP_UsersData", True, True)) '用户对应可操作的店铺
		Me.Add(New CTableCache(Me, "VIP_Grid_Control", True, True))
	End Sub

	''' <summary>
	''' Every branch uses New, so each call returns a fresh table bound to oDestApp rather than a
	''' shared instance.
	''' </summary>
	Public Overrides Function CreateTableByName(ByVal oDestApp As lbDataAccessHelper.TApplicationBase, ByVal sTableName As String) As TTableBase
		Select Case sTableName
			' This name has a Case below but no CTableCache entry in New.
			Case "Human_EmployeeCntCsmMention" : Return New HumanResources.CEmployeeCountConsumeMentionTbl(oDestApp)
			Case "Human_EmployeeConsumeMention" : Return New HumanResources.CEmployeeConsumeMentionTbl(oDestApp)  '员工消费提成比例设定表
			Case "Human_EmployeeSaleCardMention" : Return New HumanResources.CEmployeeSaleCardMentionTbl(oDestApp)  '员工售卡提成比例设定表
			Case "Human_EmployeeStoreValMention" : Return New HumanResources.CEmployeeStoreValMentionTbl(oDestApp)  '员工充值提成比例设定表
			' Some constructors get fixed literal extras: flags, Nothing, 0, an empty string or an
			' enum value. Every table built here therefore uses the same settings whoever calls.
			Case "Human_WKType" : Return New HumanResources.CWKTypeTbl(oDestApp, True)
			Case "Human_Worker" : Return New HumanResources.CWorkerTbl(oDestApp, False, Nothing, True)
			Case "Prod_GiftCategory" : Return New Products.CGiftCategoryTbl(oDestApp)  '赠品类别表
			Case "Prod_Gift" : Return New Products.CGiftTbl(oDestApp, False)  '赠品档案表
			' Prod_Product is always built with the Normal product type, so other product types
			' are never produced through this cache path.
			Case "Prod_Product" : Return New Products.CProductTbl(oDestApp, Products.lbeProductType.Normal, False)
			Case "Prod_ProductCategory" : Return New Products.CProductCategoryTbl(oDestApp, True)
			Case "Prod_ProductMention" : Return New Products.CProductMentionTbl(oDestApp, Nothing)
			Case "Prod_ProductCategoryShop" : Return New Products.CProductCategoryShopTbl(oDestApp, Nothing)  '各店商品分类表
			Case "Prod_Unit" : Return New Products.CUnitTbl(oDestApp, True)
			' Purch_Vendor is always built for the Vendor type.
			Case "Purch_Vendor" : Return New Purchase.CVendorTbl(oDestApp, Enums.lbeVendorType.Vendor, True)
			Case "Sales_MemberGrade" : Return New Sales.CMemberGradeTbl(oDestApp)  '会员等级表
			Case "Sales_Shop" : Return New Sales.CShopTbl(oDestApp, False)  '商店信息设定表
			Case "Sales_ShopParameter" : Return New Sales.CShopParameterTbl(oDestApp, False, 0)  '店内设定参数表
			Case "Sales_ShopParam_OrderRule" : Return New Sales.CShopParamOrderRuleTbl(oDestApp, Nothing) '店内设定参数-预定规则设定
			' Sales_ShopParam_TimeRule is always built with the SpecialDate time-frame type and no
			' second argument.
			Case "Sales_ShopParam_TimeRule" : Return New Sales.CShopParamTimeRuleTbl(oDestApp, Nothing, Enums.lbeTimeFrameType.SpecialDate) '店内设定参数-时段(折扣)规则设定
			Case "Sales_ShopTimeFrameH" : Return New Sales.CTimeFrameHTbl(oDestApp)  '时段资料表
			Case "Sales_ShopTimeFrameD" : Return New Sales.CTimeFrameDTbl(oDestApp, Nothing)  '时段明细表
			Case "Sales_MemberUpgrade" : Return New Sales.CMemberUpgradeTbl(oDestApp)  '会员升级提升资料表
			Case "Sales_MemberGradeInit" : Return New Sales.CMemberGradeInitTbl(oDestApp, Nothing) '会员折扣规则
			Case "Sales_MemberManagementFee" : Return New Sales.CMemberManagementFeeTbl(oDestApp, Nothing)
			Case "Sales_MemberGradeStoreValRule" : Return New Sales.CMemberGradeStoreValueRuleTbl(oDestApp, Nothing)
			Case "Sales_MemberGradeQkStoreValue" : Return New Sales.CMemberGradeQuickStoreValueTbl(oDestApp, Nothing)
			Case "Sales_IntroducerRule" : Return New Sales.CIntroducerRuleTbl(oDestApp, True)
			Case "Sys_NavigateHeader" : Return New Sys.CNavigateHeaderTbl(oDestApp)
			Case "VIP_Registry" : Return New VIPServer.Registry.CRegistryCacheTbl(oDestApp)

			Case "Sys_Table" : Return New Sys.CSysTableTbl(oDestApp)  '系统资料库中的表
			Case "Sys_TableField" : Return New Sys.CSysFieldTbl(oDestApp, Nothing)  '系统资料库中的字段
			Case "Sys_SortHeader" : Return New Sys.CSortHeaderTbl(oDestApp, "")  '排序主表设定表
			Case "Sys_SearchHeader" : Return New Sys.CSearchHeaderTbl(oDestApp, "") '查询主表设定表
			Case "Sys_MsgSetting" : Return New Sys.Msg.CMsgSettingTbl(oDestApp, False)  '消息模板设定表
			Case "Sys_MsgTemplate" : Return New Sys.Msg.CMsgTemplateTbl(oDestApp)  '消息模板表
			Case "Sys_OwnerConfig" : Return New Sys.COwnerConfigTbl(oDestApp)  '企业信息维护表
			Case "Sys_PrinterSetup" : Return New Sys.CPrinterSetupTbl(oDestApp) '打印设定表
			Case "VIP_CoreParameter" : Return New Sys.CCoreParameterTbl(oDestApp, False)  'VIP核心参数设定表
			Case "VIP_UsersData" : Return New HumanResources.CUsersDataTbl(oDestApp, 0, False)
			Case "VIP_Grid_Control" : Return New Sys.CGridControlTblBase(oDestApp, "", 0)
		End Select
		' Reached for any name without a Case, including an empty string or Nothing. The caller
		' gets Nothing rather than an exception, so results must be checked before use.
		Return Nothing
	End Function

End Class

End Namespace
