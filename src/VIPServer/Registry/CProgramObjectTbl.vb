' Defines the VIP_ProgramObject table, where each row holds one database object (a stored
' procedure, view or SQL command) with separate SQL text for MSSql, Firebird and Oracle and an
' enabled or disabled state. The nested record class keeps those columns as typed public fields
' and copies them to and from the table's field list in SyncWithFields. It also gives a new record
' an ObjectID one above the table's current maximum. List queries fetch only the four short
' columns and leave out the three 2048-character texts.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace VIPServer.Registry

'系统过程定义表,记录同一个过程在不同的数据库的实现方法
Public Class CProgramObjectTbl
    Inherits TVIPCardTable

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "VIP_ProgramObject")
        TableText = "系统视图过程表"
        Dim oField As TField
        With Fields
            ' ObjectID is the primary key; a new record without one gets a value in
            ' GenerateValuesForNewRecord.
            .AddNumericField("ObjectID", "对象ID", MyNumericDataType.Int, 0, 0).IsPrimaryKey = True
            .AddTextField("ObjectName", "对象名称", 100)
            oField = .AddNumericField("XType", "对象类型", MyNumericDataType.TinyInt, 0, 0)
            ' Each combo item pairs a stored enum value with its display label; XType itself is
            ' stored as a TinyInt.
            oField.ComboBoxFillItems.Add(Enums.lbeDBObjType.StoreProcedure, "存储过程", "")
            oField.ComboBoxFillItems.Add(Enums.lbeDBObjType.View, "视图", "")
            oField.ComboBoxFillItems.Add(Enums.lbeDBObjType.SqlCommand, "Sql命令", "")
            oField = .AddNumericField("State", "状态", MyNumericDataType.TinyInt, 0, 0)
            oField.ComboBoxFillItems.Add(Enums.lbeState.Enabled, "启用", "")
            oField.ComboBoxFillItems.Add(Enums.lbeState.Disabled, "停用", "")
            ' The three engine texts are hidden in the grid and are also left out of the column
            ' list returned by OnGetFieldList.
            .AddTextField("MSSqlText", "MSSql", 2048).ShowInGrid = False
            .AddTextField("FirebirdText", "Firebird", 2048).ShowInGrid = False
            .AddTextField("OracleText", "Oracle", 2048).ShowInGrid = False
        End With
    End Sub

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
        Return False
    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        ' Supplies the nested record type, so records from this table carry the typed fields
        ' below.
        Return New CProgramObjectRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        ' Builds a fresh table with the same application object, so it starts with the same field
        ' layout from the constructor.
        Return New CProgramObjectTbl(Me.App)
    End Function

    Public Overrides Function OnGetFieldList(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
        ' The list is fixed whatever oFields or sTableAlias hold, so rows read through it carry no
        ' MSSqlText, FirebirdText or OracleText.
        Return "ObjectID,XType,State,ObjectName"
    End Function

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Return MyBase.OnGetWhereSegment_SelectAll()
    End Function

    Public Class CProgramObjectRecord
        Inherits TVIPCardRecord
        '对象ID
        Public ObjectID As Integer = 0
        '对象名称
        Public ObjectName As String = ""
        '类型
        Public XType As Enums.lbeDBObjType = Enums.lbeDBObjType.View
        '状态
        Public State As Enums.lbeState = Enums.lbeState.Enabled
        'MSSQL文本
        Public MSSqlText As String = ""
        'Firebird
        Public FirebirdText As String = ""
        'Oracle
        Public OracleText As String = ""
        '注册ID
        Public RegisterID As Integer = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                ' True writes the record's fields into the table fields. False reads them back
                ' through CInt, CStr and CType, so a value that cannot convert, such as DBNull,
                ' throws.
                If bRecordToField Then
                    .Item("ObjectID").Value = ObjectID
                    .Item("ObjectName").Value = ObjectName
                    .Item("XType").Value = XType
                    .Item("State").Value = State
                    .Item("MSSqlText").Value = MSSqlText
                    .Item("FirebirdText").Value = FirebirdText
                    .Item("OracleText").Value = OracleText
                Else
                    ObjectID = CInt(.Item("ObjectID").Value)
                    ObjectName = CStr(.Item("ObjectName").Value)
                    XType = CType(.Item("XType").Value, VIPCardLibrary.Enums.lbeDBObjType)
                    State = CType(.Item("State").Value, VIPCardLibrary.Enums.lbeState)
                    MSSqlText = CStr(.Item("MSSqlText").Value)
                    FirebirdText = CStr(.Item("FirebirdText").Value)
                    OracleText = CStr(.Item("OracleText").Value)
                End If
            End With
        End Sub

        'GenerateValuesForNewRecord, GenerateValuesForModify: 为保存而需要的信息进行调整（UI界面可能没有这些项的操作）
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' An ObjectID of 1 or more is kept; otherwise, if the current maximum is 7, the new
            ' record gets 8.
            If ObjectID < 1 Then ObjectID = CInt(Me.Table.GetMaxID("ObjectID") + 1)
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub

    End Class

End Class

End Namespace
