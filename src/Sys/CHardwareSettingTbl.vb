Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums

Namespace Sys
''' <summary>
''' 硬件设置表: one line per attached device (ticket printer, customer display) with the serial port
''' it is on. THardwareContainer keeps line 0.
''' </summary>
Public Class CHardwareSettingTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' The table is keyed by LineNumber alone, so each line is one device entry.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "VIP_HardwareSetting")
        TableText = "硬件设置"
        With Fields
            With .AddNumericField("LineNumber", "行号", MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            With .AddNumericField("HardwareType", "硬件类型", MyNumericDataType.Byte, 0, 0)
                ' HardwareType is stored as a byte, and the combo offers exactly these two device
                ' kinds.
                .ComboBoxFillItems.Add(lbeHardwareType.小票打印机, "小票打印机")
                .ComboBoxFillItems.Add(lbeHardwareType.顾客显示屏, "顾客显示屏")
            End With
            With .AddNumericField("ComPort", "串口", MyNumericDataType.Byte, 0, 0)
                ' One item is added for each member of lbeCOMPort, labelled with the member's
                ' name, so a port added to the enum shows up here with no other change.
                For Each ePort As lbeCOMPort In [Enum].GetValues(GetType(lbeCOMPort))
                    .ComboBoxFillItems.Add(ePort, ePort.ToString())
                Next
            End With
            ' BaudRate has no item list; the record's default of 9600 supplies the value for a new
            ' line.
            .AddNumericField("BaudRate", "波特率", MyNumericDataType.Integer, 0, 0)
            With .AddNumericField("Enabled", "启用", MyNumericDataType.Byte, 0, 0)
                ' Enabled is stored as 0 or 1 and shown as 否 or 是.
                .ComboBoxFillItems.Add(0, "否")
                .ComboBoxFillItems.Add(1, "是")
            End With
        End With
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CHardwareSettingRecord(Me)
    End Function
    ''' <summary>
    ''' The copy is built over the same application and table name.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New CHardwareSettingTbl(App)
    End Function

    Public Class CHardwareSettingRecord
        Inherits TVIPCardRecord
        ''' <summary>
        ''' These defaults fill a new line: a ticket printer on COM1 at 9600, not enabled.
        ''' </summary>
        Public LineNumber As Integer = 0
        Public HardwareType As lbeHardwareType = lbeHardwareType.小票打印机
        Public ComPort As lbeCOMPort = lbeCOMPort.COM1
        Public BaudRate As Integer = 9600
        Public Enabled As Byte = 0

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub
        ''' <summary>
        ''' True copies the members into the table's fields and False reads them back; each name
        ''' must match a field added in the constructor, and on reading the stored bytes convert
        ''' implicitly into the enum members.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("LineNumber").Value = LineNumber
                    .Item("HardwareType").Value = HardwareType
                    .Item("ComPort").Value = ComPort
                    .Item("BaudRate").Value = BaudRate
                    .Item("Enabled").Value = Enabled
                Else
                    LineNumber = .Item("LineNumber").Value
                    HardwareType = .Item("HardwareType").Value
                    ComPort = .Item("ComPort").Value
                    BaudRate = .Item("BaudRate").Value
                    Enabled = .Item("Enabled").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
