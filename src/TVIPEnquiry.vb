' Enquiry over one VIP card table that returns only rows for the table's RegisterID whose
' DeleteFlag is 0.
Imports lbDataAccessHelper.lbnDataAccess
Public Class TVIPEnquiry
    Inherits TEnquiry
    Public ReadOnly Property MainTable() As TVIPCardTable
        Get
            Return MyBase.m_MainTable
        End Get
    End Property
    Public Sub New(ByVal oTable As TVIPCardTable, ByVal bCopyFields As Boolean)
        MyBase.New(oTable, bCopyFields)
    End Sub
    Protected Overrides Function OnGetWhereSegment() As String
        Dim sAlias As String = Me.MainTable.TableAlias
        Dim oTbl As TVIPCardTable = Me.MainTable
        ' With alias "c" and RegisterID 5 this yields "c.RegisterID=5 and c.DeleteFlag=0"; without
        ' an alias the columns are left unqualified.
        If (Len(sAlias) > 0) Then
            Return sAlias & ".RegisterID=" & oTbl.RegisterID & " and " & sAlias & ".DeleteFlag=0"
        Else
            Return "RegisterID=" & oTbl.RegisterID & " and DeleteFlag=0"
        End If
    End Function
End Class
