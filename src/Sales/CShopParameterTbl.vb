Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sales
''' <summary>
''' 店内设定参数表 (Sales_ShopParameter): per shop, which discount and score rules apply to its sales
''' and its own birthday and shop factors (percent, 100 = unchanged). The whole-order rules and the
''' time-section rules of the shop hang below a record.
''' </summary>
Public Class CShopParameterTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' The flag is kept only so that NewTable can build a copy with the same setting.
    ''' </summary>
    Protected m_bFillComboBoxItems As Boolean
    ''' <summary>
    ''' A value of 0 or below means that all shops are selected. The value is also the ShopID given
    ''' to new records.
    ''' </summary>
    Protected m_ShopID As Integer

    ''' <summary>
    ''' With nShopID above 0 the table holds that shop's row only.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bFillComboBoxItems As Boolean, ByVal nShopID As Integer)
        MyBase.New(oApp, "Sales_ShopParameter")
        m_bFillComboBoxItems = bFillComboBoxItems
        m_ShopID = nShopID
        TableText = "店内设定参数"
        With Fields
            Dim oField As TField
            oField = .AddNumericField("ShopID", "店面", MyNumericDataType.Integer, 0, 0)
            ' ShopID is the primary key, so each shop has at most one parameter row.
            oField.IsPrimaryKey = True
            ' Only when the flag is set does the field get the user's shops as combo items.
            If bFillComboBoxItems Then oField.ComboBoxFillItems.AddFrom(oApp.UserShopComboBoxFillItems(False), True)
            For Each sName As String In New String() {"AllowMemberGradeDiscount|会员级别打折", "AllowMemberGradeScore|会员级别积分", _
                    "AllowProductDiscount|商品打折", "AllowProductScore|商品积分", "AllowTimeSectionRule|时段规则", "AllowWholeOrderRule|整单规则"}
                ' Each "Name|Text" entry is split at "|": the part before it is the field name and
                ' the part after it is the caption. The six fields are Byte columns with 否/是
                ' choices.
                oField = .AddNumericField(Split(sName, "|")(0), Split(sName, "|")(1), MyNumericDataType.Byte, 0, 0)
                oField.ComboBoxFillItems.Add(lbeYesNo.否, "否")
                oField.ComboBoxFillItems.Add(lbeYesNo.是, "是")
            Next
            ' The four factors are percentages, and the record defaults each one to 100.
            .AddNumericField("BirthdayDiscountFactor", "生日折扣(%)", MyNumericDataType.Single, 0, 0)
            .AddNumericField("BirthdayScoreFactor", "生日积分(%)", MyNumericDataType.Single, 0, 0)
            .AddNumericField("ShopDiscountFactor", "店面折扣(%)", MyNumericDataType.Single, 0, 0)
            .AddNumericField("ShopScoreFactor", "店面积分(%)", MyNumericDataType.Single, 0, 0)
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CShopParameterRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CShopParameterTbl(App, m_bFillComboBoxItems, m_ShopID)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        ' For example, with m_ShopID 5 the result is the base condition AND ShopID=5. With 0 or a
        ' negative ID, the base condition is returned unchanged.
        If m_ShopID <= 0 Then Return MyBase.OnGetWhereSegment_SelectAll()
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "ShopID=" & m_ShopID)
    End Function

    Public Class CShopParameterRecord
        Inherits TVIPCardRecord

        Public ShopID As Integer = 0
        ''' <summary>
        ''' A new record allows the member-grade discount and member-grade score. It does not allow
        ''' the product, time-section or whole-order rules.
        ''' </summary>
        Public AllowMemberGradeDiscount As Byte = lbeYesNo.是
        Public AllowMemberGradeScore As Byte = lbeYesNo.是
        Public AllowProductDiscount As Byte = lbeYesNo.否
        Public AllowProductScore As Byte = lbeYesNo.否
        Public AllowTimeSectionRule As Byte = lbeYesNo.否
        Public AllowWholeOrderRule As Byte = lbeYesNo.否
        Public BirthdayDiscountFactor As Single = 100
        Public BirthdayScoreFactor As Single = 100
        Public ShopDiscountFactor As Single = 100
        Public ShopScoreFactor As Single = 100

        ''' <summary>
        ''' Both child tables are cached here, built on first use, and cleared whenever a row is
        ''' read back from the fields.
        ''' </summary>
        Private m_WholeOrderRuleTbl As CShopParamOrderRuleTbl = Nothing
        Private m_TimeFrameDTbl As CTimeFrameDTbl = Nothing

        Public Sub New(ByVal oTable As CShopParameterTbl)
            MyBase.New(oTable)
            ' A new record starts with the table's shop ID. For a table built with nShopID 0, that
            ' ID is 0.
            ShopID = oTable.m_ShopID
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("ShopID").Value = ShopID
                    .Item("AllowMemberGradeDiscount").Value = AllowMemberGradeDiscount
                    .Item("AllowMemberGradeScore").Value = AllowMemberGradeScore
                    .Item("AllowProductDiscount").Value = AllowProductDiscount
                    .Item("AllowProductScore").Value = AllowProductScore
                    .Item("AllowTimeSectionRule").Value = AllowTimeSectionRule
                    .Item("AllowWholeOrderRule").Value = AllowWholeOrderRule
                    .Item("BirthdayDiscountFactor").Value = BirthdayDiscountFactor
                    .Item("BirthdayScoreFactor").Value = BirthdayScoreFactor
                    .Item("ShopDiscountFactor").Value = ShopDiscountFactor
                    .Item("ShopScoreFactor").Value = ShopScoreFactor
                Else
                    ShopID = .Item("ShopID").Value
                    AllowMemberGradeDiscount = .Item("AllowMemberGradeDiscount").Value
                    AllowMemberGradeScore = .Item("AllowMemberGradeScore").Value
                    AllowProductDiscount = .Item("AllowProductDiscount").Value
                    AllowProductScore = .Item("AllowProductScore").Value
                    AllowTimeSectionRule = .Item("AllowTimeSectionRule").Value
                    AllowWholeOrderRule = .Item("AllowWholeOrderRule").Value
                    BirthdayDiscountFactor = .Item("BirthdayDiscountFactor").Value
                    BirthdayScoreFactor = .Item("BirthdayScoreFactor").Value
                    ShopDiscountFactor = .Item("ShopDiscountFactor").Value
                    ShopScoreFactor = .Item("ShopScoreFactor").Value
                    ' Another shop's row may have been read: its rules are loaded afresh.
                    m_WholeOrderRuleTbl = Nothing
                    m_TimeFrameDTbl = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' The shop's whole-order rules (amount tiers), loaded on first use.
        ''' </summary>
        Public ReadOnly Property WholeOrderRuleTbl() As CShopParamOrderRuleTbl
            Get
                ' The table is built only on first use. Because this record is passed as the
                ' parent, the tiers are the ones keyed by this record's ShopID. They stay cached
                ' until SyncWithFields reads a row again.
                If m_WholeOrderRuleTbl Is Nothing Then
                    m_WholeOrderRuleTbl = New CShopParamOrderRuleTbl(App, Me)
                    m_WholeOrderRuleTbl.LoadFromTable()
                End If
                Return m_WholeOrderRuleTbl
            End Get
        End Property

        ''' <summary>
        ''' The time-section line that applies at dTime to the product: of the time frames the
        ''' shop's time rules name, a special date wins over a yearly, monthly and weekly frame (in
        ''' that order), and a line for the product over one for all products. Nothing when none
        ''' applies.
        ''' </summary>
        Public Function FindTimeFrameDRecord(ByVal dTime As Date, ByVal nProductID As Integer) As CTimeFrameDTbl.CTimeFrameDRecord
            ' The line table is built with no parent. Instead, UserFilterWhere limits it to lines
            ' whose TimeFrameID appears in this registrant's non-deleted time rules for this
            ' ShopID. Those lines are loaded once and kept until the next read.
            If m_TimeFrameDTbl Is Nothing Then
                m_TimeFrameDTbl = New CTimeFrameDTbl(App, Nothing)
                m_TimeFrameDTbl.UserFilterWhere = "a.TimeFrameID in (select TimeFrameID from Sales_ShopParam_TimeRule where RegisterID=" & RegisterID & " and DeleteFlag=0 and ShopID=" & ShopID & ")"
                m_TimeFrameDTbl.LoadFromTable()
            End If
            ' The first matching line is returned. The precedence therefore comes from the load
            ' order of CTimeFrameDTbl: by TimeFrameType, then by ProductID descending. For
            ' example, if a special-date line for product 7 and a weekly line for all products
            ' both match, the special-date line is returned.
            For i As Integer = 0 To m_TimeFrameDTbl.Rows.UBound
                Dim oRecord As CTimeFrameDTbl.CTimeFrameDRecord = m_TimeFrameDTbl.Rows(i)
                If oRecord.IsMatched(dTime, nProductID) Then Return oRecord
            Next
            ' Nothing is returned when the shop names no time frame or no line covers dTime for
            ' this product.
            Return Nothing
        End Function
    End Class
End Class
End Namespace
