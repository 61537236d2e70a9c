' Holds the history rows for workers in the Human_EmployeeStoredValHistory table, with a nested
' record class that keeps one row as typed fields. The table constructor registers each column's
' type, caption, key flags and combo choices. The record's SyncWithFields copies values by name
' between its public fields and those registered Fields, in either direction. OnNewRecord makes
' Rows hold the nested record type, which GetSubRowsInExist relies on when it assigns each row.
' LoadByOrderID reloads for one order by swapping the user filter, and PutToRecycle marks a row
' deleted with an UPDATE instead of removing it.
Option Strict Off
Option Explicit On
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities


Namespace HumanResources
    '//----------------------------------------------------------------------
    '// 功能: Stored 资料表(TABLE)

    Public Class CWorkerStoredValHistoryTblEx
        Inherits TVIPCardTable
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            ' The base constructor binds this table object to the Human_EmployeeStoredValHistory
            ' database table; later code builds SQL from TableName and FdPrefix.
            MyBase.New(oApp, "Human_EmployeeStoredValHistory")
            TableText = "储值，储积分记录表"
            With Fields
                Dim fd As TField
                ' StoredID here and OrderID below both set IsPrimaryKey, so the row key is the
                ' pair rather than either column alone.
                fd = .AddNumericField("StoredID", "StoredID", MyNumericDataType.TinyIntUnsigned)
                fd.IsPrimaryKey = True
                fd.ShowInGrid = False
                fd = .AddNumericField("WorkerID", "WorkerID", MyNumericDataType.TinyIntUnsigned)
                fd.IsAllowNull = False
                fd.ShowInGrid = False
                fd.MinLtd.Value = 1
                fd = .AddNumericField("OrderID", "OrderID", MyNumericDataType.DoubleUnsigned)
                fd.ShowInGrid = False
                fd.IsPrimaryKey = True
                fd.MinLtd.Value = 1
                fd = .AddNumericField("ShopID", "店面", MyNumericDataType.TinyIntUnsigned)
                fd.IsAllowNull = False
                fd = .AddDateTimeField("StoredDate", "发生日期")
                fd.TextFormat = "yyyy-MM-dd HH:mm"
                fd = .AddNumericField("YearID", "年份", MyNumericDataType.TinyIntUnsigned)
                fd.ShowInGrid = False
                fd = .AddNumericField("MonthID", "月份", MyNumericDataType.Byte)
                fd.ShowInGrid = False
                fd = .AddNumericField("MentionMoney", "提成金额")
                fd.ShowInGrid = False
                fd = .AddNumericField("ReasonID", "原因", MyNumericDataType.Byte)
                fd = .AddNumericField("LineAmountDiscount", "业绩")
                fd = .AddNumericField("ProductID", "消费项目", MyNumericDataType.TinyIntUnsigned)
                fd = .AddNumericField("CashMentionType", "提成值类型", MyNumericDataType.Byte)
                ' The stored value 0 displays as "%" and 1 as "元", so CashMentionValue is read as
                ' a percentage or as an amount depending on this column.
                fd.ComboBoxFillItems.Add(0, "%")
                fd.ComboBoxFillItems.Add(1, "元")
                fd = .AddNumericField("CashMentionValue", "提成值")
                fd = .AddNumericField("PointedMentionMoney", "指定提成金额")
                fd = .AddNumericField("NonPointedMentionMoney", "非指定提成金额")
                fd = .AddTextField("MentionNote", "提成备注", 35)
                fd = .AddNumericField("SalesWorkerPointed", "是否指定", MyNumericDataType.Byte)
                ' The stored byte 0 displays as "否" (no) and 1 as "是" (yes).
                fd.ComboBoxFillItems.Add(0, "否")
                fd.ComboBoxFillItems.Add(1, "是")
                fd.ShowInGrid = False
            End With


        End Sub
        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function
        Protected Overrides Function OnNewRecord() As TRecordBase
            ' Factory for new rows, so every record the table creates is a
            ' CWorkerStoredValHistoryRecordEx; GetSubRowsInExist and SyncWithFields depend on
            ' this.
            Return New CWorkerStoredValHistoryRecordEx(Me)
        End Function
        Public Overrides Function NewTable() As TTableBase
            ' Returns a fresh, empty table on the same application object, not a copy of this
            ' one's rows.
            Return New CWorkerStoredValHistoryTblEx(App)
        End Function

        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            Return MyBase.OnGetWhereSegment_SelectAll()
        End Function

        Public Sub LoadByOrderID(ByVal nOrderID As Long)
            ' Saves the caller's filter so it can be restored after the one-off load.
            Dim str As String = UserFilterWhere
            ' Replaces the filter rather than adding to it, so any other user filter is ignored
            ' during this load; for nOrderID = 1024 the filter becomes FdPrefix & "OrderID=1024".
            UserFilterWhere = FdPrefix & "OrderID" & "=" & nOrderID
            LoadFromTable()
            UserFilterWhere = str
        End Sub


        Public Function GetSubRowsInExist(ByVal nProductID As Integer) As List(Of CWorkerStoredValHistoryRecordEx)
            Dim es As New List(Of CWorkerStoredValHistoryRecordEx)
            Dim rw As CWorkerStoredValHistoryRecordEx
            ' Walks the rows already loaded in memory, from index 0 through Rows.UBound, and runs
            ' no query. An empty result list means no loaded row has that ProductID.
            For i As Integer = 0 To Rows.UBound
                ' With Option Strict Off this is an implicit cast, which works because OnNewRecord
                ' creates every row as this record type.
                rw = Rows(i)
                If rw.ProductID = nProductID Then
                    es.Add(rw)
                End If
            Next
            Return es
        End Function
