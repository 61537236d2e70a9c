Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeSalesOrderType As Byte
    Unknown     '未知
    销售单      '销售单
    储次单      '储次单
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
    积分换礼品 = 51
    积分换储值 = 57
    储值换现金 = 58
    积分换现金 = 59
    ' Other spellings of the same order types (callers in Summary and CSalesOrderHeaderTbl).
    现金小票 = 销售单 : 普通销售 = 销售单 : PosSales = 销售单 : 充次 = 储次单 : ChargeCount = 储次单
    充值 = 快速储值积分 : CheckIn = 快速储值积分 : 储值小票 = 快速储值积分 : 快速充值 = 快速储值积分
    续充 = 规则储值单 : ChargeUp = 规则储值单 : 积分小票 = 储积分单 : PosSpentCount = 计次消费单
    拒收商品 = 销售退货单 : 退货 = 销售退货单 : MbrRejected = 销售退货单 : 售卡 = 开卡收费单 : SalesCard = 开卡收费单
    积分换奖品 = 积分换礼品 : 提现 = 储值换现金 : 提现手续费 = 积分换现金 : 积分换奖金 = 积分换现金
    ''' <summary>
    ''' UBound is 60, one past 积分换现金; 19 to 50 and 52 to 56 are unnamed.
    ''' </summary>
    UBound ' 最大值
End Enum
End Namespace
