' Defines the Sys_LtdInfo table holding a company's name, web address, phone number and four file
' IDs for its logo and icons. The nested record maps these seven columns to and from the table's
' field list. It also turns LogoFileID and SmallIconFileID into an Image and an Icon through
' CFileTbl.
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys
    Public Class CLtdInfoTbl
        Inherits TVIPCardTable

        ''' <summary>
        ''' The four *FileID members hold IDs resolved by CFileTbl. Only the logo and the small icon
        ''' have accessors here; the middle and big icon IDs are stored only.
        ''' </summary>
        Public Class CLtdInfoRecord
            Inherits TVIPCardRecord
            Public LtdName As String = ""
            Public LtdURL As String = ""
            Public LtdPhoneNo As String = ""
            Public LogoFileID As Int64 = 0
            Public SmallIconFileID As Int64 = 0
            Public MiddleIconFileID As Int64 = 0
            Public BigIconFileID As Int64 = 0

            ''' <summary>
            ''' Passes the record's App and LogoFileID to CFileTbl.gImageFromFileID. What comes back
            ''' for an ID of 0 depends on that method.
            ''' </summary>
            Function GetLogoImage() As Image
                Return CFileTbl.gImageFromFileID(App, LogoFileID)
            End Function
            Function GetSmallIcon() As Icon
                Return CFileTbl.gIconFromFileID(App, SmallIconFileID)
            End Function

            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
            End Sub

            ''' <summary>
            ''' True copies all seven members into the field list; False reads them back. The base
            ''' call runs first for inherited members.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                Dim oFieldList As TFieldList = Table.Fields
                With oFieldList
                    If bRecordToField Then
                        .Item("LtdName").Value = Me.LtdName
                        .Item("LtdURL").Value = Me.LtdURL
                        .Item("LtdPhoneNo").Value = Me.LtdPhoneNo
                        .Item("LogoFileID").Value = Me.LogoFileID
                        .Item("SmallIconFileID").Value = Me.SmallIconFileID
                        .Item("MiddleIconFileID").Value = Me.MiddleIconFileID
                        .Item("BigIconFileID").Value = Me.BigIconFileID
                    Else
                        Me.LtdName = .Item("LtdName").Value
                        Me.LtdURL = .Item("LtdURL").Value
                        Me.LtdPhoneNo = .Item("LtdPhoneNo").Value
                        Me.LogoFileID = .Item("LogoFileID").Value
                        Me.SmallIconFileID = .Item("SmallIconFileID").Value
                        Me.MiddleIconFileID = .Item("MiddleIconFileID").Value
                        Me.BigIconFileID = .Item("BigIconFileID").Value
                    End If
                End With
            End Sub
            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
            End Sub
            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub
        End Class

        ''' <summary>
        ''' No field here is marked IsPrimaryKey. The four file ID columns are 8-byte integers to
        ''' match the Int64 members.
        ''' </summary>
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp, "Sys_LtdInfo")
            Me.TableText = "代理公司信息表"
            With Me.Fields
                .AddTextField("LtdName", "公司名称", 100)
                .AddTextField("LtdURL", "会司网址", 100)
                .AddTextField("LtdPhoneNo", "会司联系电话", 20)
                .AddNumericField("LogoFileID", "Logo图标", MyNumericDataType.mntInteger8)
                .AddNumericField("SmallIconFileID", "小图标", MyNumericDataType.mntInteger8)
                .AddNumericField("MiddleIconFileID", "MiddleIconFileID", MyNumericDataType.mntInteger8)
                .AddNumericField("BigIconFileID", "BigIconFileID", MyNumericDataType.mntInteger8)
            End With
        End Sub

        Public Overrides Function GenValuesForRecAddModify(sender As Object, e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
            Return False
        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CLtdInfoTbl.CLtdInfoRecord(Me)
        End Function
        ''' <summary>
        ''' Builds a fresh table with the same App through the only constructor.
        ''' </summary>
        Public Overrides Function NewTable() As TTableBase
            Return New CLtdInfoTbl(Me.App)
        End Function
    End Class

End Namespace
