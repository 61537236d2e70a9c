' Defines a layout table of four numeric count columns that the summary enquiries pass to their
' base class as the shape of their results. It builds no records of its own, and NewTable creates
' another copy bound to the same application object.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess

Namespace Sales


    '*****************************************************************
    '会员,礼品等汇总使用的格式视图
    '*****************************************************************
    Public Class CCountFormatTbl
        Inherits TVIPCardTable

        '会员数量增加
        '礼品数量增加
        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp, "")
            Me.TableText = "格式化表格使用"
            With Me.Fields
                Dim Fd As lbnDataAccess.TField
                Fd = .AddNumericField("MemberCount", "会员数量")

                Fd = .AddNumericField("GiftCount", "礼品数量")
                Fd = .AddNumericField("UndoCount", "撤销数量")

                Fd = .AddNumericField("ScoreAddedCount", "积分增加数量")



            End With

        End Sub
        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbnDataAccess.CUserFuncArgs) As Boolean


        End Function

        ''' <summary>
        ''' Returning Nothing means this layout never supplies a record object of its own.
        ''' </summary>
        Protected Overrides Function OnNewRecord() As lbnDataAccess.TRecordBase
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds a fresh layout with the same App, so every copy carries the same four fields.
        ''' </summary>
        Public Overrides Function NewTable() As lbnDataAccess.TTableBase
            Return New CCountFormatTbl(Me.App)
        End Function
    End Class

End Namespace
