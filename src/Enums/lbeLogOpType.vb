' Log entry operation codes as Integer: None is 0 and the rest count up from 1 in declared order.
Namespace Enums
Public Enum lbeLogOpType
    None = 0    '无意义的操作
    会员充值
    会员充次
    快速积分
    积分扣除
    储值扣除
    顾客退货
    消费收银
    计次消费
    快速消费
    积分换礼品
    积分换储值
    积分换现金
    储值换现金
    会员登记
    修改会员信息
    卡密修改
    删除会员
    类别新增
    类别删除
    类别修改
    单位新增
    单位修改
    单位删除
    产品新增
    产品修改
    产品删除
    职位新增
    职位修改
    职位删除
    员工新增
    员工修改
    员工删除
    用户新增
    用户修改
    用户删除
    店面新增
    店面修改
    店面删除
    供应商新增
    供应商修改
    供应商删除
    会员转帐
    系统错误
    调整库存
    理财投资
    理财投资结算
    店面操作
    修改店面状态
    ''' <summary>
    ''' Equals 49, one past 修改店面状态 at 48; inserting a member above shifts every later code.
    ''' </summary>
    OpCount
End Enum
End Namespace
