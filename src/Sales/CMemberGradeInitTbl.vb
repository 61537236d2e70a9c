Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales
''' <summary>
''' 会员初始等级规则: a first top-up of at least MinStoredValueAmount starts a new member at the
''' parent grade.
''' </summary>
Public Class CMemberGradeInitTbl
    Inherits TKeyLineDetailTbl

    ''' <summary>
    ''' The base constructor gets the table name, the parent grade record and "MemberGradeID" as the
    ''' key column, so the rows here hang off the grade passed in. The two fields added below are
    ''' the names SyncWithFields reads and writes.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, "Sales_MemberGradeInit", oParentRecord, "MemberGradeID", "会员级别")
        TableText = "会员初始等级规则"
        With Fields
            .AddNumericField("MinStoredValueAmount", "首次储值达到", MyNumericDataType.Money, 0, 0)
            .AddTextField("Note", "备注", 100)
        End With
    End Sub

    ''' <summary>
    ''' Makes the base table build records of this table's own type, so each record carries the
    ''' public members that SyncWithFields copies.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMemberGradeInitRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        Return New CMemberGradeInitTbl(App, ParentRecord)
    End Function

    Public Class CMemberGradeInitRecord
        Inherits TKeyLineDetailRecord
        ''' <summary>
        ''' Defaults to 0, so a new rule holds no threshold until one is entered.
        ''' </summary>
        Public MinStoredValueAmount As Single = 0
        Public Note As String = ""

        Public Sub New(ByVal oTable As CMemberGradeInitTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' With bRecordToField True the public members are written into the named fields; with
        ''' False the field values are read back. The base call runs first so the inherited key
        ''' columns are copied as well. The names here must match the ones added in the constructor.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("MinStoredValueAmount").Value = MinStoredValueAmount
                    .Item("Note").Value = Note
                Else
                    MinStoredValueAmount = .Item("MinStoredValueAmount").Value
                    Note = .Item("Note").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
