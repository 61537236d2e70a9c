' SMS sending policy codes: refuse to send (0) or allow overdraft (1).
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeMsgSendMode As Byte
    不准发送
    短信透支
End Enum
End Namespace
