' Holds the commission lines of one product as a table bound to Prod_ProductMention, with a nested
' record class that copies its values to and from the table's field list. The table is built for
' one product ID. Every select, delete and recycle statement it builds is limited to that product.
' Its records read ProductID from the owning table instead of storing it. Records in two such
' tables are matched by shop, product and line number, and UpdateSalesWorkerID uses that match to
' carry worker assignments from one loaded copy to another.
Option Explicit On 

Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace Products

    '产品提成
    Public Class CProductMentionTblEx
        Inherits TVIPCardTable
        ''' <summary>
        ''' Set once in the constructor; it filters every statement the table builds and is the
        ''' ProductID every record of this table reports.
        ''' </summary>
        Private m_ProductID As Integer                             '产品编号

        ''' <summary>
        ''' One commission line. Its public fields mirror the table's columns one to one through
        ''' SyncWithFields, except ProductID, which comes from the owning table.
        ''' </summary>
        Public Class CProductMentionRecordEx
            Inherits TVIPCardRecord
            Public LineNumber As Integer                            '行号
            Public ShopID As Integer                                '店铺
            Public MentionName As String                            '提成名称
            Public MentionType As lbeValueCalcType                  '值类型
            Public MentionValue As Single                           '提成值
            Public DeductFromTotal As Byte                          '扣除当前提成后，再计算后面的提成
            Public BitArray1 As Byte
            Public BitArray2 As Byte
            Public BitArray3 As Byte
            Public MentionValue2 As Single                          '指定提成值
            Public SalesWorkerID As Integer                         '提成员工
            Public SalesWorkerPointed As Boolean                    '是否指定SalesWorkerID

            ''' <summary>
            ''' Computed, not stored: a record created by a table built for product 5 reports 5, and
            ''' a record takes the ProductID of whichever table owns it.
            ''' </summary>
            Public ReadOnly Property ProductID() As Integer
                Get
                    Return Table.ProductID
                End Get
            End Property

            ''' <summary>
            ''' Identity ignores the name, value and worker fields, so two lines with different
            ''' commissions but the same shop, product and line number count as equal; FindRecord
            ''' relies on this to pair rows between tables.
            ''' </summary>
            Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
                Dim x As CProductMentionRecordEx, y As CProductMentionRecordEx
                x = CType(obj, CProductMentionRecordEx)
                y = x

                ' Example: ShopID 3 and LineNumber 2 in tables for product 7 and for product 8 are
                ' unequal, because each ProductID is read from its own table.
                If ShopID = y.ShopID AndAlso ProductID = y.ProductID AndAlso LineNumber = y.LineNumber Then
                    Return True
                Else
                    Return False
                End If
            End Function

            ''' <summary>
            ''' A new line defaults to a percentage type, zero values, an empty name and no assigned
            ''' worker.
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
                LineNumber = 0
                ShopID = 0
                MentionName = ""
                MentionType = lbeValueCalcType.ByPercent
                MentionValue = 0
                DeductFromTotal = 0
                BitArray1 = 0
                BitArray2 = 0
                BitArray3 = 0
                MentionValue2 = 0
                SalesWorkerID = 0
                SalesWorkerPointed = False
            End Sub

            ''' <summary>
            ''' Narrows the base Table to this class so the record can reach ProductID and the typed
            ''' field list.
            ''' </summary>
            Public ReadOnly Property Table() As CProductMentionTblEx
                Get
                    Return MyBase.Table
                End Get
            End Property

            ''' <summary>
            ''' True pushes record values into the table's fields before saving; False pulls loaded
            ''' field values back into the record.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                Dim f As TFieldList
                f = Table.Fields

                If bRecordToField Then
                    f.Item("LineNumber").Value = LineNumber
                    f.Item("ShopID").Value = ShopID
                    ' ProductID is written from the table on the way out, and it is not read back
                    ' on the way in, because the record never holds it.
                    f.Item("ProductID").Value = ProductID
                    f.Item("MentionName").Value = MentionName
                    f.Item("MentionType").Value = MentionType
                    f.Item("MentionValue").Value = MentionValue
                    f.Item("DeductFromTotal").Value = DeductFromTotal
                    f.Item("BitArray1").Value = BitArray1
                    f.Item("BitArray2").Value = BitArray2
                    f.Item("BitArray3").Value = BitArray3
                    f.Item("MentionValue2").Value = MentionValue2
                    f.Item("SalesWorkerID").Value = SalesWorkerID
                    f.Item("SalesWorkerPointed").Value = SalesWorkerPointed
                Else
                    LineNumber = f.Item("LineNumber").Value
                    ShopID = f.Item("ShopID").Value
                    MentionName = f.Item("MentionName").Value
                    MentionType = f.Item("MentionType").Value
                    MentionValue = f.Item("MentionValue").Value
                    DeductFromTotal = f.Item("DeductFromTotal").Value
                    BitArray1 = f.Item("BitArray1").Value
                    BitArray2 = f.Item("BitArray2").Value
                    BitArray3 = f.Item("BitArray3").Value
                    MentionValue2 = f.Item("MentionValue2").Value
                    SalesWorkerID = f.Item("SalesWorkerID").Value
                    SalesWorkerPointed = f.Item("SalesWorkerPointed").Value
                End If
                f = Nothing
            End Sub
            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
            End Sub

            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub
        End Class

        ''' <summary>
        ''' Builds the field list in column order. ProductID and LineNumber together form the key,
        ''' so line numbers only need to be unique within one product.
        ''' </summary>
        Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal nProductID As Integer)
            MyBase.New(oApp, "Prod_ProductMention")
            MyBase.TableText = "产品提成项目"
            Me.m_ProductID = nProductID

            Dim oField As TField

            With Fields
                oField = .AddNumericField("ProductID", "ProductID", MyNumericDataType.FByte4, 0, 0)
                oField.IsPrimaryKey = True
                oField.ShowInGrid = False

                oField = .AddNumericField("LineNumber", "LineNumber", MyNumericDataType.FByte4, 0, 0)
                oField.IsPrimaryKey = True
                oField.ShowInGrid = False

                oField = .AddNumericField("ShopID", "店铺", MyNumericDataType.FByte4, 0, 0)
                oField.ShowInGrid = False

                oField = .AddTextField("MentionName", "提成名称", 35)
                oField = .AddNumericField("MentionType", "值类型", MyNumericDataType.FByte1, 0, 0)
                ' The stored byte is the lbeValueCalcType value, and the combo shows it as a
                ' currency unit or a percent sign.
                oField.ComboBoxFillItems.Add(lbeValueCalcType.ByIntegerUnit, "元", "")
                oField.ComboBoxFillItems.Add(lbeValueCalcType.ByPercent, "%", "")

                oField = .AddNumericField("MentionValue", "提成值", MyNumericDataType.FByte8, 0, 0)
                ' In a service profession setup the first value is labelled as the rotation
                ' commission, and MentionValue2 is shown beside it as the designated commission;
                ' otherwise MentionValue2 stays hidden.
                If oApp.RegistryInfo.IsServiceProfession Then
                    oField.Text = "轮盘提成值"
                End If

                oField = .AddNumericField("MentionValue2", "指定提成值", MyNumericDataType.FByte8, 0, 0)
                If oApp.RegistryInfo.IsServiceProfession Then
                    oField.ShowInGrid = True
                Else
                    oField.ShowInGrid = False
                End If

                oField = .AddNumericField("DeductFromTotal", "扣除当前提成后，再计算后面的提成", MyNumericDataType.FByte1, 0, 0)
                oField.ShowInGrid = False
                oField.ComboBoxFillItems.Add(0, "否", "")
                oField.ComboBoxFillItems.Add(1, "是", "")

                oField = .AddNumericField("BitArray1", "BitArray1", MyNumericDataType.FByte1, 0, 0)
                oField.ShowInGrid = False
                oField = .AddNumericField("BitArray2", "BitArray2", MyNumericDataType.FByte1, 0, 0)
                oField.ShowInGrid = False
                oField = .AddNumericField("BitArray3", "BitArray3", MyNumericDataType.FByte1, 0, 0)
                oField.ShowInGrid = False

                ' The worker columns are added through AddUnUsableField, unlike the other columns;
                ' only SalesWorkerPointed is also hidden from the grid.
                oField = .AddUnUsableField("SalesWorkerID", "提成员工", MyDataCategory.Integer)
                oField = .AddUnUsableField("SalesWorkerPointed", "是否指定", MyDataCategory.Integer)
                oField.ShowInGrid = False
            End With
        End Sub

        Public ReadOnly Property ProductID() As Integer
            Get
                Return m_ProductID
            End Get
        End Property

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function

        ''' <summary>
        ''' Factory used by the base table, so every row is a CProductMentionRecordEx; the casts in
        ''' EmptySalesWorkerID, UpdateSalesWorkerID and FindRecord depend on this.
        ''' </summary>
        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CProductMentionRecordEx(Me)
        End Function

        Public Overrides Function NewTable() As TTableBase
            ' A blank copy keeps the same application and product ID, so its queries hit the same
            ' product's lines.
            Return New CProductMentionTblEx(Me.App, Me.ProductID)
        End Function

        Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
            ' Physically deletes every line of this product for the current register, whether or
            ' not it is already flagged as deleted.
            Return oApp.DB.DeleteHead & TableName & " where RegisterID=" & RegisterID & " and ProductID=" & ProductID
        End Function

        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            Dim s2 As String
            ' Example: for product 12 the base WHERE text is AND-ed with "ProductID=12", so a
            ' select only loads that product's lines.
            s2 = "ProductID=" & ProductID

            Dim s As String
            s = MyBase.OnGetWhereSegment_SelectAll()
            Return MyBase.MergeWhere_And(s, s2)
        End Function

        Protected Overrides Function OnGetOrderBySegment(ByVal oFields As lbDataAccessHelper.lbnDataAccess.TFieldList, ByVal sTableAlias As String) As String
            ' Lines load sorted by product, then line number, with FdPrefix on each column name.
            Return Me.FdPrefix & "ProductID," & Me.FdPrefix & "LineNumber"
        End Function

        ''' <summary>
        ''' Clears only the worker ID on each loaded row; SalesWorkerPointed keeps its value.
        ''' </summary>
        Public Sub EmptySalesWorkerID()
            Dim r As CProductMentionRecordEx
            For i As Integer = 0 To Me.Rows.UBound
                r = Me.Rows(i)
                r.SalesWorkerID = 0
            Next
        End Sub

        ''' <summary>
        ''' For each row here, looks up the matching row in oSour by shop, product and line number
        ''' and copies its worker and pointed flag; a row with no match is reset to no worker.
        ''' Because ProductID comes from each table, oSour must be built for the same product or
        ''' every row is reset.
        ''' </summary>
        Public Sub UpdateSalesWorkerID(ByVal oSour As CProductMentionTblEx)
            Dim rSour As CProductMentionRecordEx, rDest As CProductMentionRecordEx

            For i As Integer = 0 To Me.Rows.UBound
                rSour = Me.Rows(i)
                rDest = oSour.FindRecord(rSour)

                If Not rDest Is Nothing Then
                    rSour.SalesWorkerID = rDest.SalesWorkerID
                    rSour.SalesWorkerPointed = rDest.SalesWorkerPointed
                Else
                    rSour.SalesWorkerID = 0
                    rSour.SalesWorkerPointed = False
                End If
            Next
        End Sub

        Public Overrides Function OnPutToRecycleByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
            ' Soft delete: marks this product's lines with DeleteFlag=1, skipping rows already
            ' marked, for the current register only.
            Return DB.UpdateHead & TableName & " set DeleteFlag=1 where RegisterID=" & Me.RegisterID & _
                " and DeleteFlag<>1 and ProductID=" & ProductID
        End Function

        ''' <summary>
        ''' Linear search over the loaded rows using Equals; returns the first match or Nothing.
        ''' </summary>
        Public Overloads Function FindRecord(ByVal oSourRecord As CProductMentionRecordEx) As CProductMentionRecordEx
            Dim r As CProductMentionRecordEx
            Dim i As Integer

            For i = 0 To Me.Rows.UBound
                r = Me.Rows(i)
                If r.Equals(oSourRecord) Then
                    Return r
                End If
            Next
            Return Nothing
        End Function
    End Class
End Namespace
