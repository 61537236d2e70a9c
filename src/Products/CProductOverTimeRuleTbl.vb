' Keeps the overtime charging rules of one product as a detail table under a product record,
' mapped to Prod_ProductOverTimeRule. Each rule says that a partial period shorter than one listed
' fraction is charged as another listed fraction, and both values are indexes into the same
' four-item list. The product ID is never stored on a record. It is read through the parent
' product record whenever fields are written and whenever the select, delete and recycle
' statements are built. Line numbers come from GetMaxIDExtend for a new record, or from
' SetLineNumbers, which renumbers rows by position.
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace Products
    '产品 : 超时规则 
    Public Class CProductOverTimeRuleTbl
        Inherits TDetailTable

        Public Class CProductOverTimeRuleRecord
            Inherits TVIPCardRecord

            Public LineNumber As Integer
            ''' <summary>
            ''' Index into the four fractions listed in the constructor, kept as a Single and
            ''' truncated with CInt for lookup.
            ''' </summary>
            Public LessThanTimePeriod As Single
            ''' <summary>
            ''' Also an index into the same four fractions, held as text and converted with CInt
            ''' when described.
            ''' </summary>
            Public ChargeTimePeriod As String

            ''' <summary>
            ''' Follows the owning table to its parent product record, so the rule always reports
            ''' the current product's ID.
            ''' </summary>
            Public ReadOnly Property ProductID() As Integer
                Get
                    Return CType(Table, CProductOverTimeRuleTbl).ProductRecord.ProductID
                End Get
            End Property

            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
                LineNumber = 0
                LessThanTimePeriod = 0
                ChargeTimePeriod = ""
            End Sub

            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                Dim f As TFieldList
                f = Me.Table.Fields

                If bRecordToField Then
                    ' ProductID is written from the parent record, and it is not read back when
                    ' loading because the record does not hold it.
                    f.Item("ProductID").Value = Me.ProductID
                    f.Item("LineNumber").Value = Me.LineNumber
                    f.Item("LessThanTimePeriod").Value = Me.LessThanTimePeriod
                    f.Item("ChargeTimePeriod").Value = Me.ChargeTimePeriod
                Else
                    Me.LineNumber = f.Item("LineNumber").Value
                    Me.LessThanTimePeriod = f.Item("LessThanTimePeriod").Value
                    Me.ChargeTimePeriod = f.Item("ChargeTimePeriod").Value
                End If
                f = Nothing
            End Sub

            ''' <summary>
            ''' Turns both stored indexes into their fraction labels. Example: LessThanTimePeriod 2
            ''' and ChargeTimePeriod "3" map to "1/2" and "1", giving "不足1/2 个周期, 按1 个周期计算".
            ''' </summary>
            Public Function GetDescription() As String
                Dim sLessThanTimePeriod As String, sChargeTimePeriod As String
                Dim oTable As CProductOverTimeRuleTbl = Me.Table

                sLessThanTimePeriod = oTable.Fields.Item("LessThanTimePeriod").ComboBoxFillItems.GetValue(CInt(Me.LessThanTimePeriod))
                sChargeTimePeriod = oTable.Fields.Item("ChargeTimePeriod").ComboBoxFillItems.GetValue(CInt(Me.ChargeTimePeriod))
                Return "不足" & sLessThanTimePeriod & " 个周期, 按" & _
                    sChargeTimePeriod & " 个周期计算"
            End Function

            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
                ' Only a record without a line number gets one, taken from the table's
                ' GetMaxIDExtend for the LineNumber column; a number already set or assigned by
                ' SetLineNumbers is kept.
                If Me.LineNumber < 1 Then
                    Me.LineNumber = Me.Table.GetMaxIDExtend("LineNumber")
                End If
            End Sub

            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub
        End Class

        ''' <summary>
        ''' The product record becomes the parent record of the detail table, and the key is the
        ''' product ID plus the line number.
        ''' </summary>
        Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oProductRecord As CProductTbl.CProductRecord)
            MyBase.New(oApp, "Prod_ProductOverTimeRule", oProductRecord)

            Dim oField As TField

            With Fields
                oField = .AddNumericField("ProductID", "ProductID", MyNumericDataType.FByte4, 0, 0)
                oField.IsPrimaryKey = True
                oField.ShowInGrid = False

                oField = .AddNumericField("LineNumber", "LineNumber", MyNumericDataType.FByte4, 0, 0)
                oField.IsPrimaryKey = True

                oField = .AddNumericField("LessThanTimePeriod", "不足", MyNumericDataType.FByte8, 0, 0)
                oField.ComboBoxFillItems.Add(0, "1/8", "")
                oField.ComboBoxFillItems.Add(1, "1/4", "")
                oField.ComboBoxFillItems.Add(2, "1/2", "")
                oField.ComboBoxFillItems.Add(3, "1", "")

                oField = .AddTextField("ChargeTimePeriod", "", 0)
                oField.ComboBoxFillItems.Add(0, "1/8", "")
                oField.ComboBoxFillItems.Add(1, "1/4", "")
                oField.ComboBoxFillItems.Add(2, "1/2", "")
                oField.ComboBoxFillItems.Add(3, "1", "")
            End With

        End Sub

        ''' <summary>
        ''' Exposes the inherited parent record as a typed product record for building filters and
        ''' reading ProductID.
        ''' </summary>
        Public ReadOnly Property ProductRecord() As CProductTbl.CProductRecord
            Get
                Return Me.m_ParentRecord
            End Get
        End Property

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CProductOverTimeRuleRecord(Me)
        End Function

        Public Overrides Function NewTable() As TTableBase
            ' The copy is attached to the same parent product record, so it selects and deletes
            ' the same product's rules.
            Return New CProductOverTimeRuleTbl(Me.App, Me.ParentRecord)
        End Function

        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            Dim s2 As String
            ' Example: under product 12 the base WHERE text is AND-ed with "ProductID=12".
            s2 = "ProductID=" & Me.ProductRecord.ProductID

            Dim s As String
            s = MyBase.OnGetWhereSegment_SelectAll()
            Return MyBase.MergeWhere_And(s, s2)
        End Function

        Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
            Return oApp.DB.DeleteHead & TableName & " where RegisterID=" & RegisterID & " and ProductID=" & ProductRecord.ProductID
        End Function

        Public Overrides Function OnPutToRecycleByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
            ' Marks only rows not already flagged, for this register and product, as deleted,
            ' instead of removing them.
            Return oApp.DB.UpdateHead & TableName & " set DeleteFlag=1 where RegisterID=" & Me.RegisterID & " and DeleteFlag<>1 and ProductID=" & ProductRecord.ProductID
        End Function

        ''' <summary>
        ''' Renumbers by current row order starting at 1, so three rows become 1, 2 and 3 whatever
        ''' numbers they held before.
        ''' </summary>
        Public Overrides Sub SetLineNumbers()
            Dim r As CProductOverTimeRuleRecord

            For i As Integer = 0 To Me.Rows.UBound
                r = Me.Rows(i)
                r.LineNumber = i + 1
            Next
        End Sub
    End Class
End Namespace
