' Base for multi-table enquiries whose main table is a VIP card table. Each subclass supplies the
' join segment. The where segment limits the main table to its RegisterID and to rows whose
' DeleteFlag is 0, qualified by the table alias when one is set.
Imports lbDataAccessHelper.lbnDataAccess
Public MustInherit Class TVIPMultiTblEnquiry
    Inherits TMultiTblEnquiry
    Public ReadOnly Property MainTable() As TVIPCardTable
        Get
            Return MyBase.m_MainTable
        End Get
    End Property
    Public Sub New(ByVal oMainTable As TVIPCardTable, ByVal eEnquiryFieldGetOption As lbeEnquiryFieldGetOption)
        MyBase.new(oMainTable, eEnquiryFieldGetOption)
    End Sub
    ''' <summary>
    ''' Every subclass must supply the join text that ties its other tables to the main table.
    ''' </summary>
    Protected MustOverride Overrides Function OnGetConnectSegment() As String
    Protected Overrides Function OnGetWhereSegment() As String
        Dim sAlias As String = Me.MainTable.TableAlias
        Dim oTbl As TVIPCardTable = Me.MainTable
        ' An alias such as "m" qualifies both conditions, so columns of the same name in joined
        ' tables cannot be confused.
        If (Len(sAlias) > 0) Then
            Return sAlias & ".RegisterID=" & oTbl.RegisterID & " and " & sAlias & ".DeleteFlag=0"
        Else
            Return "RegisterID=" & oTbl.RegisterID & " and DeleteFlag=0"
        End If
    End Function
End Class
