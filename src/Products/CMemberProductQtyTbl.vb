' Keeps per-member product consumption in the Prod_MemberProductQty table, keyed by member and
' product, with a running total and a current balance. The constructor registers the columns, and
' OnNewRecord supplies CMemberProductQtyRecord objects that copy values to and from those columns
' in SyncWithFields. GetSelectAllSql lists rows joined to Prod_Product under the table alias "a".
' EmptyCurrentQty clears that alias and updates the bare table, and the two methods share
' TableAlias as state. AddConsumedQty updates one row at a time in the same way as the gift
' table's record.
Imports System
Imports System.Data.SqlClient

Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities


Imports VIPCardLibrary.Bases

Namespace Products
    Public Class CMemberProductQtyTbl
        Inherits TWithShopMainTbl

        Public Sub New(oApp As TCommonApplicationLib, bComboBoxFillItems As Boolean)
            MyBase.New(oApp, "Prod_MemberProductQty", bComboBoxFillItems)
            '=======================================================================================
            With Fields
                '----------------------------------
                With .AddNumericField("MemberID", "MemberID", MyNumericDataType.ndIsLong, 0, 0)
                    ' MemberID and ProductID make up the composite key, and both columns are
                    ' hidden in the grid.
                    .isPrimaryKey = True
                    .ShowInGrid = False
                End With
                With .AddNumericField("ProductID", "ProductID", MyNumericDataType.ndIsLong, 0, 0)
                    .isPrimaryKey = True
                    .ShowInGrid = False
                End With
                ' ProductCode and ProductName are shown in the grid while the numeric keys stay
                ' hidden.
                With .AddTextField("ProductCode", "产品代码", 50)
                    .FieldCategory = lbeFieldCategory.Item_Com
                    .ShowInGrid = True
                End With
                With .AddTextField("ProductName", "产品名称", 50)
                    .FieldCategory = lbeFieldCategory.Item_Com
                    .ShowInGrid = True
                End With

                ' Both counters hold float values that start at 0.
                .AddNumericField("TotalQty", "总消费数量", MyNumericDataType.ndIsfloat, 0, 0)
                .AddNumericField("CurrentQty", "当前消费数量", MyNumericDataType.ndIsfloat, 0, 0)
                '----------------------------------
            End With
            '=======================================================================================
            With GridOpArgs
                ' Unlike the gift table, this grid has no checkbox column.
                .InsertCheckedColumnAtFirst = False
                .EditableCheckedColumn = False
            End With
        End Sub

        ''' <summary>
        ''' The body is empty, so the function returns False.
        ''' </summary>
        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            ' The base table uses this factory to create its records.
            Return New CMemberProductQtyRecord(Me)
        End Function
        Public Overrides Function NewTable() As TTableBase
            ' The new table always fills combo box items.
            Return New CMemberProductQtyTbl(App, True)
        End Function

        ''' <summary>
        ''' The record holds one member/product row, including the product code and name that the
        ''' listing shows.
        ''' </summary>
        Public Class CMemberProductQtyRecord
            Inherits TWithShopMainRecord
            Public MemberID As Integer = 0
            Public ProductID As Integer = 0
            Public TotalQty As Single = 0
            Public CurrentQty As Single = 0
            Public ProductCode As String = ""
            Public ProductName As String = ""

            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(CType(oTable, TWithShopMainTbl))
            End Sub
            Public Overridable Function CanChangeState() As Boolean
                Return True
            End Function
            ''' <summary>
            ''' The row is loaded if present, otherwise it is created with zero counters. Example:
            ''' Total 5 and Current 5 with fQty -5 gives Total 5 and Current 0. With fQty 2 on a new
            ''' row, both counters become 2.
            ''' </summary>
            Public Function AddConsumedQty(ByVal nMemberID As Integer, ByVal nProductID As Integer, ByVal fQty As Single) As Boolean
                MemberID = nMemberID
                ProductID = nProductID
                If GetDetail() Then
                    SetModified()
                Else
                    SetAdded()
                    TotalQty = 0
                    CurrentQty = 0
                End If
                ' Only quantities of zero or more add to the lifetime total.
                If fQty >= 0 Then
                    TotalQty += fQty
                End If
                CurrentQty += fQty
                ' The outcome of the submit is the method's result.
                Return SubmitExtend(False)
            End Function
            ''' <summary>
            ''' After the base sync, all six members are copied in one direction. ProductCode and
            ''' ProductName take part as well, so they go back into the fields on every
            ''' record-to-field sync.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                Dim oFields As TFieldList = Table.Fields
                If bRecordToField Then          '从单位对象中的数据传到字段中/显示时，从数据库中读取的数据在字段中，再写到记录中显示
                    '===========================================   
                    oFields("MemberID").Value = MemberID
                    oFields("ProductID").Value = ProductID
                    oFields("TotalQty").Value = TotalQty
                    oFields("CurrentQty").Value = CurrentQty
                    oFields("ProductCode").Value = ProductCode
                    oFields("ProductName").Value = ProductName
                    '===========================================
                Else                            '从单位类对象中保存到字段中/读取数据到字段中，再写到记录中显示
                    '===========================================
                    MemberID = oFields("MemberID").Value
                    ProductID = oFields("ProductID").Value
                    TotalQty = oFields("TotalQty").Value
                    CurrentQty = oFields("CurrentQty").Value
                    ProductCode = oFields("ProductCode").Value
                    ProductName = oFields("ProductName").Value
                    '===========================================
                End If
            End Sub
            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
            End Sub
            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub
        End Class

        ''' <summary>
        ''' TableAlias stays empty after this call. The next GetSelectAllSql sets it back to "a"
        ''' before it builds anything.
        ''' </summary>
        Public Sub EmptyCurrentQty()
            Dim sSql As String
            ' The update names the table without the listing's alias "a".
            TableAlias = ""
            Dim Where As String = GetWhereSegment_SelectAll()
            ' Only CurrentQty is zeroed, on the rows matched by the select-all filter; totals
            ' remain unchanged.
            sSql = DB.UpdateHead & " " & TableName & " set CurrentQty=0 " & lbDataAccessHelper.lbnDataAccess.TTableBase.ValidatedWhere(Where)
            DB.NonQuery(sSql, CommandType.Text, Nothing)
        End Sub
        Public Overrides Function GetSelectAllSql() As String
            ' The field list is qualified with "a" so that column names do not clash with the
            ' joined product table.
            TableAlias = "a"
            Dim sFieldList As String = OnGetFieldList(Fields, TableAlias)
            ' An inner join means only rows whose RegisterID and ProductID match a row in
            ' Prod_Product are listed.
            Dim sTableList As String = Me.TableName & " a " & _
                                         " inner join Prod_Product b " & _
                                         " on a.RegisterID=b.RegisterID and a.ProductID=b.ProductID"
            ' The alias is "a" when the where segment is built, so the filter applies to this
            ' table's columns.
            TableAlias = "a"
            Dim sWhere As String = GetWhereSegment_SelectAll()
            Dim sOrderBy As String = OnGetOrderBySegment("a")
            ' The statement is the select head, the field list, the from/join clause, then the
            ' where and order-by segments, each on its own line.
            Dim sSql As String = DB.SelectHead & sFieldList & " from " & sTableList _
                                 & vbCrLf & lbDataAccessHelper.lbnDataAccess.TTableBase.ValidatedWhere(sWhere) & vbCrLf & lbDataAccessHelper.lbnDataAccess.TTableBase.ValidatedOrderBy(sOrderBy)
            Return sSql
        End Function
        Public Overrides Function EmptyTable() As Boolean
            ' Emptying is left entirely to the base table.
            Return MyBase.EmptyTable
        End Function
    End Class

End Namespace
