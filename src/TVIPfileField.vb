' File-ID field for VIP tables that only passes its constructor arguments through to TFileIDField.
Imports lbDataAccessHelper.lbnDataAccess
Public Class TVIPFileField
    Inherits TFileIDField
    Public Sub New(ByVal oTable As TTableBase, ByVal sName As String, ByVal sText As String, ByVal eFileType As MyFileType)
        MyBase.New(oTable, sName, sText, eFileType)
    End Sub
End Class
