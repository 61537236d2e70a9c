' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
' Table caches: a manager owns named groups, a group registers the cached tables and builds their
' table objects by name, and a tombstone table logs the keys of deleted rows with their DeletionDate.

Namespace lbDataAccessHelper.lbnDataAccess

    ''' <summary>Owner and registry of the cache groups.</summary>
    Public Class TTableCacheManagerBase
        Private ReadOnly m_Groups As New List(Of TTableCacheGroupBase)

        Public ReadOnly Property Groups() As List(Of TTableCacheGroupBase)
            Get
                Return m_Groups
            End Get
        End Property

        ''' <summary>Called by each group's constructor.</summary>
        Public Overridable Sub AddGroup(ByVal oGroup As TTableCacheGroupBase)
            If Not m_Groups.Contains(oGroup) Then m_Groups.Add(oGroup)
        End Sub

        ''' <summary>The table object from the first group that can build it, or Nothing.</summary>
        Public Function CreateTableByName(ByVal oApp As TApplicationBase, ByVal sTableName As String) As TTableBase
            For Each oGroup As TTableCacheGroupBase In m_Groups
                Dim oTable As TTableBase = oGroup.CreateTableByName(oApp, sTableName)
                If oTable IsNot Nothing Then Return oTable
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>A named group of table caches; subclasses register tables in their constructor.</summary>
    Public MustInherit Class TTableCacheGroupBase
        Private ReadOnly m_Manager As TTableCacheManagerBase
        Private ReadOnly m_GroupName As String
        Private ReadOnly m_Caches As New List(Of TTableCacheBase)

        Public Sub New(ByVal oTableCacheManager As TTableCacheManagerBase, ByVal sGroupName As String)
            m_Manager = oTableCacheManager
            m_GroupName = sGroupName
            If oTableCacheManager IsNot Nothing Then oTableCacheManager.AddGroup(Me)
        End Sub

        Public ReadOnly Property TableCacheManager() As TTableCacheManagerBase
            Get
                Return m_Manager
            End Get
        End Property

        Public ReadOnly Property GroupName() As String
            Get
                Return m_GroupName
            End Get
        End Property

        Public Sub Add(ByVal oCache As TTableCacheBase)
            m_Caches.Add(oCache)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_Caches.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal nIndex As Integer) As TTableCacheBase
            Get
                Return m_Caches(nIndex)
            End Get
        End Property

        ''' <summary>Makes the table object of a cached table in the given application; Nothing when this group builds none.</summary>
        Public MustOverride Function CreateTableByName(ByVal oApp As TApplicationBase, ByVal sTableName As String) As TTableBase
    End Class

    ''' <summary>One cached table of a group.</summary>
    Public Class TTableCacheBase
        Private ReadOnly m_Group As TTableCacheGroupBase
        Private ReadOnly m_TableName As String
        Private ReadOnly m_IsCacheTbl As Boolean
        Private ReadOnly m_PartitionTbl As Boolean
        ''' <summary>Free type bytes for the subclass (type A, type B, a flag).</summary>
        Protected m_TblType1 As Byte = 0
        Protected m_TblType2 As Byte = 0
        Protected m_TblType3 As Byte = 0

        ''' <param name="bIsCacheTbl">the table is copied into the cache</param>
        ''' <param name="bPartitionTbl">the table is partitioned per register</param>
        Public Sub New(ByVal oGroup As TTableCacheGroupBase, ByVal sTableName As String, ByVal bIsCacheTbl As Boolean, ByVal bPartitionTbl As Boolean)
            m_Group = oGroup
            m_TableName = sTableName
            m_IsCacheTbl = bIsCacheTbl
            m_PartitionTbl = bPartitionTbl
        End Sub

        Public ReadOnly Property Group() As TTableCacheGroupBase
            Get
                Return m_Group
            End Get
        End Property

        Public ReadOnly Property TableName() As String
            Get
                Return m_TableName
            End Get
        End Property

        Public ReadOnly Property IsCacheTbl() As Boolean
            Get
                Return m_IsCacheTbl
            End Get
        End Property

        Public ReadOnly Property PartitionTbl() As Boolean
            Get
                Return m_PartitionTbl
            End Get
        End Property

        ''' <summary>Stamps the two type bytes (the manager tags a whole group this way).</summary>
        Public Sub SetTblTypes(ByVal nTblType1 As Byte, ByVal nTblType2 As Byte)
            m_TblType1 = nTblType1
            m_TblType2 = nTblType2
        End Sub

    End Class

    ''' <summary>
    ''' Deletion log of a source table (source name &amp; "_Tombstone"): the source's key fields
    ''' (RegisterID among them where the source has it) plus DeletionDate.
    ''' </summary>
    Public Class TTableTombstone
        Inherits TTableBase

        Public Const C_TableSuffix As String = "_Tombstone"
        Private ReadOnly m_SourceTable As TTableBase

        Public Sub New(ByVal oSourceTable As TTableBase, ByVal oCacheApp As TApplicationBase)
            MyBase.New(oCacheApp, oSourceTable.TableName & C_TableSuffix)
            m_SourceTable = oSourceTable
            With oSourceTable.Fields
                For i As Integer = 0 To .UBound
                    If .Item(i).IsPrimaryKey OrElse String.Equals(.Item(i).Name, "RegisterID", StringComparison.OrdinalIgnoreCase) Then
                        pAddKeyField(.Item(i))
                    End If
                Next
            End With
            Fields.AddDateTimeField("DeletionDate", "删除时间")
        End Sub

        Private Sub pAddKeyField(ByVal oSource As TField)
            Dim oField As TField
            Select Case oSource.MyDataCategory
                Case MyDataCategory.TextData, MyDataCategory.UnspeifiedData
                    oField = Fields.AddTextField(oSource.Name, oSource.Text, oSource.DataLength)
                Case MyDataCategory.DateTimeData
                    oField = Fields.AddDateTimeField(oSource.Name, oSource.Text)
                Case Else
                    oField = Fields.AddNumericField(oSource.Name, oSource.Text, oSource.NumericType)
            End Select
            oField.IsPrimaryKey = True
        End Sub

        Public ReadOnly Property SourceTable() As TTableBase
            Get
                Return m_SourceTable
            End Get
        End Property

        Public Overrides Function NewTable() As TTableBase
            Return New TTableTombstone(m_SourceTable, App)
        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New TTombstoneRecord(Me)
        End Function

        ''' <summary>One deleted row: the key values by field name and the DeletionDate.</summary>
        Public Class TTombstoneRecord
            Inherits TRecordBase
            Private ReadOnly m_Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

            Public Sub New(ByVal oTable As TTableTombstone)
                MyBase.New(oTable)
            End Sub

            Public ReadOnly Property DeletionDate() As Date
                Get
                    Return CDate(m_Values("DeletionDate"))
                End Get
            End Property

            ''' <summary>Key value of the deleted row.</summary>
            Public ReadOnly Property KeyValue(ByVal sFieldName As String) As Object
                Get
                    Return m_Values(sFieldName)
                End Get
            End Property

            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                With Table.Fields
                    For i As Integer = 0 To .UBound
                        If bRecordToField Then
                            If m_Values.ContainsKey(.Item(i).Name) Then .Item(i).Value = m_Values(.Item(i).Name)
                        Else
                            m_Values(.Item(i).Name) = .Item(i).Value
                        End If
                    Next
                End With
            End Sub
        End Class
    End Class

End Namespace
