' Describes the owner configuration table for the IC card feature. It has three one-byte fields:
' whether IC cards are enabled, the reader type and the card type. Each field has a 0/1 combo
' list. The nested record mirrors those values as typed members and copies them to or from the
' table's Fields through SyncWithFields, in the direction its flag chooses. The table creates this
' record type in OnNewRecord and a fresh copy of itself in NewTable, and its records refuse
' deletion.
Imports VIPCardLibrary.Enums
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys
''' <summary>
''' 注册人配置表
''' </summary>
Public Class COwnerConfigTbl
    Inherits TVIPCardTable

    #Region "字段值类型 定义"
    ''' <summary>
    '''  IC类型 
    ''' </summary>
    Enum lbeICCardType As Byte
        ''' <summary>
        '''  感应式IC卡 (M1芯片)     
        ''' </summary>
        感应式IC卡_M1芯片 = 0
        ''' <summary>
        '''  接触式IC卡 (4442芯片)    
        ''' </summary>
        接触式IC卡_4442芯片 = 1
    End Enum
    ''' <summary>
    ''' Reader-type codes; 0 and 1 match the two combo items of the ICDeviceType field, just as
    ''' lbeICCardType matches ICCardType.
    ''' </summary>
    Enum lbeICDeviceType As Byte
        ''' <summary>
        ''' 明华R330 
        ''' </summary>
        明华R330 = 0
        Other = 1
    End Enum
    #End Region

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        Me.New(oApp, "Sys_OwnerConfig")
    End Sub
    ''' <summary>
    ''' The table name is a parameter so that a derived table can reuse this three-field layout
    ''' under another name; the public constructor passes Sys_OwnerConfig.
    ''' </summary>
    Protected Sub New(ByVal oApp As TCommonApplicationLib, _
                      ByVal sTableName As String)
        MyBase.New(oApp, sTableName)
        TableText = "注册人配置表"
        With Fields
            Dim oField As TField
            ' Each combo list maps a stored byte to a label; here 0 shows 否 (no) and 1 shows 是
            ' (yes).
            oField = .AddNumericField("AllowICDevice", "启用系统IC卡功能", MyNumericDataType.Bytes1, 0, 0)
            oField.ComboBoxFillItems.Add(0, "否", "")
            oField.ComboBoxFillItems.Add(1, "是", "")

            oField = .AddNumericField("ICDeviceType", "IC卡读卡器类型", MyNumericDataType.Bytes1, 0, 0)
            oField.ComboBoxFillItems.Add(0, "明华R330读卡器", "")
            oField.ComboBoxFillItems.Add(1, "其他读卡器", "")

            oField = .AddNumericField("ICCardType", "IC卡类型", MyNumericDataType.Bytes1, 0, 0)
            oField.ComboBoxFillItems.Add(0, "感应式IC卡 (M1芯片)", "")
            oField.ComboBoxFillItems.Add(1, "接触式IC卡 (4442芯片)", "")
        End With
    End Sub
    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, _
                                                       ByVal e As CUserFuncArgs) As Boolean

        Return Nothing
    End Function
    Protected Overrides Function OnNewRecord() As TRecordBase
        Dim oRecord As New COwnerConfigRecord(Me)
        Return oRecord
    End Function
    Public Overrides Function NewTable() As TTableBase
        Return New COwnerConfigTbl(App)
    End Function
    ''' <summary>
    ''' 获得回收表的主键字段列表
    ''' </summary>
    Public Overrides Function GetRecycleFieldList() As String
        ' Appends the two IC columns to whatever the base list holds, e.g. a base of "A" yields
        ' "A,ICCardType,ICDeviceType".
        Return MyBase.GetRecycleFieldList & ",ICCardType,ICDeviceType"
    End Function

    Public Class COwnerConfigRecord
        Inherits TVIPCardRecord
        Public AllowICDevice As Byte       '是否启用系统IC卡功能
        Public ICCardType As lbeICCardType 'IC类型 
        Public ICDeviceType As lbeICDeviceType 'IC卡读卡器类型

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
            ' False converts to 0 for a Byte, so a new record starts with every setting at code 0:
            ' IC cards off, M1 card, R330 reader.
            AllowICDevice = False
            ICCardType = lbeICCardType.感应式IC卡_M1芯片
            ICDeviceType = lbeICDeviceType.明华R330
        End Sub

        ''' <summary>
        ''' True pushes the members into Table.Fields and False pulls them back; the base call runs
        ''' first so inherited members move in the same direction.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("AllowICDevice").Value = AllowICDevice
                    .Item("ICCardType").Value = ICCardType
                    .Item("ICDeviceType").Value = ICDeviceType
                Else
                    AllowICDevice = .Item("AllowICDevice").Value
                    ICCardType = .Item("ICCardType").Value
                    ICDeviceType = .Item("ICDeviceType").Value
                End If
            End With
        End Sub
        ''' <summary>
        ''' Always False, so the configuration row cannot be deleted through the record.
        ''' </summary>
        Public Overrides Function CanDelete() As Boolean
            Return False
        End Function
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
    End Class
End Class
End Namespace
