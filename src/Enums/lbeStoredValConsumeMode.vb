' Stored value spending policy: refuse the sale (0) or allow overdraft (1).
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeStoredValConsumeMode As Byte
    不准消费
    储值透支
End Enum
End Namespace
