Option Strict Off
Option Explicit On
''' <summary>
''' Shared constants. Each table-name constant must match the database object name exactly. The
''' string value, not the constant's name, is what reaches the database.
''' </summary>
Module mdlConstVars

    ''' <summary>
    ''' Both top IDs are 1. A shop ID and a user ID of 1 are treated as the top entries wherever
    ''' these constants are compared.
    ''' </summary>
    Public Const C_TopShopID As Integer = 1
    Public Const C_TopUserID As Integer = 1
    ''' <summary>
    ''' Being negative, -999 can never equal the top IDs of 1 or an Integer left at its default of
    ''' 0.
    ''' </summary>
    Public Const C_MultiMention As Integer = -999
    ''' <summary>
    ''' Option Compare is not set here, so text comparisons default to binary and only the exact
    ''' casing "ClearData" matches.
    ''' </summary>
    Public Const C_ClearData As String = "ClearData"

    ''' <summary>
    ''' Leap years are ignored. Two years counted with this give 730 days, which is one day short
    ''' across a leap year.
    ''' </summary>
    Public Const C_DaysPerYear As Integer = 365
    ''' <summary>
    ''' The text is Chinese for "Please select..."; any test for this entry must match it exactly,
    ''' including the three trailing dots.
    ''' </summary>
    Public Const C_PleaseSelect As String = "请选择..."

    ''' <summary>
    ''' As a Const this is fixed when the code is compiled, so turning debugging on needs a rebuild,
    ''' not a setting change.
    ''' </summary>
    Public Const C_Debug As Boolean = False

    ''' <summary>
    ''' Unlike the table constants below, these four strings carry no Sales_, Sys_ or similar
    ''' prefix.
    ''' </summary>
    Public Const C_RowNbr As String = "RowNbr"
    Public Const C_Expand_MemberPrefix As String = "Expand_Member"
    ''' <summary>
    ''' Both prefixes begin with "Expand_", so a check on "Expand_" alone matches the member and the
    ''' product prefix alike.
    ''' </summary>
    Public Const C_Expand_ProductPrefix As String = "Expand_Product"
    Public Const C_DeleteFlag As String = "DeleteFlag"

    ''' <summary>
    ''' A keyword is written between these two markers, as in {key}. Changing either marker changes
    ''' which text is recognised as a keyword.
    ''' </summary>
    Public Const C_MsgKeyWordStart As String = "{"
    ''' <summary>
    ''' With both markers, "{key}" is five characters long and the keyword inside is two characters
    ''' shorter.
    ''' </summary>
    Public Const C_MsgKeyWordEnd As String = "}"

    Public Const C_RegisterID As String = "RegisterID"

    ''' <summary>
    ''' This shares the "_Date" ending with C_Modify_Date, so the two differ only in the part before
    ''' the underscore.
    ''' </summary>
    Public Const C_Insert_Date As String = "Insert_Date"
    ''' <summary>
    ''' The member upgrade writes "Modify_Date" as a literal column name. Changing this value does
    ''' not update that call.
    ''' </summary>
    Public Const C_Modify_Date As String = "Modify_Date"
    Public Const C_OpUserID As String = "OpUserID"

    ''' <summary>
    ''' The number is held as a String, so text ordering applies: "10000" sorts before "9". Under
    ''' Option Strict Off, comparing it with a number relies on implicit conversion.
    ''' </summary>
    Public Const C_DefaultOwnerWorkerNo As String = "10000"
    ''' <summary>
    ''' With / an Integer division gives a Double, while \ drops the remainder: 2500 / 1000 is 2.5,
    ''' but 2500 \ 1000 is 2.
    ''' </summary>
    Public Const C_PartUnitCount As Integer = 1000

    ''' <summary>
    ''' Day and month are both 01, so this string parses the same under month-first and day-first
    ''' culture settings.
    ''' </summary>
    Public Const C_ZeroDate As String = "01/01/1900"

    ''' <summary>
    ''' Because this is an Integer Const, a loop bounded by it runs at most 100 times when it counts
    ''' from 1 up to and including this value.
    ''' </summary>
    Public Const C_MaxStepCount As Integer = 100

    ''' <summary>
    ''' "MM" means month and "mm" means minutes. Swapping their case silently gives wrong values.
    ''' </summary>
    Public Const C_DefDateFmt As String = "yyyy-MM-dd"
    ''' <summary>
    ''' This uses a 24-hour clock with no seconds. Two times within the same minute format
    ''' identically.
    ''' </summary>
    Public Const C_DefDateTimeFmt As String = "yyyy-MM-dd HH:mm"

    ''' <summary>
    ''' Month and day only, without the year, so birthdays compare alike in every year.
    ''' </summary>
    Public Const C_DefBirthdayFmt As String = "MM-dd"
    ''' <summary>
    ''' The name has no folder. If it is passed to a file API as it stands, it resolves against the
    ''' process's current directory.
    ''' </summary>
    Public Const C_CompanyIcon As String = "CompanyIcon.bmp"
    ''' <summary>
    ''' This is the Chinese default company name, meaning a member management system.
    ''' </summary>
    Public Const C_DefaultCompanyName As String = "会员管理系统"
    ''' <summary>
    ''' The "XX" is literal placeholder text that stands before the Chinese for "flagship store".
    ''' </summary>
    Public Const C_DefaultShopName As String = "XX旗舰店"
    ''' <summary>
    ''' The value ends in a space after the colon, so text appended to it needs no separator of its
    ''' own. Trimming the value would join the two.
    ''' </summary>
    Public Const C_CurPosLeftPrefix As String = "当前位置: "

    ''' <summary>
    ''' The member, grade and upgrade tables all share the Sales_Member prefix. A search on that
    ''' prefix returns all of them.
    ''' </summary>
    Public Const C_Sales_Member As String = "Sales_Member"
    Public Const C_Sales_MemberData As String = "Sales_MemberData"
    ''' <summary>
    ''' This is 1, the same number as C_TopShopID and C_TopUserID, but it is a separate constant.
    ''' Changing one does not change the others.
    ''' </summary>
    Public Const C_Sales_Member_EXPAND_ID As Integer = 1
    Public Const C_Sales_MemberGrade As String = "Sales_MemberGrade"
    Public Const C_Sales_MemberGradeInit As String = "Sales_MemberGradeInit"
    ''' <summary>
    ''' The stored name is abbreviated as "StoreValRule", unlike the constant name.
    ''' </summary>
    Public Const C_Sales_MemberGradeStoreValueRule As String = "Sales_MemberGradeStoreValRule"
    ''' <summary>
    ''' The stored name is abbreviated as "QkStoreValue", unlike the constant name.
    ''' </summary>
    Public Const C_Sales_MemberGradeQuickStoreValue As String = "Sales_MemberGradeQkStoreValue"
    Public Const C_Sales_MemberManagementFee As String = "Sales_MemberManagementFee"
    ''' <summary>
    ''' The member upgrade writes its date into C_Modify_Date's column name. Renaming this table
    ''' does not rename that column.
    ''' </summary>
    Public Const C_Sales_MemberUpgrade As String = "Sales_MemberUpgrade"
    Public Const C_Sales_MemberCallInHistory As String = "Sales_MemberCallInHistory"

    Public Const C_Sales_Shop As String = "Sales_Shop"
    Public Const C_Sales_ShopData As String = "Sales_ShopData"
    Public Const C_Sales_ShopStoredValHistory As String = "Sales_ShopStoredValHistory"

    ''' <summary>
    ''' Order detail is declared before its header here. Declaration order within a module has no
    ''' effect on the values.
    ''' </summary>
    Public Const C_Sales_SalesOrderDetail As String = "Sales_SalesOrderDetail"
    Public Const C_Sales_SalesOrderHeader As String = "Sales_SalesOrderHeader"
    Public Const C_Sales_MemberStoredValHistory As String = "Sales_MemberStoredValHistory"
    Public Const C_Sales_MemberProductInventory As String = "Sales_MemberProductInventory"
    Public Const C_Sales_RuleStoredValHistory As String = "Sales_RuleStoredValHistory"
    Public Const C_Sales_StoreCountDetail As String = "Sales_StoreCountDetail"
    Public Const C_Sales_StoreCountHeader As String = "Sales_StoreCountHeader"

    Public Const C_Sales_IntroducerRule As String = "Sales_IntroducerRule"

    ''' <summary>
    ''' The cache names are the order table names with "Cache" appended, so each pair differs only
    ''' in that suffix.
    ''' </summary>
    Public Const C_Sales_SalesOrderHeaderCache As String = "Sales_SalesOrderHeaderCache"
    Public Const C_Sales_SalesOrderDetailCache As String = "Sales_SalesOrderDetailCache"

    Public Const C_Sales_MemberExchangeGift As String = "Sales_MemberExchangeGift"

    Public Const C_Sales_MemberFile As String = "Sales_MemberFile"

    Public Const C_Sales_MemberInvestRule As String = "Sales_MemberInvestRule"
    ''' <summary>
    ''' The invest history name follows the rule name above it. Only the last word differs between
    ''' them.
    ''' </summary>
    Public Const C_Sales_MemberInvestHistory As String = "Sales_MemberInvestHistory"

    '员工

    Public Const C_Human_EmployeeConsumeMention As String = "Human_EmployeeConsumeMention"
    ''' <summary>
    ''' The stored name uses the short form "CntCsm".
    ''' </summary>
    Public Const C_Human_EmployeeCntCsmMention As String = "Human_EmployeeCntCsmMention"
    ''' <summary>
    ''' This and the neighbouring Mention tables share the "Human_Employee" prefix and the "Mention"
    ''' suffix. Only the middle part tells them apart.
    ''' </summary>
    Public Const C_Human_EmployeeSaleCardMention As String = "Human_EmployeeSaleCardMention"
    Public Const C_Human_EmployeeStoreValMention As String = "Human_EmployeeStoreValMention"

    Public Const C_Human_EmployeeStoredValHistory As String = "Human_EmployeeStoredValHistory"

    ''' <summary>
    ''' C_Sys_TableField below extends this name with "Field". C_Sys_TableField_INFO does not follow
    ''' that pattern.
    ''' </summary>
    Public Const C_Sys_Table As String = "Sys_Table"
    Public Const C_Sys_TableField As String = "Sys_TableField"
    ''' <summary>
    ''' This value does not follow the Sys_ prefix used by the other table names. Use it exactly as
    ''' it stands.
    ''' </summary>
    Public Const C_Sys_TableField_INFO As String = "LBLBFIELDS_INFO"
    Public Const C_Sys_Files As String = "Sys_Files"
    Public Const C_Sys_NavigateDetail As String = "Sys_NavigateDetail"
    Public Const C_Sys_NavigateHeader As String = "Sys_NavigateHeader"
    Public Const C_Sys_SearchHeader As String = "Sys_SearchHeader"
    Public Const C_Sys_SearchDetail As String = "Sys_SearchDetail"
    Public Const C_Sys_SortHeader As String = "Sys_SortHeader"
    Public Const C_Sys_SortDetail As String = "Sys_SortDetail"
    Public Const C_Sys_SearchCtlValues As String = "Sys_SearchCtlValues"
    ''' <summary>
    ''' The value is exactly "Sys_Perio" and must be kept as spelled.
    ''' </summary>
    Public Const C_Sys_Perio As String = "Sys_Perio"
    Public Const C_Sys_Setting As String = "Sys_Setting"
    Public Const C_Sys_HelpInfo As String = "Sys_HelpInfo"
    Public Const C_Sys_TemplateFile As String = "Sys_TemplateFile"
    Public Const C_Sys_OwnerConfig As String = "Sys_OwnerConfig"
    Public Const C_Sys_FirstNavNotice As String = "Sys_FirstNavNotice"

    Public Const C_Sys_ProgramTask As String = "Sys_ProgramTask"
    Public Const C_Sys_ProgramTaskType As String = "Sys_ProgramTaskType"
    Public Const C_Sys_TableUpdateTime As String = "Sys_TableUpdateTime"
    Public Const C_Sys_PCLocation As String = "Sys_PCLocation"

    Public Const C_VIP_Grid_Control As String = "VIP_Grid_Control"

    Public Const C_Prod_MemberGiftQty As String = "Prod_MemberGiftQty"
    Public Const C_Prod_MemberProductQty As String = "Prod_MemberProductQty"
    Public Const C_Prod_ProductCategory As String = "Prod_ProductCategory"
    Public Const C_Prod_ProductCategoryShop As String = "Prod_ProductCategoryShop"
    Public Const C_Prod_Product As String = "Prod_Product"
    ''' <summary>
    ''' This product value is 2 and the member value is 1, so the two expand IDs stay distinct.
    ''' Giving them the same number would make them indistinguishable.
    ''' </summary>
    Public Const C_Prod_Product_EXPAND_ID As Integer = 2
    Public Const C_Prod_Unit As String = "Prod_Unit"
    Public Const C_Prod_ProductInventory As String = "Prod_ProductInventory"
    Public Const C_Prod_ProductSalePriceHistory As String = "Prod_ProductSalePriceHistory"
    Public Const C_Prod_ProductCostHistory As String = "Prod_ProductCostHistory"
    Public Const C_Prod_ProductDocument As String = "Prod_ProductDocument"
    Public Const C_Prod_ProductOverTimeRule As String = "Prod_ProductOverTimeRule"
    Public Const C_Prod_ProductParam As String = "Prod_ProductParam"

    Public Const C_Prod_GiftCategory As String = "Prod_GiftCategory"
    Public Const C_Prod_Gift As String = "Prod_Gift"
    Public Const C_Prod_ProductSetProduct As String = "Prod_ProductSetProduct"

    Public Const C_Prod_ProductSetShop As String = "Prod_ProductSetShop"
    Public Const C_Prod_SubProduct As String = "Prod_SubProduct"
    Public Const C_Prod_SubProductInventory As String = "Prod_SubProductInventory"
    Public Const C_Prod_ProductMention As String = "Prod_ProductMention"
    Public Const C_Prod_InventoryAdjustHistory As String = "Prod_InventoryAdjustHistory"

    '  *****************  进货   **********************

    Public Const C_Purch_Vendor As String = "Purch_Vendor"
    ''' <summary>
    ''' The Purch_ names use "OrderDetail" and "OrderHeader", without the "Sales" word that the
    ''' sales order tables carry.
    ''' </summary>
    Public Const C_Purch_OrderDetail As String = "Purch_OrderDetail"
    Public Const C_Purch_OrderHeader As String = "Purch_OrderHeader"
    Public Const C_Purch_ProductVendor As String = "Purch_ProductVendor"
    Public Const C_Purch_Pay As String = "Purch_Pay"


    ''' <summary>
    ''' These VIP_ names mix upper-case and mixed-case spellings. Each string reaches the database
    ''' exactly as written.
    ''' </summary>
    Public Const C_VIP_INI_TABLE As String = "VIP_INI_TABLE"
    Public Const C_VIP_SYSOUTLINESETUP As String = "VIP_SYSOUTLINESETUP"
    ''' <summary>
    ''' These three names contain codes that are kept exactly as they stand.
    ''' </summary>
    Public Const C_VIP_SC07H100 As String = "VIP_SC07H100"
    Public Const C_VIP_OR01H100 As String = "VIP_OR01H100"
    Public Const C_VIP_OR03H100 As String = "VIP_OR03H100"
    Public Const C_VIP_ERRORS As String = "VIP_ERRORS"
    Public Const C_VIP_COMPANYINFO As String = "VIP_COMPANYINFO"

    Public Const C_VIP_Profession As String = "VIP_Profession"
    Public Const C_VIP_Registry As String = "VIP_Registry"

    ''' <summary>
    ''' The worker table's C_DefaultOwnerWorkerNo is a String constant, not an Integer.
    ''' </summary>
    Public Const C_Human_WKType As String = "Human_WKType"
    Public Const C_Human_Worker As String = "Human_Worker"

    ''' <summary>
    ''' Users, user groups and user data share the VIP_U prefix. Only the ending separates them.
    ''' </summary>
    Public Const C_VIP_Users As String = "VIP_Users"
    Public Const C_VIP_UGroup As String = "VIP_UGroup"

    Public Const C_VIP_UsersData As String = "VIP_UsersData"

    Public Const C_VIP_Help As String = "VIP_Help"

    Public Const C_VIP_CoreParameter As String = "VIP_CoreParameter"

    Public Const C_VIP_AuthorizeCode As String = "VIP_AuthorizeCode"
    Public Const C_VIP_UserShops As String = "VIP_UserShops"

    Public Const C_VIP_GroupNavigates As String = "VIP_GroupNavigates"

    Public Const C_VIP_ProgramObject As String = "VIP_ProgramObject"
    Public Const C_VIP_Agent As String = "VIP_Agent"

    ''' <summary>
    ''' The H and D suffixes are part of the stored names, and the two names differ only in that
    ''' last letter.
    ''' </summary>
    Public Const C_Sales_ShopTimeFrameH As String = "Sales_ShopTimeFrameH"
    Public Const C_Sales_ShopTimeFrameD As String = "Sales_ShopTimeFrameD"
    Public Const C_VIP_TimeFrame_Product As String = "VIP_TimeFrame_Product"
    Public Const C_Sales_ShopParam_OrderRule As String = "Sales_ShopParam_OrderRule"
    Public Const C_Sales_ShopParam_TimeRule As String = "Sales_ShopParam_TimeRule"
    Public Const C_Sales_ShopParameter As String = "Sales_ShopParameter"

    Public Const C_Sales_SummaryHandIn As String = "Sales_SummaryHandIn"
    Public Const C_Sales_Summary As String = "Sales_Summary"


    ''' <summary>
    ''' Sys_Recycle is declared next to C_DeleteFlag's tables but is a separate name. Nothing here
    ''' links the two.
    ''' </summary>
    Public Const C_Sys_IDGenerator As String = "Sys_IDGenerator"
    Public Const C_Sys_Recycle As String = "Sys_Recycle"
    Public Const C_Sys_LtdInfo As String = "Sys_LtdInfo"

    ''' <summary>
    ''' The message tables all start "Sys_Msg", so a name filter on that prefix selects every one of
    ''' them.
    ''' </summary>
    Public Const C_Sys_MsgTemplate As String = "Sys_MsgTemplate"
    Public Const C_Sys_MsgMember As String = "Sys_MsgMember"
    Public Const C_Sys_MsgTask As String = "Sys_MsgTask"
    Public Const C_Sys_MsgWorker As String = "Sys_MsgWorker"
    Public Const C_Sys_MsgSendHeader As String = "Sys_MsgSendHeader"
    Public Const C_Sys_MsgSendDetail As String = "Sys_MsgSendDetail"
    Public Const C_Sys_MsgSetting As String = "Sys_MsgSetting"
    Public Const C_Sys_MsgCost As String = "Sys_MsgCost"
    Public Const C_Sys_PrinterSetup As String = "Sys_PrinterSetup"
    Public Const C_Sys_BackupSetup As String = "Sys_BackupSetup"
    Public Const C_Sys_BackupHistory As String = "Sys_BackupHistory"
    Public Const C_Sys_Login As String = "Sys_Login"
    Public Const C_Sys_LoginHistory As String = "Sys_LoginHistory"
    Public Const C_Sys_Log As String = "Sys_Log"
    Public Const C_Sys_AutoTasksTime As String = "Sys_AutoTasksTime"

    ''' <summary>
    ''' These two names end in "Profession", like C_VIP_Profession above, and must not be confused
    ''' with it.
    ''' </summary>
    Public Const C_VIP_ClientProfession As String = "VIP_ClientProfession"
    Public Const C_VIP_ProfessionGroup As String = "VIP_ProfessionGroup"

    Public Const C_VIP_ClientMenuFile As String = "VIP_ClientMenuFile"

    ''' <summary>
    ''' ServicePlanD is declared before ServicePlanH here, the reverse of the header-then-detail
    ''' order used for the version tables.
    ''' </summary>
    Public Const C_VIP_UDiskKey As String = "VIP_UDiskKey"
    Public Const C_VIP_VersionHeader As String = "VIP_VersionHeader"
    Public Const C_VIP_VersionDetail As String = "VIP_VersionDetail"
    Public Const C_VIP_ServicePlanD As String = "VIP_ServicePlanD"
    Public Const C_VIP_ServicePlanH As String = "VIP_ServicePlanH"
    Public Const C_VIP_HardwareSetting As String = "VIP_HardwareSetting"

    Public Const C_VIP_DBChangeHistory As String = "VIP_DBChangeHistory"

    ''' <summary>
    ''' .NET String.Length counts UTF-16 units, so a 60-character Chinese message and a 60-letter
    ''' English one reach this limit alike.
    ''' </summary>
    Public Const C_MaxMsgCharCount As Integer = 60

    ''' <summary>
    ''' These names start with a lower-case "lbv", unlike the capitalised prefixes elsewhere, and
    ''' must keep that casing.
    ''' </summary>
    Public Const C_lbvMemberLastOrderDate As String = "lbvMemberLastOrderDate"
    Public Const C_lbvMemberBirthdayUsed As String = "lbvMemberBirthdayUsed"
    Public Const C_lbvProductWithCategory As String = "lbvProductWithCategory"

    ''' <summary>
    ''' Every Doc_ name ends in "H100". Dropping that suffix gives a different name.
    ''' </summary>
    Public Const C_Doc_ConnectionH100 As String = "Doc_ConnectionH100"
    Public Const C_Doc_ContentsH100 As String = "Doc_ContentsH100"
    Public Const C_Doc_DirsAccessTimeH100 As String = "Doc_DirsAccessTimeH100"
    Public Const C_Doc_DirsH100 As String = "Doc_DirsH100"
    Public Const C_Doc_EmailContentsBodyH100 As String = "Doc_EmailContentsBodyH100"
    Public Const C_Doc_EmailContentsH100 As String = "Doc_EmailContentsH100"
    Public Const C_Doc_EmailItemsH100 As String = "Doc_EmailItemsH100"
    Public Const C_Doc_FilesBodyH100 As String = "Doc_FilesBodyH100"
    Public Const C_Doc_FilesDataH100 As String = "Doc_FilesDataH100"
    Public Const C_Doc_FilesH100 As String = "Doc_FilesH100"
    Public Const C_Doc_FindResultsH100 As String = "Doc_FindResultsH100"
    Public Const C_Doc_FindTextsH100 As String = "Doc_FindTextsH100"
    Public Const C_Doc_OleObjectsH100 As String = "Doc_OleObjectsH100"
    Public Const C_Doc_UserRightsH100 As String = "Doc_UserRightsH100"
    Public Const C_Doc_UsersH100 As String = "Doc_UsersH100"
    ''' <summary>
    ''' These two Sys_ names sit after the Doc_ group rather than with the other Sys_ constants.
    ''' Where a constant is declared has no effect on its value.
    ''' </summary>
    Public Const C_Sys_Server As String = "Sys_Server"
    Public Const C_Sys_Database As String = "Sys_Database"
End Module
