Imports lbDataAccessHelper.lbnDataAccess

Namespace VIPServer.Registry
''' <summary>
''' 行业表: the trades a merchant can register under, kept once for the whole system (RegisterID
''' 0), each with the kind of goods it sells.
''' </summary>
Public Class CProfessionTbl
    Inherits TVIPCardTable

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "VIP_Profession")
        ' Every row of this table belongs to register 0, so IsServiceProfession finds the same
        ' trades whichever merchant's register it is called from.
        ChangeRegisterID(0)
        TableText = "行业表"
        With Fields
            ' ProfessionID is the only key, so a record with just ProfessionID set can load its
            ' detail, as IsServiceProfession does.
            With .AddNumericField("ProfessionID", "行业编号", MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
            End With
            .AddTextField("ProfessionName", "行业名称", 70).IsAllowNull = False
            ' The column is stored as a byte. IsServiceProfession counts every value other than
            ' NormalProduct as a service trade, so Both counts too.
            With .AddNumericField("ProfessionType", "行业类型", MyNumericDataType.Byte, 0, 0)
                .ComboBoxFillItems.Add(lbeProfessionType.NormalProduct, "普通产品")
                .ComboBoxFillItems.Add(lbeProfessionType.ServiceProduct, "服务项目")
                .ComboBoxFillItems.Add(lbeProfessionType.Both, "产品及服务")
            End With
            With .AddNumericField("ProfessionState", "状态", MyNumericDataType.Byte, 0, 0)
                .ComboBoxFillItems.Add(lbeProfessionState.新建, "新建")
                .ComboBoxFillItems.Add(lbeProfessionState.修改中, "修改中")
                .ComboBoxFillItems.Add(lbeProfessionState.已完成, "已完成")
            End With
        End With
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CProfessionRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        Return New CProfessionTbl(App)
    End Function

    ''' <summary>The trades as ProfessionID/ProfessionName items, by ID.</summary>
    Public Function ProfessionIDComboBoxFillItems() As TIntKeyValueList
        Dim oDataTbl As DataTable = SelectDB.GetDataTable(GetSelectAllSql("ProfessionID,ProfessionName"))
        DB.DisplayErrorMsgIfExist()
        ' With ByKey sorting and no duplicate keys, each Add inserts in ascending ID order. A
        ' repeated ProfessionID replaces its earlier text. For example, rows with IDs 3, 1, 2 come
        ' out as 1, 2, 3.
        Dim oList As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKey, False)
        For i As Integer = 0 To oDataTbl.Rows.Count - 1
            oList.Add(oDataTbl.Rows(i).Item("ProfessionID"), NZZ(oDataTbl.Rows(i).Item("ProfessionName")))
        Next
        Return oList
    End Function

    Public Class CProfessionRecord
        Inherits TVIPCardRecord
        Public ProfessionID As Integer = 0
        Public ProfessionName As String = ""
        Public ProfessionType As lbeProfessionType = lbeProfessionType.NormalProduct
        Public ProfessionState As lbeProfessionState = lbeProfessionState.新建

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub
        ''' <summary>
        ''' The base moves its own fields first. True copies these four members into the table's
        ''' field buffer, and False reads them back from it, so both branches must name the same
        ''' columns.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("ProfessionID").Value = ProfessionID
                    .Item("ProfessionName").Value = ProfessionName
                    .Item("ProfessionType").Value = ProfessionType
                    .Item("ProfessionState").Value = ProfessionState
                Else
                    ProfessionID = .Item("ProfessionID").Value
                    ProfessionName = .Item("ProfessionName").Value
                    ProfessionType = .Item("ProfessionType").Value
                    ProfessionState = .Item("ProfessionState").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
