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
    ''' <summary>
    ''' UBound is 60, one past 积分换现金; 19 to 50 and 52 to 56 are unnamed.
    ''' </summary>
    UBound ' 最大值
End Enum
End Namespace
