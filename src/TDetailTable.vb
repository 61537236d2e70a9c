''' <summary>
''' Base for a table whose records belong to a parent record given at construction. It keeps a list
''' of child tables that subclasses register through OnAddChildTable, and subclasses must supply
''' table creation, record creation and line numbering.
''' </summary>
Public MustInherit Class TDetailTable
    Inherits TVIPCardTable
    Protected m_ParentRecord As TVIPCardRecord
    Public Sub New(oApp As TCommonApplicationLib, sTableName As String, oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, sTableName)
        m_ParentRecord = oParentRecord
    End Sub

    Public MustOverride Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
    Public ReadOnly Property ParentRecord As TVIPCardRecord
        Get
            Return m_ParentRecord
        End Get
    End Property

    ''' <summary>
    ''' Only this table's parent reference is replaced; tables in ChildTables keep whatever parent
    ''' they already hold.
    ''' </summary>
    Public Sub F_ChangeParentRecord(oParentRecord As TVIPCardRecord)
        m_ParentRecord = oParentRecord
    End Sub

    Protected MustOverride Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase

    Public DeleteFollowParent As Boolean = True

    Protected m_ChildTables As New TVIPCardTableList
    Public ReadOnly Property ChildTables As TVIPCardTableList
        Get
            Return m_ChildTables
        End Get
    End Property

    Protected Sub OnAddChildTable(oTable As TVIPCardTable)
        m_ChildTables.Add(oTable)
    End Sub
    Public MustOverride Sub SetLineNumbers()
End Class
