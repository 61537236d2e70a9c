' Stored value change reasons: codes 0-18 follow the lbeSalesOrderType codes, 50-59 are
' adjustments and conversions (51, 57-59 match lbeSalesOrderType), 60-61 referrer credit and
' debit.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeStoredValReasonID As Byte
    Unknown     '未知
    销售单	  =1   '销售单
    储次单
    快速储值积分
    规则储值单  '规则储值单
    储积分单    '储积分单
    储系统积分单 '储系统积分单
    销售预订单  '销售预订单
    计次消费单  '计次消费单
    销售退货单
    开卡收费单
    会员登记赠次
    会员转出单
    会员转入单
    理财投资
    理财投资结算
    店面充储值
    店面充积分
    店面充短信
    升级扣积分 = 50
    积分换礼品 = 51
    积分清零
    储值清零
    赠送积分
    赠送储值
    赠送次数
    积分换储值
    储值换现金
    积分换现金
    推荐人赠送 = 60
    推荐人扣出
End Enum
End Namespace
