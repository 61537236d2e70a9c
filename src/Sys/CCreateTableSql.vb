Namespace Sys
''' <summary>
''' Names the physical table of a user-defined expand table (a Sys_Table row, by TableType and
''' TableID). The "zzz_" prefix marks user tables, which a cache application keeps; the register is
''' part of the name because TableIDs are counted per register: member table 3 of register 1 is
''' "zzz_MemberTbl_1_3".
''' </summary>
Public Class CCreateTableSql
    Private m_TableName As String

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal eTableType As Enums.lbeTableType, ByVal nTableID As Integer)
        m_TableName = "zzz_" & Mid(eTableType.ToString(), 3) & "_" & oApp.RegisterID & "_" & nTableID
    End Sub

    Public ReadOnly Property TableName() As String
        Get
            Return m_TableName
        End Get
    End Property
End Class
End Namespace
