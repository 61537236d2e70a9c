' Declares an empty basic setup class and an advanced setup class whose only member,
' StockWarningQty, is kept as a string.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports System.Data.SqlClient

Public Class CBasicSteupTable

End Class
Public Class CAdvancedSetupTable
    Public StockWarningQty As String

End Class
