' Defines the member upgrade rules table. Each row pairs a grade before upgrade and an accumulated
' consumption score with a grade after upgrade and a score to deduct. The constructor registers
' the five columns on the inherited field list. The nested record class mirrors those columns as
' public fields and copies them to or from the field list in SyncWithFields. A new record gets an
' ID one above the table's current maximum, and queries are sorted by the score column.
Imports lbDataAccessHelper

Namespace Sales

Public Class CMemberUpgradeTbl
    Inherits TVIPCardTable

	Public Sub New(ByVal oApp As TCommonApplicationLib)
		MyBase.New(oApp, "Sales_MemberUpgrade")

		TableText = "会员升级规则"

		With Fields
			Dim oField As lbnDataAccess.TField = .AddNumericField("UpgradeID", "UpgradeID", lbnDataAccess.MyNumericDataType.Int16, 0, 0)
			oField.IsPrimaryKey = True
			oField.ShowInGrid = False

			' The grade table is built only to supply the combo-box choices for the two grade
			' columns.
			Dim oMemberGradeTbl As New CMemberGradeTbl(oApp)
			oField = .AddNumericField("MemberGradeIDBefore", "升级前级别", lbnDataAccess.MyNumericDataType.Int16, 0, 0)
			oField.ComboBoxFillItems.AddFrom(oMemberGradeTbl.GradeIDComboBoxFillItems(True, False), True)
			oField.IsAllowNull = False

			oField = .AddNumericField("StoredScoreQty", "累积消费积分", lbnDataAccess.MyNumericDataType.Single, 0, 0)
			oField.IsAllowNull = False

			oField = .AddNumericField("MemberGradeIDAfter", "升级后级别", lbnDataAccess.MyNumericDataType.Int16, 0, 0)
			' Reuses the items already loaded into MemberGradeIDBefore, so both grade columns
			' offer the same choices without querying the grade table again.
			oField.ComboBoxFillItems.AddFrom(.Item("MemberGradeIDBefore").ComboBoxFillItems, True)
			oField.IsAllowNull = False

			oField = .AddNumericField("DeductScoreQty", "扣除积分", lbnDataAccess.MyNumericDataType.Single, 0, 0)
			oField.IsAllowNull = False
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As lbnDataAccess.TRecordBase
        Return New CMemberUpgradeTblRecord(Me)
    End Function

    Public Overrides Function NewTable() As lbnDataAccess.TTableBase
        Return New CMemberUpgradeTbl(App)
    End Function

    ''' <summary>
    ''' Adds this table's five columns after whatever the base class lists, in the same order they
    ''' were registered in the constructor.
    ''' </summary>
    Public Overrides Function GetRecycleFieldList() As String
        Return MyBase.GetRecycleFieldList() + ",UpgradeID,MemberGradeIDBefore,StoredScoreQty,MemberGradeIDAfter,DeductScoreQty"
    End Function

    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As lbnDataAccess.TFieldList, ByVal sTableAlias As String) As String
        ' The passed fields and alias are ignored, so the sort is always by StoredScoreQty alone,
        ' with no explicit direction.
        Return "StoredScoreQty"
    End Function

    Public Class CMemberUpgradeTblRecord
        Inherits TVIPCardRecord

        Public UpgradeID As Int16 = 0
        Public MemberGradeIDBefore As Int16 = 0
        Public StoredScoreQty As Single = 0
        Public MemberGradeIDAfter As Int16 = 0
        Public DeductScoreQty As Single = 0

        Public Sub New(ByVal oTable As lbnDataAccess.TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub

		''' <summary>
		''' True pushes the public fields into the table's field values, and False reads the field
		''' values back into the public fields; the base class is synced first either way.
		''' </summary>
		Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
			MyBase.SyncWithFields(bRecordToField)
			With Table.Fields
				If bRecordToField Then
					.Item("UpgradeID").Value = UpgradeID
					.Item("MemberGradeIDBefore").Value = MemberGradeIDBefore
					.Item("StoredScoreQty").Value = StoredScoreQty
					.Item("MemberGradeIDAfter").Value = MemberGradeIDAfter
					.Item("DeductScoreQty").Value = DeductScoreQty
				Else
					UpgradeID = .Item("UpgradeID").Value
					MemberGradeIDBefore = .Item("MemberGradeIDBefore").Value
					StoredScoreQty = .Item("StoredScoreQty").Value
					MemberGradeIDAfter = .Item("MemberGradeIDAfter").Value
					DeductScoreQty = .Item("DeductScoreQty").Value
				End If
			End With
		End Sub

        Protected Overrides Function OnBeforeDelete() As Boolean
            Return MyBase.OnBeforeDelete()
        End Function

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' An ID of 1 or more is kept as it is. Otherwise, if the largest stored UpgradeID is
            ' 7, the new record gets 8.
            If UpgradeID < 1 Then UpgradeID = Table.GetMaxID("UpgradeID") + 1
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

    End Class
End Class

End Namespace
