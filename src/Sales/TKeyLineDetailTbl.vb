Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales
''' <summary>
''' Detail rows numbered 1..n under one key of their parent record (a member grade, a shop, a time
''' frame, an order). The key column takes the parent's name, e.g. MemberGradeID or ShopID, and is filled from
''' the parent record's member of the same name.
''' </summary>
Public MustInherit Class TKeyLineDetailTbl
    Inherits TDetailTable
    Protected m_ParentKey As String

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, ByVal oParentRecord As TVIPCardRecord, ByVal sParentKey As String, ByVal sParentKeyText As String)
        MyBase.New(oApp, sTableName, oParentRecord)
        m_ParentKey = sParentKey
        With Fields
            With .AddNumericField(sParentKey, sParentKeyText, MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            With .AddNumericField("LineNumber", "序号", MyNumericDataType.Int16, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
        End With
    End Sub

    ''' <summary>
    ''' The parent's key value, or 0 without a parent (then every row of the merchant is selected).
    ''' </summary>
    Public Function ParentKeyValue() As Long
        If m_ParentRecord Is Nothing Then Return 0
        Dim oType As Type = m_ParentRecord.GetType()
        Dim oField As System.Reflection.FieldInfo = oType.GetField(m_ParentKey)
        If Not oField Is Nothing Then Return CLng(oField.GetValue(m_ParentRecord))
        Return CLng(oType.GetProperty(m_ParentKey).GetValue(m_ParentRecord, Nothing))
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sWhere As String = ""
        If Not m_ParentRecord Is Nothing Then sWhere = FdPrefix & m_ParentKey & "=" & ParentKeyValue()
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), sWhere)
    End Function

    ''' <summary>
    ''' Line numbers are counted within the parent, so each parent's lines start at 1.
    ''' </summary>
    Public Overrides Function OnGetMaxIDSql(ByVal sID_Field As String) As String
        Dim sSql As String = MyBase.OnGetMaxIDSql(sID_Field)
        If Not m_ParentRecord Is Nothing Then sSql &= " and " & m_ParentKey & "=" & ParentKeyValue()
        Return sSql
    End Function

    ''' <summary>
    ''' Emptying by owner removes only the parent's lines.
    ''' </summary>
    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Return MyBase.OnEmptyByOwnerSQL(oApp) & " and " & m_ParentKey & "=" & ParentKeyValue()
    End Function

    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        Return FdPrefix & "LineNumber"
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    Public Overrides Sub SetLineNumbers()
        For i As Integer = 0 To Rows.UBound
            CType(Rows(i), TKeyLineDetailRecord).LineNumber = CShort(i + 1)
        Next
    End Sub

    ''' <summary>
    ''' Loads the parent's rows whose State is enabled (0); tables without a State column load all
    ''' of the parent's rows.
    ''' </summary>
    Public Sub LoadCanUsedFromTbl()
        Dim sOldWhere As String = UserFilterWhere
        If Fields.ContainsKey("State") Then UserFilterWhere = MergeWhere_And(sOldWhere, FdPrefix & "State=" & CInt(Enums.lbeState.Enabled))
        LoadFromTable()
        UserFilterWhere = sOldWhere
    End Sub

    Public MustInherit Class TKeyLineDetailRecord
        Inherits TVIPCardRecord
        Public ParentKeyID As Long = 0
        Public LineNumber As Short = 0

        Public Sub New(ByVal oTable As TKeyLineDetailTbl)
            MyBase.New(oTable)
        End Sub

        Protected ReadOnly Property DetailTable() As TKeyLineDetailTbl
            Get
                Return CType(Table, TKeyLineDetailTbl)
            End Get
        End Property

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item(DetailTable.m_ParentKey).Value = ParentKeyID
                    .Item("LineNumber").Value = LineNumber
                Else
                    ParentKeyID = .Item(DetailTable.m_ParentKey).Value
                    LineNumber = .Item("LineNumber").Value
                End If
            End With
        End Sub

        ''' <summary>
        ''' A new row takes its parent's key, and the next free line number when none is set.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            If DetailTable.ParentKeyValue() > 0 Then ParentKeyID = DetailTable.ParentKeyValue()
            If LineNumber < 1 Then LineNumber = CShort(Table.GetMaxID("LineNumber") + 1)
        End Sub
    End Class
End Class
End Namespace
