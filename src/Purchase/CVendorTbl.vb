Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Purchase
''' <summary>
''' 厂商信息表 (Purch_Vendor): the trading partners of the register, vendors and customers told
''' apart by VendorType. One table object works on one type: it selects only that type and gives
''' it to new records. PayAmount is the amount owed to the partner.
''' </summary>
Public Class CVendorTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' Fixed at construction. It drives the caption, the select filter, the type of new records and
    ''' the type of copies.
    ''' </summary>
    Private m_VendorType As lbeVendorType

    ''' <summary>
    ''' bFillComboBoxItems loads the captions of the coded columns (type, active).
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal eVendorType As lbeVendorType, ByVal bFillComboBoxItems As Boolean)
        MyBase.New(oApp, "Purch_Vendor")
        m_VendorType = eVendorType
        ' A customer table gets the customer caption. Any other type gets the vendor caption.
        TableText = IIf(eVendorType = lbeVendorType.Customer, "客户信息", "厂商信息")
        Dim f As TField
        With Fields
            f = .AddNumericField("VendorID", "编号", MyNumericDataType.[Integer], 0, 0)
            f.IsPrimaryKey = True
            f.ShowInGrid = False
            ' Every partner must have a name. The unique constraint below keys on it.
            f = .AddTextField("VendorName", "名称", 50)
            f.IsAllowNull = False
            ' Hidden in the grid because one table object only ever shows one type.
            f = .AddNumericField("VendorType", "往来类别", MyNumericDataType.TinyInt, 0, 0)
            f.ShowInGrid = False
            If bFillComboBoxItems Then
                f.ComboBoxFillItems.Add(lbeVendorType.Vendor, "供应商", "")
                f.ComboBoxFillItems.Add(lbeVendorType.Customer, "客户", "")
            End If
            .AddTextField("ContactName", "联系人", 35)
            .AddTextField("PhoneNo", "电话", 35)
            .AddTextField("MobilePhoneNo", "手机", 35)
            .AddTextField("AddressLine4", "地址", 100)
            .AddNumericField("CreditRating", "信用等级", MyNumericDataType.TinyInt, 0, 0)
            ' Stored as 0 or 1. With captions loaded, 0 shows as "否" and 1 as "是".
            f = .AddNumericField("ActiveFlag", "启用", MyNumericDataType.TinyInt, 0, 0)
            If bFillComboBoxItems Then
                f.ComboBoxFillItems.Add(0, "否", "")
                f.ComboBoxFillItems.Add(1, "是", "")
            End If
            .AddNumericField("PayAmount", "应付金额", MyNumericDataType.Money, 0, 0)
        End With
        ' VendorType and VendorName are unique together. The same name can exist once as a vendor
        ' and once as a customer, but not twice within one type.
        UniqueConstraints.AddObject(New TVIPCardUniqueConstraint(Me, "VendorType,VendorName"))
    End Sub

    Public ReadOnly Property VendorType() As lbeVendorType
        Get
            Return m_VendorType
        End Get
    End Property

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        ' Every select is ANDed with the type as a number. For example, a customer table selects
        ' only rows with VendorType equal to CByte(lbeVendorType.Customer), so it never loads
        ' vendors.
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "VendorType=" & CByte(m_VendorType))
    End Function

    Public Overrides Function GetRecycleFieldList() As String
        ' Adds the ID, name, contact and phone columns to the base recycle list.
        Return MyBase.GetRecycleFieldList() & ",VendorID,VendorName,ContactName,PhoneNo"
    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CVendorRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        ' A copy keeps the type but always loads the combo captions, whatever flag built this
        ' table.
        Return New CVendorTbl(App, m_VendorType, True)
    End Function

    Public Class CVendorRecord
        Inherits TVIPCardRecord
        Public VendorID As Integer = 0
        Public VendorName As String = ""
        Public VendorType As lbeVendorType = lbeVendorType.Vendor
        Public ContactName As String = ""
        Public PhoneNo As String = ""
        Public MobilePhoneNo As String = ""
        Public AddressLine4 As String = ""
        Public CreditRating As Byte = 0
        ''' <summary>
        ''' New partners start active, which shows as "是".
        ''' </summary>
        Public ActiveFlag As Byte = 1
        Public PayAmount As Single = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
            ' The record takes its table's type, so a saved partner matches the table's own select
            ' filter.
            VendorType = CType(oTable, CVendorTbl).VendorType
        End Sub

        ''' <summary>
        ''' Loads the partner of the table's type with the given name. Returns its VendorID, or -1
        ''' (record unchanged) when there is none.
        ''' </summary>
        Public Function GetDetailExtend(ByVal sVendorName As String) As Integer
            ' The type goes to gLoadByField as an extra condition. A partner with the same name
            ' but the other type is not found.
            If gLoadByField(Me, "VendorName", sVendorName, "VendorType=" & CByte(VendorType)) Then Return VendorID
            Return -1
        End Function

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("VendorID").Value = VendorID
                    .Item("VendorName").Value = VendorName
                    .Item("VendorType").Value = VendorType
                    .Item("ContactName").Value = ContactName
                    .Item("PhoneNo").Value = PhoneNo
                    .Item("MobilePhoneNo").Value = MobilePhoneNo
                    .Item("AddressLine4").Value = AddressLine4
                    .Item("CreditRating").Value = CreditRating
                    .Item("ActiveFlag").Value = ActiveFlag
                    .Item("PayAmount").Value = PayAmount
                Else
                    ' Reading restores every column, VendorType included. Through the table's
                    ' filter this is always the table's own type.
                    VendorID = .Item("VendorID").Value
                    VendorName = .Item("VendorName").Value
                    VendorType = .Item("VendorType").Value
                    ContactName = .Item("ContactName").Value
                    PhoneNo = .Item("PhoneNo").Value
                    MobilePhoneNo = .Item("MobilePhoneNo").Value
                    AddressLine4 = .Item("AddressLine4").Value
                    CreditRating = .Item("CreditRating").Value
                    ActiveFlag = .Item("ActiveFlag").Value
                    PayAmount = .Item("PayAmount").Value
                End If
            End With
        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' A partner keeps any ID it already has. Otherwise it takes the highest VendorID plus
            ' one, for example 12 when the highest is 11.
            If VendorID < 1 Then VendorID = CInt(Table.GetMaxID("VendorID") + 1L)
        End Sub
    End Class
End Class
End Namespace
