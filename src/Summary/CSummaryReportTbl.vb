' Binds the summary report to the Sales_Summary table. The table subclass creates
' CSummaryReportRecord rows, and each record narrows its query by operator and shop and hands out
' child results for the report's cash figures. Record values move between the object and the field
' collection through SyncWithFields. SummaryID is filled in on insert only when it is not already
' set. Each I_ function builds a new child result from the record's summary enquiry and sales
' order header data, so its total reflects those inherited members at the moment of the call.
Imports VIPCardLibrary.Sales
Namespace Summary
Public Class CSummaryReportTbl
    Inherits CSummaryHandInTbl


    Public Sub New(ByVal oApp As TCommonApplicationLib)
        ' The table name is fixed here, so every instance addresses Sales_Summary, including those
        ' created by NewTable.
        MyBase.New(oApp, "Sales_Summary")
    End Sub 'New

    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        ' Makes the records this table creates CSummaryReportRecord instances, which carry the
        ' extra filter and the child results below.
        OnNewRecord = New CSummaryReportRecord(Me)
    End Function 'OnNewRecord

    Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        NewTable = New CSummaryReportTbl(Me.App)
    End Function 'NewTable

    Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim oRet As String = ""
        OnGetWhereSegment_SelectAll = MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, oRet)
    End Function 'OnGetWhereSegment_SelectAll

    Public Class CSummaryReportRecord
        Inherits CSummaryHandInRecord
        Public StoredValAmount As Single = 0
        Public StoredCountAmount As Single = 0
        Public SalesCardAmount As Single = 0
        Public SalesNormalAmount As Single = 0
        Public SalesRejectedAmount As Single = 0
        Public SalesTotalAmount As Single = 0

        Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
            MyBase.New(oTable)
        End Sub 'New

        Protected Overrides Function OnGetOptionalWhere() As String
            Dim sRet As String = ""
            ' A UserID or ShopID of 0 or less adds no condition; with UserID 5 and ShopID 2 the
            ' result is MergeWhere_And of a.OpUserID=5 and a.ShopID=2.
            If Me.UserID > 0 Then sRet = "a.OpUserID=" & Me.UserID
            If Me.ShopID > 0 Then sRet = Table.MergeWhere_And(sRet, "a.ShopID=" & Me.ShopID)
            OnGetOptionalWhere = sRet
        End Function 'OnGetOptionalWhere

        '将对象的值同步到字段(=true)，或将字段的值同步到对象(=false)
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            ' Inherited columns are synced first; this override only adds SummaryID, in whichever
            ' direction the flag selects.
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("SummaryID").Value = Me.SummaryID
                Else
                    Me.SummaryID = .Item("SummaryID").Value
                End If


            End With
        End Sub 'SyncWithFields


        Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' An ID below 1 counts as unset, so a positive SummaryID set by the caller is kept and
            ' only an unset one takes the value from GetMaxIDExtend.
            If Me.SummaryID < 1 Then
                Me.SummaryID = Table.GetMaxIDExtend("SummaryID")
            End If

        End Sub 'GenerateValuesForNewRecord

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub 'GenerateValuesForModify


#Region "Summary"

        Public Function I_SalesTotalAmount() As TChildResultBase
            Return New Cash.TSalesTotalAmountResult(GetSummaryEnquiry, GetSalesOrderHeaderDatas)
        End Function

        Public Function I_StoredValAmount() As TChildResultBase
            Return New Cash.TStoredValAmountResult(GetSummaryEnquiry, GetSalesOrderHeaderDatas)
        End Function

        Public Function I_StoredCountAmount() As TChildResultBase
            Return New Cash.TStoredCountAmountResult(GetSummaryEnquiry, GetSalesOrderHeaderDatas)
        End Function

        Public Function I_SalesCardAmount() As TChildResultBase
            Return New Cash.TSalesCardAmountResult(GetSummaryEnquiry, GetSalesOrderHeaderDatas)
        End Function

        Public Function I_SalesNormalAmount() As TChildResultBase
            Return New Cash.TSalesNormalAmountResult(GetSummaryEnquiry, GetSalesOrderHeaderDatas)
        End Function

        Public Function I_MbrRejectedAmount() As TChildResultBase
            Return New Cash.TMbrRejectedAmountResult(GetSummaryEnquiry, GetSalesOrderHeaderDatas)
        End Function

        Public Function I_MemberInvestAmount() As TChildResultBase
            Return New Cash.TMemberInvestAmountResult(GetSummaryEnquiry, GetSalesOrderHeaderDatas)
        End Function
#End Region

    End Class 'CSummaryReportRecord

End Class 'CSummaryReportTbl
End Namespace
