' Edit state codes: new 0, being modified 1, finished 2.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace VIPServer.Registry
    Public Enum lbeProfessionState As Byte
        新建
        修改中
        已完成
    End Enum
End Namespace
