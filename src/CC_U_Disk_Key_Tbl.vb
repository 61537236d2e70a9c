' Defines the VIP_UDiskKey table, keyed by the UKey text field, with a software key, start and
' cut-off dates, an edition code and four hidden spare integers. The table constructor registers
' the field schema, and OnNewRecord gives the base framework a typed CUDiskKeyRecord. That
' record's SyncWithFields copies values between its public members and the table's fields in
' either direction. Field names in SyncWithFields must match those registered in the constructor,
' because lookups go by name.
Imports lbDataAccessHelper.lbnDataAccess

Public Class CServerUserTbl
End Class

Namespace VIPServer.Registry

Public Class CUDiskKeyTbl
    Inherits TVIPCardTable
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "VIP_UDiskKey")
        Me.TableText = "客户段菜单文件名"
        With Me.Fields
            Dim fldTemp As TField
            ' UKey is the only field marked as primary key, so each row is identified by this
            ' 50-character text alone.
            fldTemp = .AddTextField("UKey", "盘序列号", 50)
            fldTemp.IsPrimaryKey = True
            fldTemp = .AddTextField("SoftwareKey", "软件Key", 50)
            fldTemp = .AddDateTimeField("StartDate", "启用日期", False)
            fldTemp = .AddDateTimeField("CutOffDate", "终止日期", False)
            ' Spare1 holds the edition code; its combo box maps stored values 0, 1 and 2 to three
            ' edition names, so a stored 1 displays as 豪华版.
            fldTemp = .AddNumericField("Spare1", "版本号", MyNumericDataType.[Integer], 0, 0)
            fldTemp.ShowInGrid = True
            fldTemp.ComboBoxFillItems.Add(0, "专业版", "")
            fldTemp.ComboBoxFillItems.Add(1, "豪华版", "")
            fldTemp.ComboBoxFillItems.Add(2, "直销版", "")

            ' Spare2 through Spare5 are registered with zero defaults but hidden from the grid.
            fldTemp = .AddNumericField("Spare2", "Spare2", MyNumericDataType.[Integer], 0, 0)
            fldTemp.ShowInGrid = False
            fldTemp = .AddNumericField("Spare3", "Spare3", MyNumericDataType.[Integer], 0, 0)
            fldTemp.ShowInGrid = False
            fldTemp = .AddNumericField("Spare4", "Spare4", MyNumericDataType.[Integer], 0, 0)
            fldTemp.ShowInGrid = False
            fldTemp = .AddNumericField("Spare5", "Spare5", MyNumericDataType.[Integer], 0, 0)
            fldTemp.ShowInGrid = False
        End With
    End Sub

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

    End Function

#Region "New Record"
    ''' <summary>
    ''' The base table calls this factory for new rows, so they get a record typed for this table's
    ''' fields.
    ''' </summary>
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CUDiskKeyRecord(Me)
    End Function
    Public Class CUDiskKeyRecord
        Inherits TVIPCardRecord
#Region "Field Mapping"
        Public UKey As String
        Public SoftwareKey As String
        Public StartDate As Date
        Public CutOffDate As Date
        Public Spare1 As Integer
        Public Spare2 As Integer
        Public Spare3 As Integer
        Public Spare4 As Integer
        Public Spare5 As Integer
#End Region
        Public Sub New(ByVal oTable As TTableBase)
            ' The passed table is cast to TVIPCardTable, so a table of any other type fails here
            ' with a cast error.
            MyBase.New(CType(oTable, TVIPCardTable))
            '初始化为0默认值,少处理一些麻烦
            UKey = ""
            SoftwareKey = ""
            StartDate = CFormat.ZeroDate
            CutOffDate = CFormat.ZeroDate
            Spare1 = 0
            Spare2 = 0
            Spare3 = 0
            Spare4 = 0
            Spare5 = 0
        End Sub
#Region "Syncrhonize Values between Record and Appropriate Fields"
        ''' <summary>
        ''' Copies all nine values in the given direction: True writes record members into table
        ''' fields, and False reads them back. The base sync runs first.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Me.Table.Fields
                If bRecordToField Then

                    .Item("UKey").Value = UKey
                    .Item("SoftwareKey").Value = SoftwareKey
                    .Item("StartDate").Value = StartDate
                    .Item("CutOffDate").Value = CutOffDate
                    .Item("Spare1").Value = Spare1
                    .Item("Spare2").Value = Spare2
                    .Item("Spare3").Value = Spare3
                    .Item("Spare4").Value = Spare4
                    .Item("Spare5").Value = Spare5

                Else 'field to record
                    ' Reading back assumes each field holds a convertible value; a DBNull or
                    ' non-numeric text makes CStr, CDate or CInt throw.
                    UKey = CStr(.Item("UKey").Value)
                    SoftwareKey = CStr(.Item("SoftwareKey").Value)

                    StartDate = CDate(.Item("StartDate").Value)
                    CutOffDate = CDate(.Item("CutOffDate").Value)
                    Spare1 = CInt(.Item("Spare1").Value)
                    Spare2 = CInt(.Item("Spare2").Value)
                    Spare3 = CInt(.Item("Spare3").Value)
                    Spare4 = CInt(.Item("Spare4").Value)
                    Spare5 = CInt(.Item("Spare5").Value)
                End If
            End With
        End Sub
#End Region
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()

        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()

        End Sub
    End Class
#End Region
#Region "New Table"
    ''' <summary>
    ''' Returns a fresh table on the same application object, with its own field list rebuilt by the
    ''' constructor.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New CUDiskKeyTbl(Me.App)
    End Function
#End Region
#Region "Get Missing Key Components"
    ''' <summary>
    ''' Orders rows newest first by Insert_Date and ignores the field list and alias passed in.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As lbDataAccessHelper.lbnDataAccess.TFieldList, ByVal sTableAlias As String) As String
        Return "Insert_Date desc"
    End Function
#End Region
End Class
End Namespace
