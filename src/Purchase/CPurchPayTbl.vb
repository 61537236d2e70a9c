' Defines the columns of the Purch_Pay table and a typed record class that mirrors them. The
' constructor registers each column with its caption and grid options, while CPurchPayRecord
' copies its public members to and from those field objects in SyncWithFields, so column names
' must match in both places. A new record takes a PayID from the table's max-ID helper when none
' is set, and it takes today's date. The table also supplies its record factory, a fresh copy of
' itself, the recycle field list and a fixed sort order.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums
Namespace Purchase
Public Class CPurchPayTbl
    Inherits TVIPCardTable
    Public Sub New(ByVal oApp As TCommonApplicationLib, Optional ByVal bFillComboBoxItems As Boolean = False)
        MyBase.New(oApp, "Purch_Pay")
        Me.TableText = "供应商支付"

        Dim Fld As TField

        With Me.Fields
            Fld = .AddNumericField("PayID", "PayID", MyNumericDataType.ntInteger, 0, 0)
            Fld.IsPrimaryKey = True
            Fld.ShowInGrid = False

            Fld = .AddNumericField("VendorID", "供应商", MyNumericDataType.ntInteger, 0, 0)
            Fld = .AddNumericField("WorkerID", "结款人", MyNumericDataType.ntInteger, 0, 0)
            ' Worker choices are loaded only when the caller asks, because loading them builds a
            ' whole worker table. NewTable passes no flag, so copies made there skip this step.
            If bFillComboBoxItems Then
                Dim oWorkerTbl As New VIPCardLibrary.HumanResources.CWorkerTbl(oApp, False, oApp.CurrentUser, True)
                ' Fld still holds the WorkerID field here, so these choices attach to WorkerID and
                ' not to VendorID.
                Fld.ComboBoxFillItems.AddFrom(oWorkerTbl.PurchaseComboBoxFillItems, True)
            End If
            Fld = .AddDateTimeField("PayDate", "结款日期", False)
            Fld = .AddNumericField("PayType", "支付类别", MyNumericDataType.ntTinyInt, 0, 0)
            ' PayType is stored as a tiny integer, and the combo box shows 0 as a payment and 1 as
            ' a receipt.
            Fld.ComboBoxFillItems.Add(0, "付款", "")
            Fld.ComboBoxFillItems.Add(1, "收款", "")

            Fld = .AddNumericField("PayAmount", "实付金额", MyNumericDataType.ntCurrency, 0, 0)
            Fld = .AddTextField("PayNote", "备注", 50)

            Fld = .AddNumericField("AdjustAmount", "调帐金额", MyNumericDataType.ntCurrency, 0, 0)
            '此字段需重新计算,调帐后台实行
            Fld = .AddFormulaField("TotalPayAmount", "合计付款金额", "PayAmount+AdjustAmount as TotalPayAmount", "PayAmount+AdjustAmount as TotalPayAmount")
            Fld = .AddTextField("AdjustNote", "调帐原因", 50)
        End With

    End Sub
    Public Class CPurchPayRecord
        Inherits TVIPCardRecord
        Public PayID As Integer = 0
        Public VendorID As Integer = 0
        Public WorkerID As Integer = 0
        Public PayDate As Date = CFormat.CurrentDate
        Public PayType As lbePurchPayType = lbePurchPayType.付款
        Public PayAmount As Decimal = 0
        Public PayNote As String = ""
        Public AdjustAmount As Decimal = 0
        Public AdjustNote As String = ""

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))

        End Sub
        ''' <summary>
        ''' A True argument pushes the record's members into the table fields, and False pulls the
        ''' field values back into the members.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("PayID").Value = PayID
                    .Item("VendorID").Value = VendorID
                    .Item("WorkerID").Value = WorkerID
                    .Item("PayDate").Value = PayDate
                    .Item("PayType").Value = PayType
                    .Item("PayAmount").Value = PayAmount
                    .Item("PayNote").Value = PayNote

                    .Item("AdjustAmount").Value = AdjustAmount
                    .Item("AdjustNote").Value = AdjustNote

                Else
                    ' Each assignment relies on implicit conversion from the field's Value to the
                    ' member's type.
                    PayID = .Item("PayID").Value
                    VendorID = .Item("VendorID").Value
                    WorkerID = .Item("WorkerID").Value
                    PayDate = .Item("PayDate").Value
                    PayType = .Item("PayType").Value
                    PayAmount = .Item("PayAmount").Value
                    PayNote = .Item("PayNote").Value

                    AdjustAmount = .Item("AdjustAmount").Value
                    AdjustNote = .Item("AdjustNote").Value
                End If
            End With
        End Sub
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' Only an ID below 1 is replaced, so an ID the caller set beforehand is kept.
            If PayID < 1 Then
                PayID = Me.Table.GetMaxIDExtend("PayID")
            End If

            ' The date is overwritten even if the caller had already set one.
            PayDate = CFormat.CurrentDate

        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()

        End Sub

    End Class
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

    End Function
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CPurchPayRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CPurchPayTbl(Me.App)
    End Function

    Public Overrides Function GetRecycleFieldList() As String
        ' The vendor columns are added after the base list, separated by a leading comma.
        Return MyBase.GetRecycleFieldList() & ",VendorID,VendorName,ContactName,PhoneNo"
    End Function
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        ' The arguments are ignored, and rows are sorted by vendor and then by newest PayID first.
        Return "VendorID,PayID desc"
    End Function

End Class
End Namespace
