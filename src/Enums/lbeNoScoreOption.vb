' Point shortfall policy codes 0-2: refuse the sale, give zero points, or overdraw points.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums
Public Enum lbeNoScoreOption As Byte
    不准消费
    积分给零
    积分透支
End Enum
End Namespace
