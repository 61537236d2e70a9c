' Supplies table names for SQL, each prefixed with the owner in C_TblOwner and a dot only when
' that setting is non-empty. It also holds the naming rule for backup copies of tables.
Imports lbDataAccessHelper.lbnDataAccess
Public Class TblNmMgr
    Friend Shared ReadOnly C_TblOwner As String = ""
    Private Shared Function pAddOwner(sTableName As String) As String
        Return IIf(Len(C_TblOwner) > 0, C_TblOwner & "." & sTableName, sTableName)
    End Function
    Public Shared Function gHuman_EmployeeStoredValHistory() As String
        Return pAddOwner("Human_EmployeeStoredValHistory")
    End Function
    Public Shared Function gSales_SalesOrderHeader() As String
        Return pAddOwner("Sales_SalesOrderHeader")
    End Function
    Public Shared Function gSales_SalesOrderDetail() As String
        Return pAddOwner("Sales_SalesOrderDetail")
    End Function
    Public Shared Function gSys_Perio() As String
        Return pAddOwner("Sys_Perio")
    End Function
    Public Shared Function gProd_Product() As String
        Return pAddOwner("Prod_Product")
    End Function
    Public Shared Function gSales_Member() As String
        Return pAddOwner("Sales_Member")
    End Function
    Public Shared Function gVIP_GroupNavigates() As String
        Return pAddOwner("VIP_GroupNavigates")
    End Function

    ''' <summary>
    ''' Appends _BAK without any owner prefix, so VIP_GroupNavigates maps to VIP_GroupNavigates_BAK.
    ''' </summary>
    Public Shared Function gGetBackupTbl(sTable As String) As String
        Return sTable & "_BAK"
    End Function
End Class
