Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sales
''' <summary>
''' 时段资料表 (Sales_ShopTimeFrameH): a named time frame of one kind (special dates, or every year,
''' month or week); its lines (CTimeFrameDTbl) give the periods and their factors.
''' </summary>
Public Class CTimeFrameHTbl
    Inherits TMainTable

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sales_ShopTimeFrameH")
        TableText = "时段资料"
        With Fields
            Dim oField As TField
            oField = .AddNumericField("TimeFrameID", "TimeFrameID", MyNumericDataType.Integer, 0, 0)
            ' TimeFrameID is the key and is hidden in the grid. GenerateValuesForNewRecord fills
            ' it when a new record has none.
            oField.IsPrimaryKey = True
            oField.ShowInGrid = False
            oField = .AddTextField("TFName", "时段名称", 50)
            ' Every time frame must have a name.
            oField.IsAllowNull = False
            oField = .AddNumericField("TimeFrameType", "时段类型", MyNumericDataType.Byte, 0, 0)
            ' The four kinds listed here decide which period fields of a CTimeFrameDRecord line
            ' are checked in IsMatched.
            oField.ComboBoxFillItems.Add(lbeTimeFrameType.SpecialDate, "特定日期")
            oField.ComboBoxFillItems.Add(lbeTimeFrameType.EveryYear, "每年")
            oField.ComboBoxFillItems.Add(lbeTimeFrameType.EveryMonth, "每月")
            oField.ComboBoxFillItems.Add(lbeTimeFrameType.EveryWeek, "每周")
            oField = .AddTextField("Note", "备注", 100)
        End With
        ' The lines of a deleted time frame are deleted with it.
        OnAddChildTable(New CTimeFrameDTbl(oApp, Nothing))
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CTimeFrameHRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        ' The copy is a fresh header table that shares only the App.
        Return New CTimeFrameHTbl(App)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    Public Class CTimeFrameHRecord
        Inherits TMainTableRecord
        Public TimeFrameID As Integer = 0
        Public TFName As String = ""
        Public TimeFrameType As lbeTimeFrameType = lbeTimeFrameType.SpecialDate
        Public Note As String = ""

        Public Sub New(ByVal oTable As CTimeFrameHTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' When bRecordToField is True, the members are copied into the fields. When it is False,
        ''' they are read back. TimeFrameType comes back from a Byte column into the enum.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("TimeFrameID").Value = TimeFrameID
                    .Item("TFName").Value = TFName
                    .Item("TimeFrameType").Value = TimeFrameType
                    .Item("Note").Value = Note
                Else
                    TimeFrameID = .Item("TimeFrameID").Value
                    TFName = .Item("TFName").Value
                    TimeFrameType = .Item("TimeFrameType").Value
                    Note = .Item("Note").Value
                End If
            End With
        End Sub

        ''' <summary>
        ''' The base values are generated first. After that, the ID is filled in only when the
        ''' record has none.
        ''' </summary>
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' An ID below 1 is replaced by the value GetMaxIDExtend returns for the TimeFrameID
            ' column, while an ID of 1 or more is kept.
            If TimeFrameID < 1 Then TimeFrameID = Table.GetMaxIDExtend("TimeFrameID")
        End Sub
    End Class
End Class
End Namespace
