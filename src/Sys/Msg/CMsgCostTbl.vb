' Describes the Sys_MsgCost table to the base table class. The key is made of two integers,
' RegisterID and LineNbr, and there are four text columns of up to 35 characters plus the fields
' that AddInsertModifyTimeFds adds. The nested record class mirrors those columns as public
' fields. Its SyncWithFields copies them between the record and the table's field collection, in
' the direction chosen by its flag. NewTable and OnNewRecord let base code create fresh instances
' of these two types. EmptyTable issues an unfiltered delete, and EmptyByOwner only calls it.
Imports System
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace Sys.Msg

'///###########################################################
Public Class CMsgCostTbl
    Inherits lbDataAccessHelper.lbnDataAccess.TTableBase

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_MsgCost")
        Dim oField As lbDataAccessHelper.lbnDataAccess.TField

        With Me.Fields
            ' Both RegisterID and LineNbr are marked as primary key, so a row is identified by the
            ' pair, and both are hidden from grids.
            oField = .AddNumericField("RegisterID", "RegisterID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.myTypeInt32, 0, 0)
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False
            oField = .AddNumericField("LineNbr", "LineNbr", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.myTypeInt32, 0, 0)
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False

            ' All four values are stored as text, so amounts, counts and prices are not parsed or
            ' calculated here.
            oField = .AddTextField("TypeText", "类型", 35)
            oField = .AddTextField("AmountText", "预存金额", 35)
            oField = .AddTextField("MsgCountText", "短信条数", 35)
            oField = .AddTextField("UnitPriceText", "折后单价", 35)

            Me.AddInsertModifyTimeFds()
        End With

    End Sub
    ''' <summary>
    ''' The body is empty, so the function returns the Boolean default, False.
    ''' </summary>
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean


    End Function

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMsgCostnRecord(Me)
    End Function
    Public Overrides Function NewTable() As lbnDataAccess.TTableBase
        Dim oNewTable As CMsgCostTbl
        oNewTable = New CMsgCostTbl(Me.App)
        Return oNewTable
    End Function
    ''' <summary>
    ''' This clears the whole table, not just one owner's rows, because it only delegates to
    ''' EmptyTable.
    ''' </summary>
    Public Sub EmptyByOwner()
        Me.EmptyTable()

    End Sub
    ''' <summary>
    ''' The command is the DB's DeleteHead followed by the table name with no WHERE segment, run as
    ''' plain text with no parameters. It returns True without checking the result.
    ''' </summary>
    Public Overrides Function EmptyTable() As Boolean
        Dim sCmd2nd As String
        sCmd2nd = Me.DB.DeleteHead & " " & Me.TableName
        Me.DB.NonQuery(sCmd2nd, CommandType.Text, Nothing)
        Return True
    End Function
    ''' <summary>
    ''' An empty segment adds no filter of this table's own.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_DeleteAll() As String
        Return ""
    End Function
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Return ""
    End Function

    Public Class CMsgCostnRecord
        Inherits TRecordBase


        Public RegisterID As Integer = 0
        Public LineNbr As Integer = 0

        Public TypeText As String = ""
        Public AmountText As String = ""
        Public MsgCountText As String = ""
        Public UnitPriceText As String = ""

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub
        ''' <summary>
        ''' If bRecordToField is True, the record's values are written into the table's Fields;
        ''' otherwise they are read back. The Item names must match those added in the table
        ''' constructor exactly.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            Dim oFields = Me.Table.Fields
            If bRecordToField = True Then
                With Me
                    ' Both RegisterID and LineNbr of the key are synced in either
                    ' direction.
                    oFields.Item("RegisterID").Value = Me.RegisterID
                    oFields.Item("LineNbr").Value = Me.LineNbr

                    oFields.Item("TypeText").Value = Me.TypeText
                    oFields.Item("AmountText").Value = Me.AmountText
                    oFields.Item("MsgCountText").Value = Me.MsgCountText
                    oFields.Item("UnitPriceText").Value = Me.UnitPriceText

                End With
            Else
                With Me
                    .RegisterID = oFields.Item("RegisterID").Value
                    .LineNbr = oFields.Item("LineNbr").Value


                    .TypeText = oFields.Item("TypeText").Value
                    .AmountText = oFields.Item("AmountText").Value
                    .MsgCountText = oFields.Item("MsgCountText").Value
                    .UnitPriceText = oFields.Item("UnitPriceText").Value

                End With
            End If
            oFields = Nothing

        End Sub
        ''' <summary>
        ''' After the base generates its values, RegisterID is reset to 0, and
        ''' GenerateValuesForModify does the same for modified records.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            RegisterID = 0
        End Sub

        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
            RegisterID = 0
        End Sub

    End Class

End Class
'///###########################################################

End Namespace
