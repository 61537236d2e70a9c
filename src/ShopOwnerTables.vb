' Adds a required integer owner-user column to tables and stamps each new record with an owner id.
' The table keeps an optional pointed owner id, and its getter falls back to the application's
' current owner when that id is not set. Selection filters by the effective owner. Delete-all and
' empty-by-owner use the application's owner instead. Records copy the column between their own
' member and Table.Fields in SyncWithFields, and they take the table's effective owner in
' GenerateValuesForNewRecord.
Option Strict Off
Option Explicit On

Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Public MustInherit Class TShopOwnerTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' Zero or any negative value means no owner is pointed. A positive value overrides
    ''' App.ShopOwnerUserID for selects and for new records.
    ''' </summary>
    Private m_PointedShopOwnerUserID As Integer = 0

    Public MustOverride Overrides Function NewTable() As TTableBase
    Protected MustOverride Overrides Function OnNewRecord() As TRecordBase

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, _
                    ByVal bComboBoxFillItems As Boolean)
        MyBase.New(oApp, sTableName)
        With Fields
            Dim f As TField
            ' The column is hidden from the grid and cannot be null. Records fill it in
            ' GenerateValuesForNewRecord, so the user never enters it.
            f = .AddNumericField("ShopOwnerUserID", "店面拥有者", MyNumericDataType.nftInteger)
            f.ShowInGrid = False
            f.IsAllowNull = False
        End With
    End Sub
    Property PointedShopOwnerUserID() As Integer
        Get
            ' Example: when the field is 0 and App.ShopOwnerUserID is 7, the getter returns 7.
            ' After the setter stores 12, it returns 12.
            If m_PointedShopOwnerUserID > 0 Then
                Return m_PointedShopOwnerUserID
            Else
                Return App.ShopOwnerUserID
            End If
        End Get
        Set(ByVal value As Integer)
            If (m_PointedShopOwnerUserID <> value) Then
                m_PointedShopOwnerUserID = value
            End If
        End Set
    End Property
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim s As String
        ' The owner id is appended as a number, for example FdPrefix & "ShopOwnerUserID=7", and
        ' then ANDed onto the base select filter.
        s = Me.FdPrefix & "ShopOwnerUserID=" & PointedShopOwnerUserID
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, s)
    End Function
    Public Overrides Function OnGetWhereSegment_DeleteAll() As String
        Dim s As String
        ' This uses App.ShopOwnerUserID directly, so a pointed owner narrows reads but not this
        ' delete.
        s = Me.FdPrefix & "ShopOwnerUserID=" & App.ShopOwnerUserID
        Return MergeWhere_And(MyBase.OnGetWhereSegment_DeleteAll, s)
    End Function

    ''' <summary>
    ''' Builds a complete delete statement from the DB's DeleteHead, the table name and the given
    ''' oApp's owner. Its column names carry no FdPrefix.
    ''' </summary>
    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Return oApp.DB.DeleteHead() & _
                    Me.TableName & " where RegisterID=" & Me.RegisterID & " and ShopOwnerUserID=" & oApp.ShopOwnerUserID
    End Function
End Class

Public Class TShopOwnerRecord
    Inherits TVIPCardRecord

    Protected ShopOwnerUserID As Integer = 0

    Public Sub New(ByVal oTable As TShopOwnerTbl)
        MyBase.New(oTable)
    End Sub
    ''' <summary>
    ''' The base sync runs first. The ContainsKey guard skips tables whose field list has no owner
    ''' column.
    ''' </summary>
    Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        Dim oFields As TFieldList
        MyBase.SyncWithFields(bRecordToField)
        oFields = Table.Fields
        If bRecordToField Then
            If oFields.ContainsKey("ShopOwnerUserID") Then oFields("ShopOwnerUserID").Value = ShopOwnerUserID
        Else
            If oFields.ContainsKey("ShopOwnerUserID") Then ShopOwnerUserID = oFields("ShopOwnerUserID").Value
        End If
    End Sub

    ''' <summary>
    ''' The base defaults are generated first. Assigning Table to a TShopOwnerTbl variable relies on
    ''' the implicit conversion allowed by Option Strict Off.
    ''' </summary>
    Public Overrides Sub GenerateValuesForNewRecord()
        MyBase.GenerateValuesForNewRecord()
        Dim oTable As TShopOwnerTbl
        oTable = Table
        ShopOwnerUserID = oTable.PointedShopOwnerUserID
    End Sub
End Class

Public Class TShopOwnerMainRecord
    Inherits TMainTableRecord

    Protected ShopOwnerUserID As Integer = 0

    Public Sub New(ByVal oTable As TShopOwnerMainTbl)
        MyBase.New(oTable)
    End Sub
    Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        Dim oFields As TFieldList
        MyBase.SyncWithFields(bRecordToField)
        oFields = Table.Fields
        If bRecordToField Then
            If oFields.ContainsKey("ShopOwnerUserID") Then oFields("ShopOwnerUserID").Value = ShopOwnerUserID
        Else
            If oFields.ContainsKey("ShopOwnerUserID") Then ShopOwnerUserID = oFields("ShopOwnerUserID").Value
        End If
    End Sub

    ''' <summary>
    ''' This mirrors TShopOwnerRecord for main tables: the owner comes from the table's
    ''' PointedShopOwnerUserID after the base defaults.
    ''' </summary>
    Public Overrides Sub GenerateValuesForNewRecord()
        MyBase.GenerateValuesForNewRecord()
        Dim oTable As TShopOwnerMainTbl
        oTable = Me.Table
        ShopOwnerUserID = oTable.PointedShopOwnerUserID
    End Sub

End Class
