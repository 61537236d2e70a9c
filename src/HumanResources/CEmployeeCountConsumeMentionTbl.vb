Imports lbDataAccessHelper.lbnDataAccess

Namespace HumanResources
''' <summary>
''' 员工计次消费提成比例设定表: the commission rates for count consumption. The table
''' (Human_EmployeeCntCsmMention) has the same columns and rules as the consumption rates, so
''' loading and Find come from CEmployeeConsumeMentionTbl.
''' </summary>
Public Class CEmployeeCountConsumeMentionTbl
    Inherits CEmployeeConsumeMentionTbl

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Human_EmployeeCntCsmMention")
        TableText = "员工计次消费提成比例设定"
    End Sub

    Public Overrides Function NewTable() As TTableBase
        Return New CEmployeeCountConsumeMentionTbl(App)
    End Function
End Class
End Namespace
