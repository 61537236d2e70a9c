' Sales order header table limited to a single member's orders. The constructor drops the card
' number, member name and grade columns when present, since they would show the same member on
' every row. The select-all filter is narrowed by that member's ID.
Imports VIPCardLibrary.Enums

Namespace Sales.Order

Public Class CMemberSalesOrderHeaderTbl
    Inherits CSalesOrderHeaderTbl

    Protected m_MemberRecord As CMemberTbl.CMemberRecord

	Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oMemberRecord As CMemberTbl.CMemberRecord, ByVal bFillComboBoxItems As Boolean, ByVal ParamArray eOrderTypeArray() As lbeSalesOrderType)
		MyBase.New(oApp, bFillComboBoxItems, eOrderTypeArray)
		With Fields
			If .ContainsKey("CardNo") Then .Remove("CardNo")
			If .ContainsKey("MemberName") Then .Remove("MemberName")
			If .ContainsKey("MemberGradeID") Then .Remove("MemberGradeID")
		End With

		m_MemberRecord = oMemberRecord
	End Sub

	Public ReadOnly Property MemberRecord() As CMemberTbl.CMemberRecord
		Get
			Return m_MemberRecord
		End Get
	End Property

	''' <summary>
	''' With alias "h" and MemberID 15 this adds "h.MemberID=15", ANDed with the base filter; with
	''' no alias it adds "MemberID=15". A member record must be supplied.
	''' </summary>
	Public Overrides Function OnGetWhereSegment_SelectAll() As String
		Dim sAlias As String = CStr(IIf(Len(TableAlias) > 0, TableAlias + ".", ""))
		Dim sMemberFilter As String = sAlias + "MemberID=" + CStr(MemberRecord.MemberID)

		Return MyBase.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), sMemberFilter)
    End Function

End Class

End Namespace
