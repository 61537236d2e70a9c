' Defines the SMS settings table Sys_MsgSetting, with columns for an on/off switch, supplier
' reference, account name, account password and unit price. The constructor registers those
' columns and the grid options. OnNewRecord supplies a nested record type whose public fields
' mirror the columns. SyncWithFields moves values between those record fields and the table's
' field collection in either direction, so the column names here and in the constructor must stay
' identical.
Option Strict Off
Option Explicit On
Imports VIPCardLibrary.Enums
Imports System.Data.SqlClient
Imports VIPCardLibrary.Cls
Imports lbDataAccessHelper

Namespace Sys.Msg

    Public Class CMsgSettingTbl

        Inherits TMainTable


        Sub New(ByVal oApp As TCommonApplicationLib, ByVal bComboBoxFillItems As Boolean)
            ' Passes the application object and the physical table name to the base class, which
            ' provides the Fields collection used below.
            MyBase.New(oApp, "Sys_MsgSetting")
            With Fields
                ' Enabled is stored as an integer but offered as a yes/no choice built from the
                ' lbeYesNo members.
                With .AddNumericField("Enabled", "启用系统短信功能", lbnDataAccess.MyNumericDataType.efInt, 0, 0)
                    .ComboBoxFillItems.Add(lbeYesNo.是, "是", "")
                    .ComboBoxFillItems.Add(lbeYesNo.否, "否", "")
                End With
                ' The fixed item 0 stands for the default supplier, matching the record's initial
                ' MsgSupplierID of 0.
                With .AddNumericField("MsgSupplierID", "短信供应商", lbnDataAccess.MyNumericDataType.efRefTo, 0, 0)
                    .ComboBoxFillItems.Add(0, "缺省短信供应商", "")
                End With
                .AddTextField("MsgAccountNo", "短信帐户", 35)
                .AddTextField("MsgAccountPwd", "短信密码", 35)
                .AddNumericField("MsgUnitPrice", "短信单价", lbnDataAccess.MyNumericDataType.efSingle, 0, 0)
            End With
            ' Puts an editable check-box column first in this table's grid.
            With Me.GridOpArgs
                .InsertCheckedColumnAtFirst = True
                .EditableCheckedColumn = True
            End With
        End Sub

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbnDataAccess.CUserFuncArgs) As Boolean
        End Function

        Protected Overrides Function OnNewRecord() As lbnDataAccess.TRecordBase
            ' The record is bound to this table instance, so its SyncWithFields reads and writes
            ' this table's Fields.
            Return New CMsgSettingRecord(Me)
        End Function


        Public Overrides Function NewTable() As lbnDataAccess.TTableBase
            ' Builds a fresh table of the same kind on the same application object, always with
            ' combo box items requested.
            Return New CMsgSettingTbl(App, True)
        End Function

        Public Class CMsgSettingRecord
            Inherits TMainTableRecord
            '==== 字段开始 =====
            Public Enabled As lbeYesNo = lbeYesNo.否         '启用系统短信功能
            Public MsgSupplierID As Integer = 0               '短信供应商
            Public MsgAccountNo As String = ""              '短信帐户
            Public MsgAccountPwd As String = ""             '短信密码
            ''' <summary>
            ''' 0.1 is the starting price for a new record; after a load this holds whatever the
            ''' column returned.
            ''' </summary>
            Public MsgUnitPrice As Single = 0.1             '短信单价
            '==== 字段结束 =====


            Public Sub New(ByVal oTable As lbnDataAccess.TTableBase)
                MyBase.New(oTable)
            End Sub

            Overridable Function CanChangeState() As Boolean
                Return True
            End Function

            Function GetMsgUnitPrice() As Single
                ' A stored price of exactly zero counts as unset: 0 gives 0.1, while 0.05 or a
                ' negative value is returned unchanged.
                If Me.MsgUnitPrice = 0.0 Then
                    Return 0.1
                Else
                    Return Me.MsgUnitPrice
                End If
            End Function

            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                ' The base sync runs first, then this override handles the five settings columns.
                MyBase.SyncWithFields(bRecordToField)
                With Table.Fields
                    ' True pushes the record's values into the table fields, and False pulls them
                    ' back. Under Option Strict Off, each Value is converted late-bound to the
                    ' enum, integer, string or single field type. Every key must match a name
                    ' registered in the constructor.
                    If bRecordToField Then
                        '==== 字段开始 =====
                        .Item("Enabled").Value = Enabled
                        .Item("MsgSupplierID").Value = MsgSupplierID
                        .Item("MsgAccountNo").Value = MsgAccountNo
                        .Item("MsgAccountPwd").Value = MsgAccountPwd
                        .Item("MsgUnitPrice").Value = MsgUnitPrice
                        '==== 字段结束 =====
                    Else
                        '==== 字段开始 =====
                        Me.Enabled = .Item("Enabled").Value
                        Me.MsgSupplierID = .Item("MsgSupplierID").Value
                        Me.MsgAccountNo = .Item("MsgAccountNo").Value
                        Me.MsgAccountPwd = .Item("MsgAccountPwd").Value
                        Me.MsgUnitPrice = .Item("MsgUnitPrice").Value
                        '==== 字段结束 =====
                    End If
                End With
            End Sub

            Public Overrides Sub GenerateValuesForNewRecord()
                ' The field initializers already supply the new-record defaults, so nothing is
                ' added beyond the base class.
                MyBase.GenerateValuesForNewRecord()
            End Sub

            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub
        End Class

    End Class

End Namespace
