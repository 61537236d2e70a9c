' Unique constraint for VIP card tables. When the table has a RegisterID column, uniqueness is
' scoped to RegisterID. GetTexts leaves RegisterID and hidden fields out of the display text.
Imports lbDataAccessHelper.lbnDataAccess
Public Class TVIPCardUniqueConstraint
    Inherits CUniqueConstraint
    Public Sub New(ByVal oTable As TTableBase, ByVal sFieldList As String)
        MyBase.new(oTable, sFieldList)
    End Sub
    Public Sub New(ByVal oTable As TTableBase)
        MyBase.new(oTable)
    End Sub
    Public Overrides Sub AddConstraint(ByVal sFieldList As String)
        If Me.Table.Fields.ContainsKey("RegisterID") Then
            ' The test is a case-insensitive substring match anywhere in the list; RegisterID is
            ' prepended only when no match is found.
            If (InStr(sFieldList, "RegisterID", CompareMethod.Text) > 0) Then
            Else
                ' For example, "CardNo" becomes "RegisterID,CardNo".
                sFieldList = "RegisterID," & sFieldList
            End If
        End If
        MyBase.AddConstraint(sFieldList)
    End Sub
    Public Overrides Function GetTexts() As String
        Dim sText As String = ""
        Dim oFld As TField
        For I As Integer = 0 To Me.Ubound
            oFld = Me(I)
            If (oFld.Hidden = True) OrElse StrComp(oFld.Name, "RegisterID", CompareMethod.Text) = 0 Then
                Continue For
            End If
            If Len(sText) < 1 Then
                sText = Me(I).text
            Else
                sText = sText & " + " & Me(I).text
            End If
        Next
        ' Two visible fields labelled A and B give "[A + B]"; if every field is skipped, the
        ' result is "[]".
        Return "[" & sText & "]"
    End Function
End Class
