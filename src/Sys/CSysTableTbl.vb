' Maps the Sys_Table metadata table, whose rows describe user tables by ID, type, name, note, a
' created flag and editor layout settings. The constructor registers the columns, creates the
' current record, and then attaches a CSysFieldTbl child that is bound to that record. The lookup
' functions build SQL filtered by RegisterID and run it through OnExecSqlReturnDataTbl. The nested
' CSysTableRecord copies its public fields to and from the table's field list in SyncWithFields,
' and it assigns a TableID when a new record has none.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities


Namespace Sys
Public Class CSysTableTbl
    Inherits TWithShopMainTbl

    ''' <summary>
    ''' Child field table. It stays Nothing until the constructor builds it against the current
    ''' record.
    ''' </summary>
    Protected m_SysFieldTbl As CSysFieldTbl = Nothing
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_Table", False)
        Dim oField As TField
        With Fields
            ' TableID is the primary key, and GenerateValuesForNewRecord fills it as max plus one.
            oField = .AddNumericField("TableID", "TableID", MyNumericDataType.nftInteger, 0, 0)
            oField.IsPrimaryKey = True
            oField = .AddNumericField("TableType", "TableType", MyNumericDataType.nftByte, 0, 0)
            oField = .AddTextField("TableName", "TableName", 50)
            oField = .AddTextField("TableNote", "TableNote", 70)
            oField = .AddNumericField("TableCreated", "TableCreated", MyNumericDataType.nftByte, 0, 0)
            ' These editor layout columns take their starting values from the field initializers
            ' in CSysTableRecord.
            oField = .AddNumericField("EditorColumns", "编辑器列数", MyNumericDataType.nftByte, 0, 0)
            oField = .AddNumericField("DefaultEditorHeight", "编辑器高度", MyNumericDataType.nftShort, 0, 0)
            oField = .AddNumericField("EditorRowSep", "编辑器行间距", MyNumericDataType.nftShort, 0, 0)
            oField = .AddNumericField("EditorColumnSep", "编辑器列间距", MyNumericDataType.nftShort, 0, 0)
            oField = .AddNumericField("EditorLabelWidth", "编辑器标题宽度", MyNumericDataType.nftInteger, 0, 0)
        End With

        ' The current record must exist before CSysFieldTbl is built, because CurSysTableRecord
        ' reads m_CurRecord.
        m_CurRecord = CType(NewRecord(), TVIPCardRecord)
        m_SysFieldTbl = New CSysFieldTbl(oApp, CurSysTableRecord)
        OnAddChildTable(m_SysFieldTbl)


    End Sub

    Public ReadOnly Property SysFieldTbl() As CSysFieldTbl
        Get
            Return m_SysFieldTbl
        End Get
    End Property

    Public ReadOnly Property CurSysTableRecord() As CSysTableRecord
        Get
            Return CType(m_CurRecord, CSysTableRecord)
        End Get
    End Property

    ''' <summary>
    ''' With an empty body, this function returns the Visual Basic default, False.
    ''' </summary>
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CSysTableRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CSysTableTbl(App)
    End Function

    ''' <summary>
    ''' Matches by TableName within the current RegisterID only, without a ShopOwnerUserID filter.
    ''' The name is quoted through DB.AddC, and any returned row gives True.
    ''' </summary>
    Public Function Exists(ByVal sTABLE_NAME As String) As Boolean
        Dim sSql As String
        Dim dt As DataTable


        sSql = "select * from " & TableName & " where RegisterID=" & RegisterID & " and TableName=" & DB.AddC(sTABLE_NAME)
        dt = OnExecSqlReturnDataTbl(sSql)


        If dt.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the TableID of the first row for this RegisterID, owner and type, or -1 when no row
    ''' exists. The query has no ORDER BY, so with duplicate types the row returned depends on the
    ''' database.
    ''' </summary>
    Public Function FindByTableType(ByVal nTableType As Enums.lbeTableType) As Integer
        Dim sSql As String
        Dim dt As DataTable

        sSql = "select * from " & TableName & " where RegisterID=" & RegisterID & " and ShopOwnerUserID=" & ShopOwnerUserID & " and TableType=" & CByte(nTableType)
        dt = OnExecSqlReturnDataTbl(sSql)
        If dt.Rows.Count > 0 Then
            Return CType(dt.Rows(0)("TableID"), Integer)
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Resolves the physical table name from CCreateTableSql, built from the stored type and ID. An
    ''' empty string means either no row or a row that is not marked created.
    ''' </summary>
    Public Function GetActualTableName(ByVal nTableType As Enums.lbeTableType) As String
        Dim sSql As String
        Dim dt As DataTable
        Dim dr As DataRow
        Dim oCreator As CCreateTableSql

        sSql = "select * from " & TableName & " where RegisterID=" & RegisterID _
                & " and ShopOwnerUserID=" & ShopOwnerUserID _
                 & " and TableType=" & CByte(nTableType)
        dt = OnExecSqlReturnDataTbl(sSql)
        If dt.Rows.Count > 0 Then
            dr = dt.Rows(0)
            oCreator = New CCreateTableSql(App, CType(dr("TableType"), Enums.lbeTableType) _
                                               , CType(dr("TableID"), Integer))
            ' Example: a row with TableCreated = 0 returns "", while a row with TableCreated = 1
            ' returns the generated name.
            If dr("TableCreated") > 0 Then
                Return oCreator.TableName
            Else
                Return ""
            End If
        Else
            Return ""
        End If

    End Function
    Public Class CSysTableRecord
        Inherits TWithShopMainRecord

        Public TableID As Integer = 0
        Public TableType As Enums.lbeTableType = Enums.lbeTableType.etMemberTbl
        Public TableName As String = ""
        Public TableNote As String = ""
        Public TableCreated As Byte = 0

        ''' <summary>
        ''' These are the layout defaults for a new record: 2 columns, height 35, row and column
        ''' spacing of 2, and a label width of 100.
        ''' </summary>
        Public EditorColumns As Byte = 2
        Public DefaultEditorHeight As Short = 35
        Public EditorRowSep As Short = 2
        Public EditorColumnSep As Short = 2
        Public EditorLabelWidth As Integer = 100

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub
        ''' <summary>
        ''' TableID is set before GetDetail so the load can use it. It is set again afterwards, so
        ''' the record keeps the requested ID even if loading changes or clears it.
        ''' </summary>
        Public Sub New(ByVal oTable As TTableBase, ByVal nTableID As Integer)
            MyBase.New(oTable)
            Me.TableID = nTableID
            GetDetail()
            TableID = nTableID
        End Sub
        Public Sub New(ByVal oTable As TTableBase, ByVal sTABLE_NAME As String)
            MyBase.New(oTable)
            Dim sSql As String
            Dim dt As DataTable


            ' Looks up the row by name alone, with no RegisterID filter, through DB.GetDataTable.
            ' The first row fills the record, and if there is no match EmptyValues runs instead.
            sSql = "select * from " & Table.TableName & " where TableName=" & DB.AddC(sTABLE_NAME)
            dt = DB.GetDataTable(sSql)
            If dt.Rows.Count > 0 Then
                GetValuesFromDataTbl(dt, 0)
            Else
                EmptyValues()
            End If

        End Sub

        Public ReadOnly Property SysFieldTbl() As CSysFieldTbl
            Get
                Return CType(Table, CSysTableTbl).SysFieldTbl
            End Get
        End Property

        ''' <summary>
        ''' The base sync runs first, and then this table's columns are copied. The write branch
        ''' sets ShopOwnerUserID, but the read branch does not read it back.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    '刷入字段
                    .Item("TableID").Value = TableID
                    .Item("ShopOwnerUserID").Value = ShopOwnerUserID
                    .Item("TableType").Value = TableType
                    .Item("TableName").Value = TableName
                    .Item("TableNote").Value = TableNote
                    .Item("TableCreated").Value = TableCreated

                    .Item("EditorColumns").Value = EditorColumns
                    .Item("DefaultEditorHeight").Value = DefaultEditorHeight
                    .Item("EditorRowSep").Value = EditorRowSep
                    .Item("EditorColumnSep").Value = EditorColumnSep
                    .Item("EditorLabelWidth").Value = EditorLabelWidth
                Else
                    '读出字段
                    TableID = CType(.Item("TableID").Value, Integer)
                    ' TableType is stored as a byte column and is cast back to the enum here.
                    TableType = CType(.Item("TableType").Value, Enums.lbeTableType)
                    TableName = CType(.Item("TableName").Value, String)
                    TableNote = CType(.Item("TableNote").Value, String)
                    TableCreated = CType(.Item("TableCreated").Value, Byte)

                    EditorColumns = CType(.Item("EditorColumns").Value, Byte)
                    DefaultEditorHeight = CType(.Item("DefaultEditorHeight").Value, Short)
                    EditorRowSep = CType(.Item("EditorRowSep").Value, Short)
                    EditorColumnSep = CType(.Item("EditorColumnSep").Value, Short)
                    EditorLabelWidth = CType(.Item("EditorLabelWidth").Value, Integer)
                End If
            End With
        End Sub


        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()

            ' Example: if the largest stored TableID is 7, the new record gets 8. A TableID
            ' already set to 1 or more is kept.
            If Me.TableID < 1 Then
                Me.TableID = Table.GetMaxID("TableID") + 1
            End If
        End Sub


        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub


    End Class

End Class


End Namespace
