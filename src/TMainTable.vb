' Keeps a main table's child tables in step with its current record and clears dependent child
' rows when a main record is deleted. Child tables register through OnAddChildTable, and setting
' CurRecord passes the new record to each child's F_ChangeParentRecord.
' TMainTableRecord.OnAfterDelete makes the deleted record current before emptying children, so
' each child works against that record.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Public MustInherit Class TMainTable
    Inherits TVIPCardTable
    Protected m_ChildTables As New lbnUtilities.MyListBase(Of TDetailTable)
    Protected m_CurRecord As TVIPCardRecord = Nothing
    Public MustOverride Overrides Function NewTable() As TTableBase
    Protected MustOverride Overrides Function OnNewRecord() As TRecordBase
    Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String)
        MyBase.New(oApp, sTableName)
    End Sub
    Public ReadOnly Property App() As TCommonApplicationLib
        Get
            Return m_App
        End Get
    End Property
    Public ReadOnly Property ChildTables() As lbnUtilities.MyListBase(Of TDetailTable)
        Get
            Return m_ChildTables
        End Get
    End Property
    Public Property CurRecord() As TVIPCardRecord
        Get
            Return m_CurRecord
        End Get
        Set(ByVal Value As TVIPCardRecord)
            ' Assigning the record that is already current returns at once, so children are not
            ' re-parented when nothing changes.
            If m_CurRecord Is Value Then Return
            m_CurRecord = Value
            Dim sl_oTable As TDetailTable
            ' Call F_ChangeParentRecord Sub to change parent record of each child table
            Dim i As Integer
            For i = 0 To m_ChildTables.Count - 1
                sl_oTable = m_ChildTables(i)
                sl_oTable.F_ChangeParentRecord(m_CurRecord)
            Next
        End Set
    End Property
    Protected Sub OnAddChildTable(ByVal oTable As TDetailTable)
        m_ChildTables.AddObject(oTable)
    End Sub
End Class
Public Class TMainTableRecord
    Inherits TVIPCardRecord
    Sub New(ByVal oTable As TMainTable)
        MyBase.New(oTable)
    End Sub
    Public ReadOnly Property MainTable() As TMainTable
        Get
            Return CType(m_Table, TMainTable)
        End Get
    End Property
    Protected Overrides Sub OnAfterDelete()
        Dim oMainTbl As TMainTable = Me.MainTable
        ' Children must point at the deleted record before EmptyByOwner runs below.
        oMainTbl.CurRecord = Me
        Dim sl_oTable As TDetailTable
        Dim j As Integer
        For j = 0 To oMainTbl.ChildTables.UBound
            sl_oTable = oMainTbl.ChildTables.Item(j)
            If sl_oTable.DeleteFollowParent Then
                If Me.App.IsCacheApp() Then
                    ' In a cache app, a child whose name has "zzz_" at its first or second
                    ' character is left untouched; the test reads only the first five characters
                    ' and ignores case. Every other child marked DeleteFollowParent is emptied.
                    If InStr(Left(sl_oTable.TableName, 5), "zzz_", CompareMethod.Text) > 0 Then

                    Else
                        sl_oTable.EmptyByOwner()
                    End If
                Else
                    sl_oTable.EmptyByOwner()
                End If
            End If
        Next
        oMainTbl = Nothing
    End Sub
End Class
