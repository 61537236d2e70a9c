' Restricts main-table data to one shop owner. The abstract table adds a hidden integer
' ShopOwnerUserID field when it is missing. It also ANDs an equality filter on App.ShopOwnerUserID
' onto the base select-all and delete-all WHERE segments. The record class writes
' CurShopOwnerUserID into that field whenever values go from record to fields.
Option Explicit On
Option Strict On
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Public MustInherit Class TMainTblForShopOwner
    Inherits TMainTable

    Public MustOverride Overrides Function NewTable() As TTableBase
    Protected MustOverride Overrides Function OnNewRecord() As TRecordBase

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String)
        MyBase.New(oApp, sTableName)

        ' Guarded so a field already present after the base constructor is kept as is.
        If Fields.ContainsKey("ShopOwnerUserID") = False Then
            '增加一个ShopOwnerUserID字段
            With Fields.AddNumericField("ShopOwnerUserID", "店铺拥有者", MyNumericDataType.Int, 0, 0)
                .ShowInGrid = False
                .IsPrimaryKey = False
            End With
        End If
    End Sub

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sSeg = "ShopOwnerUserID=" & App.ShopOwnerUserID
        ' With alias "t" and owner 5 this gives "t.ShopOwnerUserID=5"; with no alias it stays
        ' unqualified.
        If Len(TableAlias) > 0 Then sSeg = TableAlias & "." & sSeg

        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, sSeg)
    End Function

    Public Overrides Function OnGetWhereSegment_DeleteAll() As String
        ' Unlike the select segment, no table alias is prefixed here.
        Dim sSeg = "ShopOwnerUserID=" & App.ShopOwnerUserID

        Return MergeWhere_And(MyBase.OnGetWhereSegment_DeleteAll, sSeg)
    End Function
End Class

Public Class TMainTblRecordForShopOwner
    Inherits TMainTableRecord

    Public Sub New(ByVal oTable As TMainTable)
        MyBase.New(oTable)
    End Sub
    Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        ' The base sync runs first, so on record-to-field sync the assignment below is the last
        ' write to ShopOwnerUserID.
        MyBase.SyncWithFields(bRecordToField)
        With Table.Fields
            If bRecordToField = True Then
                ' The owner is stamped only in this direction; field-to-record sync adds nothing
                ' beyond the base.
                If .ContainsKey("ShopOwnerUserID") Then .Item("ShopOwnerUserID").Value = CurShopOwnerUserID
            Else
            End If
        End With
    End Sub
End Class