#Region " Primary Record "
        Public Class CWorkerStoredValHistoryRecordEx

            Inherits TVIPCardRecord
            Public StoredID As Integer   'StoredID
            Public WorkerID As Integer   'WorkerID
            Public OrderID As Long   'OrderID
            Public ShopID As Integer   '店面
            Public StoredDate As Date   '发生日期
            Public YearID As Integer   '年份
            Public MonthID As Byte   '月份
            Public MentionMoney As Single   '提成金额
            Public ReasonID As Byte   '原因
            Public LineAmountDiscount As Single   '业绩
            Public ProductID As Integer   '消费项目
            Public CashMentionType As lbeMentionValueType   '提成值类型
            Public CashMentionValue As Single   '提成值
            Public PointedMentionMoney As Single   '指定提成金额
            Public NonPointedMentionMoney As Single   '非指定提成金额
            Public MentionNote As String '提成备注
            Public SalesWorkerPointed As Byte '是否指定
            ''' <summary>
            ''' Every field starts at zero, empty or its default so that a new record has known
            ''' values before SyncWithFields or user input fills it.
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)

                StoredID = 0   'StoredID
                WorkerID = 0   'WorkerID
                OrderID = 0 'OrderID
                ShopID = 0   '店面
                ' Uses the library's zero date instead of Nothing, so StoredDate always holds a
                ' value of the library's own date type.
                StoredDate = CFormat.ZeroDate()   '发生日期
                YearID = 0   '年份
                MonthID = 0   '月份
                MentionMoney = 0   '提成金额
                ReasonID = 0   '原因
                LineAmountDiscount = 0   '业绩
                ProductID = 0    '消费项目
                ' New records default to the percentage type, matching combo value 0 in the table.
                CashMentionType = lbeMentionValueType.ByPercent  '提成值类型
                CashMentionValue = 0   '提成值
                PointedMentionMoney = 0   '指定提成金额
                NonPointedMentionMoney = 0   '非指定提成金额
                MentionNote = ""
                SalesWorkerPointed = 0 '是否指定
            End Sub
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                ' The base class syncs its own columns first; this override then handles only the
                ' columns added in this table's constructor.
                MyBase.SyncWithFields(bRecordToField)
                '    分别就可读取的群组列出属性(Field)

                With Table.Fields
                    ' True pushes record fields into Table.Fields, for example before saving;
                    ' False pulls the Fields back into the record. Each name must match one
                    ' registered in the constructor, and a new column needs a line in both
                    ' branches.
                    If bRecordToField Then
                        .Item("StoredID").Value = StoredID
                        .Item("WorkerID").Value = WorkerID
                        .Item("OrderID").Value = OrderID
                        .Item("ShopID").Value = ShopID
                        .Item("StoredDate").Value = StoredDate
                        .Item("YearID").Value = YearID
                        .Item("MonthID").Value = MonthID
                        .Item("MentionMoney").Value = MentionMoney
                        .Item("ReasonID").Value = ReasonID
                        .Item("LineAmountDiscount").Value = LineAmountDiscount
                        .Item("ProductID").Value = ProductID
                        .Item("CashMentionType").Value = CashMentionType
                        .Item("CashMentionValue").Value = CashMentionValue
                        .Item("PointedMentionMoney").Value = PointedMentionMoney
                        .Item("NonPointedMentionMoney").Value = NonPointedMentionMoney
                        .Item("MentionNote").Value = MentionNote
                        .Item("SalesWorkerPointed").Value = SalesWorkerPointed
                    Else
                        StoredID = .Item("StoredID").Value
                        WorkerID = .Item("WorkerID").Value
                        OrderID = .Item("OrderID").Value
                        ShopID = .Item("ShopID").Value
                        StoredDate = .Item("StoredDate").Value
                        YearID = .Item("YearID").Value
                        MonthID = .Item("MonthID").Value
                        MentionMoney = .Item("MentionMoney").Value
                        ReasonID = .Item("ReasonID").Value
                        LineAmountDiscount = .Item("LineAmountDiscount").Value
                        ProductID = .Item("ProductID").Value
                        ' The field value is converted to Byte and then, under Option Strict Off,
                        ' implicitly to the enum, so a stored 1 becomes the enum member whose
                        ' value is 1.
                        CashMentionType = CByte(.Item("CashMentionType").Value)
                        CashMentionValue = .Item("CashMentionValue").Value
                        PointedMentionMoney = .Item("PointedMentionMoney").Value
                        NonPointedMentionMoney = .Item("NonPointedMentionMoney").Value
                        MentionNote = .Item("MentionNote").Value
                        SalesWorkerPointed = .Item("SalesWorkerPointed").Value
                    End If
                End With
            End Sub
            Public Overrides Function PutToRecycle() As Boolean
                ' SetValuesToFields runs before CanDelete and GetWhereSegment, so any field state
                ' it sets is in place when both are evaluated.
                SetValuesToFields()
                If CanDelete() Then
                    Dim str As String
                    With Table
                        ' A soft delete: the row stays in the table with DeleteFlag=1 and
                        ' Modify_Date set to the current time as text, limited to this record by
                        ' the where segment from its key fields.
                        str = .DB.UpdateHead() & " " & .TableName & " set DeleteFlag=1,Modify_Date=" & DB.AddC(CStr(Now)) & TTableBase.ValidatedWhere(.GetWhereSegment(""))
                        .DB.ExecSql(str)
                        ' Returns True only when the DB object reports no errors after the UPDATE;
                        ' it does not check how many rows were affected.
                        PutToRecycle = .DB.Errors.Count() < 1
                    End With
                Else
                    ' When CanDelete refuses, no SQL is sent.
                    Return False
                End If
            End Function
        End Class
#End Region

    End Class
End Namespace
