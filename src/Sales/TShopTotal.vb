' Sums stored-value history per shop for an enquiry, either across all time or split by year and
' month, and defines the columns the results are laid out in. CShopTotalEnquiy builds its SQL from
' separate segments, and the group-by option drives the select list, GROUP BY and ORDER BY
' together so the three always agree. CShopTotalFormatTbl supplies the column layout, with field
' names matching the aliases in the select list. TStoreCoreData holds a set of balance and
' consumption totals and can add matching numeric fields to any table.
Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Sales

Namespace Sales
    Public Class CShopTotalEnquiy
        Inherits TSepcialSqlEnquiry
        Public Enum lbeGroupByOption
            ByShop = 0
            ByShopYearMonth = 1
        End Enum
        ''' <summary>
        ''' Defaults to ByShop, and every Select Case below also treats an unrecognised value as
        ''' ByShop.
        ''' </summary>
        Private m_GroupByOption As lbeGroupByOption = lbeGroupByOption.ByShop
        ' 生成一个临时的输出表， 方便程序导入到excel表格
        Private m_SalesTotalFormatTbl As CShopTotalFormatTbl = Nothing
        ''' <summary>
        ''' Created lazily on first call and then reused, so every call returns the same instance;
        ''' it is a different object from the format table handed to the base constructor in New.
        ''' </summary>
        Public Function GetSalesTotalFormatTbl() As CShopTotalFormatTbl
            If m_SalesTotalFormatTbl Is Nothing Then m_SalesTotalFormatTbl = New CShopTotalFormatTbl(App)
            Return m_SalesTotalFormatTbl
        End Function
        ''' <summary>
        ''' 分组类型的下拉框
        ''' </summary>
        Public Shared Function GroupByComboBoxItems() As TIntKeyValueList
            ' Items are sorted by key, so ByShop (0) is listed before ByShopYearMonth (1).
            Dim v As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKey, False)

            v.Add(lbeGroupByOption.ByShop, "店面", "")
            v.Add(lbeGroupByOption.ByShopYearMonth, "店面+月份", "")
            Return v
        End Function
        '分组类型
        Public Property GroupByOption() As lbeGroupByOption
            Get
                Return m_GroupByOption
            End Get
            Set(ByVal Value As lbeGroupByOption)
                m_GroupByOption = Value
            End Set
        End Property

        ''' <summary>
        ''' The base receives the view together with a freshly built format table, and the grouping
        ''' option is stored only after the base constructor has finished.
        ''' </summary>
        Public Sub New(ByVal oShopStoredValHistoryView As CShopStoredValHistoryView, ByVal eGroupBy As lbeGroupByOption)
            MyBase.New(oShopStoredValHistoryView, New CShopTotalFormatTbl(oShopStoredValHistoryView.App))

            m_GroupByOption = eGroupBy
        End Sub
        Public ReadOnly Property App As TCommonApplicationLib
            Get
                ' CType throws InvalidCastException if MainTable.App is not a
                ' TCommonApplicationLib.
                Return CType(MainTable.App, TCommonApplicationLib)
            End Get
        End Property
        Protected Overrides Function OnGetSelectAllSql() As String
            ' Segments are joined in SQL clause order with a line break and space between them;
            ' the select list has to be built first because it sets the alias "a" that the FROM
            ' segment reads.
            Return OnGetSelectedFieldList() & vbCrLf & " " & OnGetConnectSegment() & vbCrLf & " " & OnGetWhereSegment() & vbCrLf & " " & OnGetGroupBySegment() & vbCrLf & " " & OnGetOrderBySegment()
        End Function
        Protected Overrides Function OnGetSelectedFieldList() As String
            ' The hard-coded "a." prefixes in the select, group and order segments depend on this
            ' alias.
            MainTable.TableAlias = "a"
            Dim sSelectList As String = ""
            Select Case m_GroupByOption
                Case lbeGroupByOption.ByShop
                    ' Selects only the grouping key and aggregated sums, which is what the
                    ' matching GROUP BY at the ByShop case requires.
                    sSelectList = "select a.ShopID,sum(a.StoredValueAmount) as StoredValueAmount,sum(a.StoredScoreQty)  as StoredScoreQty,sum(a.StoredMsgCount) as StoredMsgCount"
                Case lbeGroupByOption.ByShopYearMonth
                    ' For example, a shop with history in two months produces two rows, each
                    ' holding that month's sums.
                    sSelectList = "select a.ShopID,a.YearID,a.MonthID,sum(a.StoredValueAmount) as StoredValueAmount,sum(a.StoredScoreQty)  as StoredScoreQty,sum(a.StoredMsgCount) as StoredMsgCount"
                Case Else
                    sSelectList = "select a.ShopID,sum(a.StoredValueAmount) as StoredValueAmount,sum(a.StoredScoreQty)  as StoredScoreQty,sum(a.StoredMsgCount) as StoredMsgCount"
            End Select
            Return sSelectList
        End Function
        Protected Overrides Function OnGetConnectSegment() As String
            Dim sConnect As String = ""
            ' Reads the alias at call time, so it is "a" only once OnGetSelectedFieldList has run.
            sConnect = " from Sales_ShopStoredValHistory " & MainTable.TableAlias

            Return sConnect
        End Function
        Protected Overrides Function OnGetWhereSegment() As String
            Dim sWhereSegment = MainTable.GetWhereSegment_SelectAll()
            ' Combines the table's select-all condition and the user's filter with AND before
            ' passing the result through ValidatedWhere.
            Return TTableBase.ValidatedWhere(MainTable.MergeWhere_And(sWhereSegment, UserFilterWhere))
        End Function
        Protected Overrides Function OnGetGroupBySegment() As String
            Select Case m_GroupByOption
                Case lbeGroupByOption.ByShop
                    Return "group by a.ShopID"
                Case lbeGroupByOption.ByShopYearMonth
                    ' Must list exactly the non-aggregated columns of the ByShopYearMonth select
                    ' list, or the statement fails.
                    Return "group by a.ShopID,a.YearID,a.MonthID"
                Case Else
                    Return "group by a.ShopID"
            End Select
        End Function
        Protected Overrides Function OnGetOrderBySegment() As String
            Select Case m_GroupByOption
                Case lbeGroupByOption.ByShop
                    Return "order by a.ShopID"
                Case lbeGroupByOption.ByShopYearMonth
                    ' Sorts on the same keys used for grouping, so a shop's months come out
                    ' together.
                    Return "order by a.ShopID,a.YearID,a.MonthID"
                Case Else
                    Return "order by a.ShopID"
            End Select
        End Function

    End Class
    ''' <summary>
    ''' Holds the layout used to shape grouped totals for export; its six field names match the
    ''' column aliases produced by the enquiry.
    ''' </summary>
    Public Class CShopTotalFormatTbl
        Inherits TVIPCardTable
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            ' Passes an empty string as the second base argument.
            MyBase.New(oApp, "")
            TableText = "格式化表格使用"

            Dim theField As TField
            With Fields
                theField = .AddTextField("ShopID", "店铺", 35)
                theField = .AddNumericField("YearID", "年份", MyNumericDataType.Integer, 0, 0)
                theField = .AddNumericField("MonthID", "月份", MyNumericDataType.Integer, 0, 0)
                theField = .AddNumericField("StoredValueAmount", "充值金额", MyNumericDataType.Money, 0, 0)
                theField = .AddNumericField("StoredScoreQty", "充积分数量", MyNumericDataType.Integer, 0, 0)
                theField = .AddNumericField("StoredMsgCount", "充短信数量", MyNumericDataType.Integer, 0, 0)

            End With
        End Sub

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            ' Returns Nothing, so this table never creates records through this path.
            Return Nothing
        End Function

        Public Overrides Function NewTable() As TTableBase
            ' Builds a fresh table that shares the same application object.
            Return New CShopTotalFormatTbl(Me.App)
        End Function
    End Class
    Public Class TStoreCoreData
        ''' <summary>
        ''' The amounts and score quantities are stored as Single, while the consumption count is an
        ''' Integer.
        ''' </summary>
        Public StoredValueAmount As Single = 0, StoredScoreQty As Single = 0, StoredSysScoreQty As Single = 0 ' 储值金额  积分， 系统积分  属于可用额度
        Public AccTotalAmount As Single = 0, AccTotalScoreQty As Single = 0, AccTotalSysScoreQty As Single = 0    '累计储值 累计积分 累计系统积分
        Public ConsumedCount As Integer = 0 '累计消费次数
        Public ConsumedAmount As Single = 0 '累计消费金额
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Resets all eight totals to zero so the instance can be reused.
        ''' </summary>
        Public Sub EmptyValues()
            StoredValueAmount = 0 : StoredScoreQty = 0 : StoredSysScoreQty = 0
            AccTotalAmount = 0 : AccTotalScoreQty = 0 : AccTotalSysScoreQty = 0 '累计储值 累计积分 累计系统积分
            ConsumedCount = 0 : ConsumedAmount = 0
        End Sub
        ''' <summary>
        ''' Adds columns named after this class's fields to the given table, plus LastConsumedDate,
        ''' which has no matching field here.
        ''' </summary>
        Public Shared Sub AddFieldsToTable(ByVal oTable As TTableBase)
            Dim theField As TField
            With oTable.Fields

                ' The system score column is added but not shown in the grid.
                theField = .AddNumericField("StoredValueAmount", "可用储值", MyNumericDataType.Money, 0, 0) : theField = .AddNumericField("StoredScoreQty", "可用积分", MyNumericDataType.Integer, 0, 0) : theField.TextFormat = "0" : theField = .AddNumericField("StoredSysScoreQty", "可用系统积分", MyNumericDataType.Integer, 0, 0) : theField.ShowInGrid = False

                theField = .AddNumericField("ConsumedAmount", "累计消费", MyNumericDataType.Money, 0, 0) : theField = .AddNumericField("ConsumedCount", "消费次数", MyNumericDataType.Integer, 0, 0) : theField.TextFormat = "0"
                theField = .AddDateTimeField("LastConsumedDate", "最后消费时间", False) : theField.TextFormat = "yyyy-MM-dd HH:mm"

                theField = .AddNumericField("AccTotalAmount", "累积储值", MyNumericDataType.Money, 0, 0) : theField.ShowInGrid = False
                theField = .AddNumericField("AccTotalScoreQty", "累积积分", MyNumericDataType.Integer, 0, 0) : theField.ShowInGrid = True : theField.TextFormat = "0"
                ' Both hidden and excluded from the grid, unlike AccTotalScoreQty, which is shown.
                theField = .AddNumericField("AccTotalSysScoreQty", "累积系统积分", MyNumericDataType.Integer, 0, 0) : theField.Hidden = True : theField.ShowInGrid = False


            End With
        End Sub
    End Class

End Namespace
