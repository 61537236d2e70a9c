Imports lbDataAccessHelper.lbnDataAccess

Namespace Sys.Msg
''' <summary>
''' 信息模板表: the texts a message task sends (CMsgTaskTbl.MsgTemplateID), with keywords such as
''' "{kw}" filled per recipient.
''' </summary>
Public Class CMsgTemplateTbl
    Inherits TVIPCardTable

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_MsgTemplate")
        TableText = "信息模板"
        With Fields
            ' The template ID is the key and is hidden from grids.
            With .AddNumericField("MsgTemplateID", "模板编号", MyNumericDataType.Integer, 0, 0)
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            ' The type is stored as a Byte with three labelled values: normal, member and system
            ' template. Other stored values have no item.
            With .AddNumericField("TemplateType", "模板类型", MyNumericDataType.Byte, 0, 0)
                .ComboBoxFillItems.Add(lbeMsgTemplateType.NormalTemplate, "普通模板")
                .ComboBoxFillItems.Add(lbeMsgTemplateType.MemberTemplate, "会员模板")
                .ComboBoxFillItems.Add(lbeMsgTemplateType.SysTemplate, "系统模板")
            End With
            .AddTextField("TemplateName", "模板名称", 50).IsAllowNull = False
            ' The text, with its keywords, holds up to 500 characters. Both the name and the text
            ' are required.
            .AddTextField("TemplateText", "模板内容", 500).IsAllowNull = False
        End With
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CMsgTemplateRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        Return New CMsgTemplateTbl(App)
    End Function

    Public Class CMsgTemplateRecord
        Inherits TVIPCardRecord
        Public MsgTemplateID As Integer = 0
        ''' <summary>
        ''' A new template starts as a normal template.
        ''' </summary>
        Public TemplateType As lbeMsgTemplateType = lbeMsgTemplateType.NormalTemplate
        Public TemplateName As String = ""
        Public TemplateText As String = ""

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
        End Sub
        ''' <summary>
        ''' True writes the four members into the fields. False reads them back, turning the stored
        ''' Byte into lbeMsgTemplateType. The base members are synced first.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("MsgTemplateID").Value = MsgTemplateID
                    .Item("TemplateType").Value = TemplateType
                    .Item("TemplateName").Value = TemplateName
                    .Item("TemplateText").Value = TemplateText
                Else
                    MsgTemplateID = .Item("MsgTemplateID").Value
                    TemplateType = .Item("TemplateType").Value
                    TemplateName = .Item("TemplateName").Value
                    TemplateText = .Item("TemplateText").Value
                End If
            End With
        End Sub
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' Only an ID below 1 is replaced, with the GetMaxID result plus 1. For example, 20
            ' gives 21.
            If MsgTemplateID < 1 Then MsgTemplateID = Table.GetMaxID("MsgTemplateID") + 1
        End Sub
    End Class
End Class
End Namespace
