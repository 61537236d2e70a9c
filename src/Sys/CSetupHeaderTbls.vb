Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys
''' <summary>
''' Header of the saved navigate, search and sort setups: each row is one named setup of a screen
''' or enquiry (ObjectName); its lines are in the matching ..Detail table. A table built with an
''' object name shows only that object's setups.
''' </summary>
Public MustInherit Class TSetupHeaderTbl
    Inherits TMainTable
    ''' <summary>
    ''' The screen or enquiry name that scopes this table. An empty string means every setup is
    ''' shown. New records copy it, and the search and sort tables pass it on in NewTable.
    ''' </summary>
    Protected m_ObjectName As String

    ''' <summary>
    ''' Shared by the navigate, search and sort header tables. Each supplies its own physical table
    ''' name, caption and object name, and all three get the same three fields.
    ''' </summary>
    Protected Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, ByVal sTableText As String, ByVal sObjectName As String)
        MyBase.New(oApp, sTableName)
        TableText = sTableText
        m_ObjectName = sObjectName
        With Fields
            With .AddNumericField("HeaderID", "编号", MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            .AddTextField("ObjectName", "所属对象", 70).ShowInGrid = False
            .AddTextField("HeaderName", "名称", 50).IsAllowNull = False
        End With
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CSetupHeaderRecord(Me)
    End Function
    ''' <summary>
    ''' With no object name, the base where segment is returned unchanged. Otherwise FdPrefix &amp;
    ''' "ObjectName=" plus the value quoted by DB.AddC is ANDed onto it. For an object "CustList",
    ''' only rows whose ObjectName is CustList are selected.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        If Len(m_ObjectName) = 0 Then Return MyBase.OnGetWhereSegment_SelectAll()
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), FdPrefix & "ObjectName=" & DB.AddC(m_ObjectName))
    End Function

    Public Class CSetupHeaderRecord
        Inherits TMainTableRecord
        Public HeaderID As Integer = 0
        Public ObjectName As String = ""
        Public HeaderName As String = ""

        ''' <summary>
        ''' A new setup takes the table's object name, so a setup created through a scoped table
        ''' belongs to that screen without the caller setting it.
        ''' </summary>
        Public Sub New(ByVal oTable As TSetupHeaderTbl)
            MyBase.New(oTable)
            ObjectName = oTable.m_ObjectName
        End Sub
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("HeaderID").Value = HeaderID
                    .Item("ObjectName").Value = ObjectName
                    .Item("HeaderName").Value = HeaderName
                Else
                    HeaderID = .Item("HeaderID").Value
                    ObjectName = .Item("ObjectName").Value
                    HeaderName = .Item("HeaderName").Value
                End If
            End With
        End Sub
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' HeaderID is filled only when below 1, with the GetMaxID result plus 1. For example,
            ' 12 gives 13.
            If HeaderID < 1 Then HeaderID = Table.GetMaxID("HeaderID") + 1
        End Sub
    End Class
End Class

''' <summary>导航设置主表</summary>
Public Class CNavigateHeaderTbl
    Inherits TSetupHeaderTbl
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        ' The object name is always "", so navigate setups are never filtered by ObjectName, and
        ' new ones get an empty ObjectName.
        MyBase.New(oApp, "Sys_NavigateHeader", "导航设置", "")
    End Sub
    Public Overrides Function NewTable() As TTableBase
        Return New CNavigateHeaderTbl(App)
    End Function
End Class

''' <summary>查询设置主表</summary>
Public Class CSearchHeaderTbl
    Inherits TSetupHeaderTbl
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sObjectName As String)
        MyBase.New(oApp, "Sys_SearchHeader", "查询设置", sObjectName)
    End Sub
    Public Overrides Function NewTable() As TTableBase
        ' Passing m_ObjectName keeps the copy scoped to the same object. A copy built without it
        ' would list every object's search setups.
        Return New CSearchHeaderTbl(App, m_ObjectName)
    End Function
End Class

''' <summary>排序设置主表</summary>
Public Class CSortHeaderTbl
    Inherits TSetupHeaderTbl
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sObjectName As String)
        ' Like the search table, this is scoped by the object name it is given.
        MyBase.New(oApp, "Sys_SortHeader", "排序设置", sObjectName)
    End Sub
    Public Overrides Function NewTable() As TTableBase
        Return New CSortHeaderTbl(App, m_ObjectName)
    End Function
End Class
End Namespace
