' Defines the per-shop table of product discount and score settings and its record class. The
' table is limited to one shop and joined to the product table, which supplies product code and
' name. Each record holds the discount and score factors plus a comma-separated list of member
' grade IDs, which it parses once into a sorted lookup. SyncWithFields copies values between a
' record and the table's field definitions in either direction. Find picks the settings row that
' applies to a product, its category and a member grade, checking exact product rows before
' category-wide rows.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnDataAccess.PopupList
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnExceptions
Imports VIPCardLibrary.BaseClass.Framework
Imports VIPCardLibrary.Sales

Namespace Products
    Public Class CProductParamTbl
        Inherits TVIPCardTable
        ''' <summary>
        ''' Fixed at construction. It filters the selected rows and is written into each record's
        ''' ShopID field; NewTable passes it on so a new table keeps the same shop filter.
        ''' </summary>
        Private m_ShopID As Integer = 0

        Public ReadOnly Property ShopID As Integer
            Get
                Return (m_ShopID)
            End Get
        End Property

        Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal nShopID As Integer)
            MyBase.New(oApp, "Prod_ProductParam")
            TableText = "产品积分折扣设置"

            m_ShopID = nShopID

            With Fields

                ' ShopID, LineNumber and ProductID together form the primary key, and all three
                ' are hidden from the grid.
                With .AddNumericField("ShopID", "店铺", MyNumericDataType.ntInt32)
                    .IsPrimaryKey = True
                    .ShowInGrid = False
                End With

                With .AddNumericField("LineNumber", "行号", MyNumericDataType.ntInt16)
                    .IsPrimaryKey = True
                    .ShowInGrid = False
                End With

                With .AddNumericField("ProductID", "ProductID")
                    .IsPrimaryKey = True
                    .ShowInGrid = False
                End With

                ' ProductCode, ProductName and CategoryID are given the TableName field category.
                ' Product code and name in the recycle list come from alias b of the join.
                With .AddTextField("ProductCode", "产品代码", 50)
                    .FieldCategory = lbeFieldCategory.TableName
                    .ShowInGrid = True
                End With

                With .AddTextField("ProductName", "产品名称", 50)
                    .FieldCategory = lbeFieldCategory.TableName
                    .ShowInGrid = True
                End With

                With .AddNumericField("CategoryID", "CategoryID")
                    .FieldCategory = lbeFieldCategory.TableName
                    .ShowInGrid = False
                End With

                ' Records default DiscountFactor, ScoreFactor and SysScoreFactor to 100, so a new
                ' row starts at 100 for each.
                .AddNumericField("DiscountFactor", "折扣系数%", MyNumericDataType.ntFloat)

                ' ComboBoxFillItems maps each stored byte value to the text shown in the grid;
                ' here the keys are the two lbeScoreFactorType values.
                With .AddNumericField("ScoreFactorType", "积分类型", MyNumericDataType.ntUInt8)
                    .ComboBoxFillItems.Add(lbeScoreFactorType.ByPercent, "按比例")
                    .ComboBoxFillItems.Add(lbeScoreFactorType.ByNumber, "按数值")
                End With
                .AddNumericField("ScoreFactor", "积分系数%", MyNumericDataType.ntFloat)

                ' OnlyProductScore and ApplyToSameCategoryProduct store 0 or 1. Find treats any
                ' ApplyToSameCategoryProduct value above 0 as set.
                With .AddNumericField("OnlyProductScore", "只计算消费项目积分", MyNumericDataType.ntUInt8)
                    .ComboBoxFillItems.Add(0, "否")
                    .ComboBoxFillItems.Add(1, "是")
                End With
                .AddNumericField("SysScoreFactor", "系统积分系数%", MyNumericDataType.ntFloat).ShowInGrid = False

                With .AddNumericField("ApplyToSameCategoryProduct", "应用同类型产品", MyNumericDataType.ntUInt8)
                    .ComboBoxFillItems.Add(0, "否")
                    .ComboBoxFillItems.Add(1, "是")
                End With
                .AddTextField("MemberGradeIDList", "会员等级列表", 200)


            End With

            ' Alias "a" must match the alias used in OnGetConnectSegment. The overrides below set
            ' it again before building SQL, so that prefixed column names point at the settings
            ' table rather than the joined product table.
            Me.TableAlias = "a"
        End Sub

        Public Overrides Function GetRecycleFieldList() As String
            TableAlias = "a"
            ' The b.ProductCode and b.ProductName columns only resolve because of the join in
            ' OnGetConnectSegment, so these two overrides must change together.
            Return MyBase.GetRecycleFieldList() & ",a.ShopID,a.LineNumber,a.ProductID,b.ProductCode,b.ProductName,a.DiscountFactor,a.ScoreFactor,a.ApplyToSameCategoryProduct"
        End Function

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CProductParamRecord(Me)
        End Function

        Public Overrides Function NewTable() As TTableBase
            Return New CProductParamTbl(App, ShopID)
        End Function

        Public Overrides Function OnGetConnectSegment() As String
            TableAlias = "a"
            ' Joins on both RegisterID and ProductID. Because it is an inner join, a settings row
            ' with no matching product row is not returned.
            Return TableName & " a inner join " & TblNmMgr.gProd_Product() & " b on a.RegisterID=b.RegisterID and a.ProductID=b.ProductID"
        End Function

        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            ' All three parts are combined with AND: the base filter, this shop's ID, then any
            ' user filter. For example, with shop 5 only rows whose ShopID is 5 can appear,
            ' whatever the user filter says.
            Dim sWhereSegment = FdPrefix & "ShopID=" & ShopID
            sWhereSegment = MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sWhereSegment)

            Return MergeWhere_And(sWhereSegment, UserFilterWhere)
        End Function

        ''' <summary>
        ''' Turns a comma-separated grade ID list into the matching grade texts joined by commas.
        ''' Each ID is looked up in the application's grade combo items; for example, "1,3" gives
        ''' the text for grade 1, a comma, then the text for grade 3.
        ''' </summary>
        Public Function GetMemberGradeListDesc(ByVal sMemberGradeIDList As String) As String
            Dim asMemberGradeIDList = Split(sMemberGradeIDList, ",")
            Dim nMemberGradeID As Integer = 0

            Dim oTheApp = CType(App, TVIPCardApplicationLib)
            Dim sListDesc As String = ""
            Dim sGradeText As String = ""
            Dim oMemberGradeList = oTheApp.GradeIDComboBoxFillItems()
            Dim i As Integer
            For i = 0 To asMemberGradeIDList.GetUpperBound(0)
                nMemberGradeID = TxtToNum(asMemberGradeIDList(i))
                sGradeText = oMemberGradeList.GetValue(nMemberGradeID)
                ' Puts a comma only between items, never before the first one.
                If Len(sListDesc) > 0 Then
                    sListDesc = sListDesc & "," & sGradeText
                Else
                    sListDesc = sGradeText
                End If
            Next
            Return sListDesc
        End Function
        Public Class CProductParamRecord
            Inherits TVIPCardRecord
            ''' <summary>
            ''' Not stored on the record; it is always read from the owning table, so every record
            ''' of a table reports the same shop.
            ''' </summary>
            Public ReadOnly Property ShopID As Integer
                Get
                    Return CType(Table, CProductParamTbl).ShopID
                End Get
            End Property

            Public ProductID As Integer = 0
            Public LineNumber As Short = 0

            Public DiscountFactor As Single = 100
            Public ScoreFactorType As lbeScoreFactorType = lbeScoreFactorType.ByPercent
            Public OnlyProductScore As Byte = 0
            Public ScoreFactor As Single = 100
            Public SysScoreFactor As Single = 100
            Public ApplyToSameCategoryProduct As Byte = 0
            Public MemberGradeIDList As String = ""
            ''' <summary>
            ''' Built on the first call to MemberGradeSortedList and then kept. It reflects
            ''' MemberGradeIDList as it was at that call.
            ''' </summary>
            Protected m_MemberGradeSortedList As SortedList(Of Integer, Integer) = Nothing
            Public Function MemberGradeSortedList() As SortedList(Of Integer, Integer)
                If m_MemberGradeSortedList Is Nothing Then
                    m_MemberGradeSortedList = New SortedList(Of Integer, Integer)
                    Dim asMemberGradeIDList = Split(MemberGradeIDList, ",")
                    Dim nMemberGradeID As Integer = 0
                    Dim i As Integer
                    For i = 0 To UBound(asMemberGradeIDList)
                        ' Each piece is trimmed before conversion. An ID already present is
                        ' skipped, because SortedList.Add throws on a duplicate key. For example,
                        ' "2, 5,2" gives keys 2 and 5.
                        nMemberGradeID = TxtToNum(Trim(asMemberGradeIDList(i)))
                        If Not m_MemberGradeSortedList.ContainsKey(nMemberGradeID) Then
                            m_MemberGradeSortedList.Add(nMemberGradeID, nMemberGradeID)
                        End If
                    Next
                End If
                Return m_MemberGradeSortedList
            End Function

            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
            End Sub

            ''' <summary>
            ''' Shadows the base Table so that code in this class gets a CProductParamTbl without
            ''' casting.
            ''' </summary>
            Public Shadows ReadOnly Property Table As CProductParamTbl
                Get
                    Return CType(MyBase.Table, CProductParamTbl)
                End Get
            End Property
            Public CategoryID As Integer = 0

            ''' <summary>
            ''' True copies record values into the fields; False reads them back. ShopID is written
            ''' but never read back, since it comes from the table.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                With Table.Fields
                    If bRecordToField Then
                        .Item("ShopID").Value = Me.ShopID
                        .Item("ProductID").Value = Me.ProductID
                        .Item("LineNumber").Value = Me.LineNumber
                        .Item("DiscountFactor").Value = Me.DiscountFactor
                        .Item("ScoreFactor").Value = Me.ScoreFactor
                        .Item("SysScoreFactor").Value = Me.SysScoreFactor
                        .Item("ApplyToSameCategoryProduct").Value = Me.ApplyToSameCategoryProduct
                        .Item("MemberGradeIDList").Value = Me.MemberGradeIDList
                        .Item("CategoryID").Value = Me.CategoryID
                        .Item("ScoreFactorType").Value = Me.ScoreFactorType
                        .Item("OnlyProductScore").Value = Me.OnlyProductScore
                    Else
                        Me.ProductID = .Item("ProductID").Value
                        Me.LineNumber = .Item("LineNumber").Value
                        Me.DiscountFactor = .Item("DiscountFactor").Value
                        Me.ScoreFactor = .Item("ScoreFactor").Value
                        Me.SysScoreFactor = .Item("SysScoreFactor").Value
                        Me.ApplyToSameCategoryProduct = .Item("ApplyToSameCategoryProduct").Value
                        Me.MemberGradeIDList = .Item("MemberGradeIDList").Value
                        Me.CategoryID = .Item("CategoryID").Value
                        Me.ScoreFactorType = .Item("ScoreFactorType").Value
                        Me.OnlyProductScore = .Item("OnlyProductScore").Value
                    End If
                End With
            End Sub

            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
                ' A line number is assigned only when the current one is below 1. It is the
                ' table's highest LineNumber plus one; for example, a highest value of 7 gives 8.
                If Me.LineNumber < 1 Then
                    Me.LineNumber = Table.GetMaxID("LineNumber") + 1
                End If
            End Sub

            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()

            End Sub
        End Class
        ''' <summary>
        ''' Makes two passes over Rows, and the first match wins. Pass one wants the same product
        ''' with the member grade in its list. Pass two wants a row flagged
        ''' ApplyToSameCategoryProduct in the same category with that grade. For example, for
        ''' product 10, category 4, grade 2: a row for product 10 with grades "1,3" is skipped, and
        ''' a category 4 row flagged with grades "2" is returned. If neither pass matches, Nothing
        ''' is returned.
        ''' </summary>
        Public Function Find(ByVal nProductID As Integer, ByVal nCategoryID As Integer, ByVal nMemberGradeID As Integer) As CProductParamRecord
            Dim nShopID As Integer = App.CurrentUser.OpShopID
            Dim oRecord As CProductParamRecord
            Dim i As Integer

            For i = 0 To Rows.UBound
                oRecord = CType(Rows(i), CProductParamRecord)
                If oRecord.ProductID = nProductID AndAlso oRecord.MemberGradeSortedList().ContainsKey(nMemberGradeID) Then
                    Return oRecord
                End If
            Next
            For i = 0 To Rows.UBound
                oRecord = CType(Rows(i), CProductParamRecord)
                If oRecord.ApplyToSameCategoryProduct > 0 AndAlso oRecord.CategoryID = nCategoryID Then
                    If oRecord.MemberGradeSortedList().ContainsKey(nMemberGradeID) Then
                        Return oRecord
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Takes the product ID and category ID from the product record and the grade ID from the
        ''' member record.
        ''' </summary>
        Public Function Find(oProductRecord As CProductTbl.CProductRecord, oMemberRecord As VIPCardLibrary.Sales.CMemberTbl.CMemberRecord) As CProductParamRecord
            Return Find(oProductRecord.ProductID, oProductRecord.CategoryID, oMemberRecord.MemberGradeID)
        End Function
    End Class

End Namespace
