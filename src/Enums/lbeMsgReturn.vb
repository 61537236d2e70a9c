' SMS send outcome codes 0-14 as Integer: 0 means SMS is off, 1 success, the rest failure reasons.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeMsgReturn
    短信功能没有开启
    发送成功
    当前账号余额不足
    当前用户ID错误
    当前密码错误
    参数不够或参数内容的类型错误
    手机号码格式不对
    短信内容编码不对
    短信内容含有敏感字符
    无接收数据
    系统维护中
    手机号码数量超长
    短信内容超长
    其它错误
    手机号重复
End Enum
End Namespace
