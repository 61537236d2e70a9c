' Maps the Sys_Setting table, which stores one saved control value per form, tab and control name,
' onto the data-access framework. The table class declares the columns and a uniqueness rule and
' creates CSettingRecord instances through OnNewRecord. It limits the select-all and
' empty-by-owner SQL to rows whose OpUserID is the current user. The nested record keeps each
' column in a public field and copies values to or from the table's field collection in
' SyncWithFields. A new record whose SettingID is below 1 gets its ID from GetMaxIDExtend.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper

Namespace Sales

Public Class CSettingTbl
    Inherits TWithShopMainTbl

    '-----------------------------------------------------------------------------------
    ' ** 构造函数.
    '-----------------------------------------------------------------------------------  
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_Setting", False)

        TableText = "系统设置表"

        With Me.Fields
            ' SettingID is the only column marked as primary key here, and new records get it in
            ' GenerateValuesForNewRecord.
            Dim oField As TField = .AddNumericField("SettingID", "SettingID", MyNumericDataType.Integer_Int32, 0)
            oField.IsPrimaryKey = True      '设置主键

            oField = .AddTextField("FormName", "FormName", 50)
            oField = .AddNumericField("TabID", "TabID", MyNumericDataType.Integer_Int32, 0)
            oField = .AddTextField("ControlName", "ControlName", 50)
            oField = .AddTextField("ControlValue", "ControlValue", 70)
        End With

        ' The constraint covers OpUserID, FormName, TabID and ControlName taken together; OpUserID
        ' is not among the fields added above, so it must come from the base table.
        Dim oConstraint As New TVIPCardUniqueConstraint(Me, "OpUserID,FormName,TabID,ControlName")
        Me.UniqueConstraints.AddObject(oConstraint)
    End Sub

    '-----------------------------------------------------------------------------------
    ' ** Add、Edit时将一些默认默认生成一些值
    '-----------------------------------------------------------------------------------
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CSettingRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CSettingTbl(Me.App)
    End Function

    '-----------------------------------------------------------------------------------
    ' ** 清空所有记录的SQL语句头.
    '-----------------------------------------------------------------------------------  
    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        ' The DELETE is the DB's DeleteHead, then the table name, then the select-all WHERE, so
        ' emptying removes only rows that OnGetWhereSegment_SelectAll matches rather than the
        ' whole table.
        Dim sSQL As String = oApp.DB.DeleteHead & Me.TableName & TTableBase.ValidatedWhere(GetWhereSegment_SelectAll)
        Return sSQL
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        ' The user ID is appended as a bare value, so UserID 7 gives OpUserID=7, which is then
        ' ANDed with whatever filter the base class returns.
        Dim myWhereSegment As String = "OpUserID=" & App.CurrentUser.UserID
        Return Me.MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll(), myWhereSegment)
    End Function


    Public Class CSettingRecord
        Inherits TWithShopMainRecord

        Public SettingID As Integer
        Public FormName As String
        Public TabID As Integer
        Public ControlName As String
        Public ControlValue As String

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TWithShopMainTbl))

            Me.SettingID = 0
            Me.FormName = ""
            Me.TabID = 0
            Me.ControlName = ""
            Me.ControlValue = ""
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            ' The base call runs first in both directions; record-to-field also writes
            ' ShopOwnerUserID, while field-to-record reads back only the five setting columns.
            With Me.Table.Fields
                If bRecordToField Then
                    .Item("SettingID").Value = Me.SettingID
                    .Item("ShopOwnerUserID").Value = Me.ShopOwnerUserID
                    .Item("FormName").Value = Me.FormName
                    .Item("TabID").Value = Me.TabID
                    .Item("ControlName").Value = Me.ControlName
                    .Item("ControlValue").Value = Me.ControlValue
                Else
                    Me.SettingID = .Item("SettingID").Value
                    Me.FormName = .Item("FormName").Value
                    Me.TabID = .Item("TabID").Value
                    Me.ControlName = .Item("ControlName").Value
                    Me.ControlValue = .Item("ControlValue").Value
                End If
            End With

        End Sub

        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()

            ' A value below 1 means no ID has been assigned, as with the 0 set in New; an ID
            ' already set is kept unchanged.
            If Me.SettingID < 1 Then
                Me.SettingID = Me.Table.GetMaxIDExtend("SettingID")
            End If
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()

        End Sub


    End Class

End Class

End Namespace
