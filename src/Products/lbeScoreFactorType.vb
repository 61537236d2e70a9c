' Point factor mode: ByPercent 0, ByValue 1; ByNumber is another name for 1.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Products
Public Enum lbeScoreFactorType
    ByPercent
    ByValue
    ByNumber = ByValue
End Enum
End Namespace
