' Holds one row per configured column of a parent configuration-table record, stored in
' "Sys_TableField". The constructor registers each column with its caption and combo-box choices.
' The nested record class copies its public fields to and from those column objects by name in
' SyncWithFields, so a name changed in one place must be changed in the other. Queries and deletes
' are limited to the parent record's TableID, and rows are ordered by FieldPosition. A new row
' gets a FieldID one above the current maximum, and the row's database column name is "Field"
' followed by that FieldID.
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnDBConvert
Imports lbDataAccessHelper.lbnDBConvert.DataTypes
Imports lbDataAccessHelper.lbnUtilities

Namespace Sys

''' <summary>
''' Detail table whose rows belong to a single parent configuration-table record, which is given
''' once at construction.
''' </summary>
Public Class CSysFieldTbl
    Inherits TDetailTblForShopOwner

    ''' <summary>
    ''' Returns the parent record passed to the constructor; the record TableID getter, the where
    ''' clause and the delete SQL all read its TableID.
    ''' </summary>
    Public ReadOnly Property SysTableRecord() As CSysTableTbl.CSysTableRecord
        Get
            Return m_ParentRecord
        End Get
    End Property

    ''' <summary>
    ''' The base receives the physical table name and the parent record; every column used by
    ''' CSysFieldRecord.SyncWithFields must be added here under the same name.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oSysTableRecord As CSysTableTbl.CSysTableRecord)
        '过虑一个配置表记录的字段表记录
        MyBase.New(oApp, "Sys_TableField", oSysTableRecord)

        With Fields
            Dim Field_TableID As TField
            Dim Field_FieldID As TField
            Dim Field_FieldType As TField
            Dim Field_TextBoxText As TField
            Dim Field_Editor_Type As TField
            Dim Field_Value_List As TField
            Dim Field_Edit_Length As TField
            Dim Field_Decimal_Point As TField
            Dim Field_Allow_Repeat As TField
            Dim Field_Allow_Null As TField
            Dim Field_Show_In_Grid As TField
            Dim Field_Is_Search_Field As TField
            Dim Field_EditorWidthMode As TField
            Dim Field_EditorWidth As TField
            Dim Field_EditorHeightMode As TField
            Dim Field_EditorHeight As TField

            ' TableID is hidden because each row's value comes from the parent record rather than
            ' from user input.
            Field_TableID = .AddNumericField("TableID", "TableID", lbnDataAccess.MyNumericDataType.tInteger)
            Field_TableID.IsPrimaryKey = True
            Field_TableID.Hidden = True

            Field_FieldID = .AddNumericField("FieldID", "FieldID", lbnDataAccess.MyNumericDataType.tInteger)
            Field_FieldID.IsPrimaryKey = True
            Field_FieldID.ShowInGrid = False

            Field_FieldType = .AddNumericField("FieldType", "数据类型", lbnDataAccess.MyNumericDataType.tByte)
            Field_FieldType.IsPrimaryKey = True
            ' The choices are keyed by MyDataTEnum values cast to Integer, while the column is
            ' stored as a byte; SyncWithFields reads it back with CByte.
            Field_FieldType.ComboBoxFillItems.Add(CInt(MyDataTEnum.Real), "数字")
            Field_FieldType.ComboBoxFillItems.Add(CInt(MyDataTEnum.DateTime), "日期")
            Field_FieldType.ComboBoxFillItems.Add(CInt(MyDataTEnum.tString), "字符")
            Field_FieldType.ComboBoxFillItems.Add(CInt(MyDataTEnum.Image), "图片")

            Field_TextBoxText = .AddTextField("FieldText", "字段名称 ", 100)
            Field_TextBoxText = .AddNumericField("FieldPosition", "FieldPosition", lbnDataAccess.MyNumericDataType.tInteger)
            Field_TextBoxText.ShowInGrid = False

            ' The keys are lbeEditorType values; the record's EditorType defaults to TextBox, so
            ' that is the choice a new row shows.
            Field_Editor_Type = .AddNumericField("EditorType", "编辑器", lbnDataAccess.MyNumericDataType.tByte)
            Field_Editor_Type.ComboBoxFillItems.Add(CInt(lbnDataAccess.lbeEditorType.TextBox), "文本框")
            ''比现行少“标记区”
            Field_Editor_Type.ComboBoxFillItems.Add(CInt(lbnDataAccess.lbeEditorType.CheckBox), "选择框")
            Field_Editor_Type.ComboBoxFillItems.Add(CInt(lbnDataAccess.lbeEditorType.ComboBox), "下拉选择框")
            Field_Editor_Type.ComboBoxFillItems.Add(CInt(lbnDataAccess.lbeEditorType.DateTimePicker), "日期时间控件")
            ''为了《现场染色信息表》要加下面这种编辑器类型
            Field_Editor_Type.ComboBoxFillItems.Add(CInt(lbnDataAccess.lbeEditorType.Label), "标签控件")
            Field_Editor_Type.ComboBoxFillItems.Add(CInt(lbnDataAccess.lbeEditorType.ListBox), "多选列表框")
            ''为了费用分析那个显示花费的金额,需要有微调数字框
            Field_Editor_Type.ComboBoxFillItems.Add(CInt(lbnDataAccess.lbeEditorType.NumericUpDown), "微调数字框")
            ''为了颜色表和图片表加的
            Field_Editor_Type.ComboBoxFillItems.Add(CInt(lbnDataAccess.lbeEditorType.ImageControl), "图片控件")

            ' ValueList holds the user's choice lines separated by CR LF; GetComboBoxFillItems
            ' turns them into numbered items.
            Field_Value_List = .AddTextField("ValueList", "选择项", 0)
            Field_Value_List.ShowInGrid = False

            Field_Edit_Length = .AddNumericField("DataLength", "数据长度", lbnDataAccess.MyNumericDataType.tInteger, 0, 0)
            Field_Decimal_Point = .AddNumericField("DecimalPoint", "小数点", lbnDataAccess.MyNumericDataType.tSmallInt, 0, 0)
            Field_Decimal_Point.ShowInGrid = False

            Field_Allow_Repeat = .AddNumericField("CanRepeated", "是否允许重复", lbnDataAccess.MyNumericDataType.tByte)
            ' The 0/1 yes-no choices match the Byte fields on the record, which default to 1 for
            ' CanRepeated, AllowNull and ShowInGrid.
            Field_Allow_Repeat.ComboBoxFillItems.Add(0, "否")
            Field_Allow_Repeat.ComboBoxFillItems.Add(1, "是")

            Field_Allow_Null = .AddNumericField("AllowNull", "是否允许为空", lbnDataAccess.MyNumericDataType.tByte)
            Field_Allow_Null.ComboBoxFillItems.Add(0, "否")
            Field_Allow_Null.ComboBoxFillItems.Add(1, "是")

            Field_Show_In_Grid = .AddNumericField("ShowInGrid", "显示在表格中", lbnDataAccess.MyNumericDataType.tByte)
            Field_Show_In_Grid.ComboBoxFillItems.Add(0, "否")
            Field_Show_In_Grid.ComboBoxFillItems.Add(1, "是")

            '加【是否搜索字段】字段,以便明确规定有哪几个搜索字段
            Field_Is_Search_Field = .AddNumericField("IsSearchField", "是否搜索字段", lbnDataAccess.MyNumericDataType.tByte)
            Field_Is_Search_Field.ComboBoxFillItems.Add(0, "否")
            Field_Is_Search_Field.ComboBoxFillItems.Add(1, "是")

            ''编辑器大小的规定
            Field_EditorWidthMode = .AddNumericField("EditorWidthMode", "编辑器宽度模式", lbnDataAccess.MyNumericDataType.tByte)
            Field_EditorWidthMode.ShowInGrid = False
            Field_EditorWidthMode.ComboBoxFillItems.Add(CInt(lbeEditorWidthMode.自定义宽度), "自定义宽度")
            Field_EditorWidthMode.ComboBoxFillItems.Add(CInt(lbeEditorWidthMode.一倍列宽), "一倍列宽")
            Field_EditorWidthMode.ComboBoxFillItems.Add(CInt(lbeEditorWidthMode.二倍列宽), "二倍列宽")
            Field_EditorWidthMode.ComboBoxFillItems.Add(CInt(lbeEditorWidthMode.三倍列宽), "三倍列宽")
            Field_EditorWidthMode.ComboBoxFillItems.Add(CInt(lbeEditorWidthMode.四倍列宽), "四倍列宽")
            Field_EditorWidth = .AddNumericField("EditorWidth", " 编辑器宽度", lbnDataAccess.MyNumericDataType.tSmallInt)
            Field_EditorWidth.ShowInGrid = False
            Field_EditorHeightMode = .AddNumericField("EditorHeightMode", "编辑器高度模式", lbnDataAccess.MyNumericDataType.tByte)
            Field_EditorHeightMode.ComboBoxFillItems.Add(CInt(lbeEditorHeightMode.自定义高度), "自定义高度")
            Field_EditorHeightMode.ComboBoxFillItems.Add(CInt(lbeEditorHeightMode.一倍行高), "一倍行高")
            Field_EditorHeightMode.ComboBoxFillItems.Add(CInt(lbeEditorHeightMode.二倍行高), "二倍行高")
            Field_EditorHeightMode.ComboBoxFillItems.Add(CInt(lbeEditorHeightMode.三倍行高), "三倍行高")
            Field_EditorHeightMode.ComboBoxFillItems.Add(CInt(lbeEditorHeightMode.四倍行高), "四倍行高")
            Field_EditorHeightMode.ComboBoxFillItems.Add(CInt(lbeEditorHeightMode.五倍行高), "五倍行高")
            Field_EditorHeightMode.ShowInGrid = False
            Field_EditorHeight = .AddNumericField("EditorHeight", "编辑器高度", lbnDataAccess.MyNumericDataType.tSmallInt)
            Field_EditorHeight.ShowInGrid = False
        End With
    End Sub

    Public Overrides Sub SetLineNumbers()
        Dim i As Integer
        Dim oSysFieldRecord As CSysFieldRecord
        ' Renumbers FieldPosition as 1 to n in row order, so three rows become 1, 2 and 3. FieldID
        ' is left unchanged.
        For i = 0 To Rows.UBound
            ' The implicit cast holds because OnNewRecord creates every row as a CSysFieldRecord.
            oSysFieldRecord = Rows(i)
            ' FieldName is built from FieldID, so keeping FieldID keeps the column name each row
            ' maps to.
            oSysFieldRecord.FieldPosition = i + 1
        Next
    End Sub

    ''' <summary>
    ''' The body is empty, so the function returns the Boolean default, False.
    ''' </summary>
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    ''' <summary>
    ''' Creating CSysFieldRecord here is what lets SetLineNumbers and the record's Table property
    ''' treat rows and table as these concrete types.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As lbnDataAccess.TRecordBase
        Return New CSysFieldRecord(Me)
    End Function


    ''' <summary>
    ''' The new table is bound to the same parent record, so it has the same TableID filter and
    ''' delete scope.
    ''' </summary>
    Public Overrides Function NewTable() As lbnDataAccess.TTableBase
        Return New CSysFieldTbl(App, SysTableRecord)
    End Function

    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        ' The delete covers only the current RegisterID and the parent's TableID. For TableID 5
        ' the statement ends with "where RegisterID=<id> and  TableID=5", and DeleteHead from the
        ' DB object supplies the start of the statement.
        Return oApp.DB.DeleteHead() & " " & TableName & " where RegisterID=" & RegisterID & " and  TableID=" & SysTableRecord.TableID
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sCriteria As String

        ' For parent TableID 7 this gives "TableID=7", which is joined with AND to whatever
        ' criteria the base class returns.
        sCriteria = "TableID=" & SysTableRecord.TableID
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sCriteria)
    End Function

    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        ' The column list and alias are ignored, so rows always load in FieldPosition order, the
        ' numbering that SetLineNumbers writes.
        Return "FieldPosition"
    End Function

    Class CSysFieldRecord
        Inherits TDetailRecordForShopOwner

        ''' <summary>
        ''' Narrows the base table reference to CSysFieldTbl so the record can reach SysTableRecord
        ''' and GetMaxID.
        ''' </summary>
        Public ReadOnly Property Table() As CSysFieldTbl
            Get
                Return MyBase.Table
            End Get
        End Property

        Private m_TableID As Integer = 0
        ''' <summary>
        ''' While the table has a parent record, the getter returns the parent's TableID and the
        ''' setter discards the value, so a TableID read back from the database cannot override it;
        ''' m_TableID is used only when there is no parent.
        ''' </summary>
        Public Property TableID() As Integer
            Get
                If Table.SysTableRecord IsNot Nothing Then
                    Return Table.SysTableRecord.TableID
                End If
                Return m_TableID
            End Get
            Set(ByVal Value As Integer)
                If Table.SysTableRecord IsNot Nothing Then
                    Return
                End If
                m_TableID = Value
            End Set
        End Property

        Public FieldID As Integer = 0
        Public FieldType As MyDataTEnum = MyDataTEnum.tString
        ''' <summary>
        ''' Derives the broad category, such as numeric or text, from FieldType through TMyDataType.
        ''' </summary>
        Public Function DataCategory() As MyDataCategory
            Return TMyDataType.GetDataCategory(FieldType)
        End Function
        Public ReadOnly Property FieldName() As String
            ''这个FieldName是数据库字段名称.与FieldText不同.
            ''FieldText是可以用汉字的.FieldID是不用汉字,且有一定规则的.
            Get
                ' A row with FieldID 3 maps to the database column "Field3".
                Return "Field" & FieldID
            End Get
        End Property

        Public FieldText As String = ""
        Public FieldPosition As Integer = 0
        Public ShowInGrid As Byte = 1
        Public EditorType As lbeEditorType = lbeEditorType.TextBox
        Public ValueList As String = ""
        Public DataLength As Integer = 10
        Public DecimalPoint As Short = 0
        Public CanRepeated As Byte = 1
        Public AllowNull As Byte = 1

        Public EditorWidthMode As lbeEditorWidthMode = lbeEditorWidthMode.一倍列宽
        Public EditorWidth As Short = 0
        Public EditorHeightMode As lbeEditorHeightMode = lbeEditorHeightMode.一倍行高
        Public EditorHeight As Short = 0

        '加【是否搜索字段】字段,以便明确规定有哪几个搜索字段
        Public IsSearchField As Enums.lbeYesNo = Enums.lbeYesNo.否

        Public Sub New(ByVal oTable As lbnDataAccess.TTableBase)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' The base runs first. True pushes record values into the table's column objects, and
        ''' False pulls them back. Enum-typed members are read with CByte, so their stored values
        ''' must fit in the 0 to 255 range.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            With Table.Fields
                If bRecordToField Then
                    .Item("TableID").Value = TableID
                    .Item("FieldID").Value = FieldID
                    .Item("FieldType").Value = FieldType
                    .Item("FieldText").Value = FieldText
                    .Item("FieldPosition").Value = FieldPosition
                    .Item("ShowInGrid").Value = ShowInGrid
                    .Item("EditorType").Value = EditorType
                    .Item("ValueList").Value = ValueList
                    .Item("DataLength").Value = DataLength
                    .Item("DecimalPoint").Value = DecimalPoint
                    .Item("CanRepeated").Value = CanRepeated
                    .Item("AllowNull").Value = AllowNull
                    .Item("EditorWidthMode").Value = EditorWidthMode
                    .Item("EditorWidth").Value = EditorWidth
                    .Item("EditorHeightMode").Value = EditorHeightMode
                    .Item("EditorHeight").Value = EditorHeight
                    .Item("IsSearchField").Value = IsSearchField
                Else
                    ' Assigning TableID here has no effect when the table has a parent record; see
                    ' the TableID setter.
                    TableID = CType(.Item("TableID").Value, Integer)
                    FieldID = CType(.Item("FieldID").Value, Integer)
                    FieldType = CByte(.Item("FieldType").Value)
                    FieldText = CType(.Item("FieldText").Value, String)
                    FieldPosition = CType(.Item("FieldPosition").Value, Integer)
                    ShowInGrid = CByte(.Item("ShowInGrid").Value)
                    EditorType = CByte(.Item("EditorType").Value)
                    ValueList = CType(.Item("ValueList").Value, String)
                    DataLength = CInt(.Item("DataLength").Value)
                    DecimalPoint = CShort(.Item("DecimalPoint").Value)
                    CanRepeated = CByte(.Item("CanRepeated").Value)
                    AllowNull = CByte(.Item("AllowNull").Value)
                    EditorWidthMode = CByte(.Item("EditorWidthMode").Value)
                    EditorWidth = CShort(.Item("EditorWidth").Value)
                    EditorHeightMode = CByte(.Item("EditorHeightMode").Value)
                    EditorHeight = CShort(.Item("EditorHeight").Value)

                    IsSearchField = CByte(.Item("IsSearchField").Value)
                End If
            End With
        End Sub

        ''' <summary>
        ''' A FieldID below 1 counts as unset, so an existing positive FieldID is kept.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()

            If FieldID < 1 Then
                ' If the largest FieldID so far is 4, the new row gets FieldID 5.
                FieldID = Table.GetMaxID("FieldID") + 1
            End If

            ' FieldPosition copies FieldID even when FieldID was preset, so a new row with FieldID
            ' 5 is placed at position 5 until SetLineNumbers renumbers the rows.
            FieldPosition = FieldID
        End Sub

        ''' <summary>
        ''' No values are generated on modify beyond what the base class does.
        ''' </summary>
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

        '编辑器是TComboBox，FillItems用这个函数生成
        '1.其它地方用到列表框也可以用这个函数生成列表项(Key Value List)
        '2.ValueList的值是由程序员在配置表时，用户输入的一串有回车换行的文本
        '此类型的编辑器里的内容每行放一个选择项,一共有多行
        Public Function GetComboBoxFillItems() As TIntKeyValueList
            Dim aszList() As String
            Dim szList, szOneItemText As String
            Dim i As Integer
            Dim oIntKeyValueList As TIntKeyValueList

            ' An empty ValueList returns Nothing rather than an empty list, so callers must check
            ' for Nothing.
            If Len(Me.ValueList) > 0 Then
                Erase aszList
                szList = Me.ValueList
                ' The text is split only on CR LF, so lines separated by a bare LF stay together
                ' as one item.
                aszList = Split(szList, vbCrLf)
                oIntKeyValueList = New TIntKeyValueList(TIntKeyValueList.SortByMode.tIntKey, False)
                szOneItemText = ""
                With oIntKeyValueList
                    For i = 0 To aszList.GetUpperBound(0)
                        szOneItemText = Trim(aszList(i))
                        ' Keys are the 1-based line numbers, and blank lines are skipped but still
                        ' use up a number. For "A", "", "B" the items are 1 A and 3 B.
                        If Len(szOneItemText) > 0 Then
                            .Add(i + 1, szOneItemText)
                        End If
                    Next
                End With
                Return oIntKeyValueList
            Else
                Return Nothing
            End If
        End Function
    End Class

    ''' <summary>
    ''' Builds the list of data categories keyed by MyDataCategory values, in integer key order.
    ''' These keys come from a different enum than the MyDataTEnum keys the constructor gives the
    ''' FieldType column.
    ''' </summary>
    Public Function FieldTypeComboBoxFillItems() As TIntKeyValueList

        Dim oFillItems As TIntKeyValueList
        oFillItems = New TIntKeyValueList(TIntKeyValueList.SortByMode.tIntKey, False)

        Dim szOneItemText As String = ""

        With oFillItems
            .Add(MyDataCategory.tString, "文本")
            .Add(MyDataCategory.tNumeric, "数字")
            .Add(MyDataCategory.tDateTime, "日期")
            ' tEnumBound is offered as a fourth category, alongside text, number and date.
            .Add(MyDataCategory.tEnumBound, "选择项")
        End With

        Return oFillItems
    End Function
End Class

End Namespace
