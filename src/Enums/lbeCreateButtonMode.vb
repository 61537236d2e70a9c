' Chooses whether toolbar buttons load by their own type or all as ToolStripButton.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace Enums

    Public Enum lbeCreateButtonMode As Byte
        AutoJudgeButtonType '根据按钮类型自动设定为Button，还是ToolStripButton
        AllButtonAsToolStripButton '所有按钮均按ToolStripButton类型加载
    End Enum
End Namespace
