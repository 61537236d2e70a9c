' Builds a client-registration table on top of CRegistryTbl by replacing the inherited field list
' with its own schema in the constructor, then registering a unique constraint on RegAccountID.
' The schema has a hidden integer primary key, five length-limited text fields, two date fields
' and the insert/modify time fields. The factory overrides create CRegistryRecord rows and fresh
' copies of this table. Queries are ordered by account, and both where-segment overrides return an
' empty segment.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities




Namespace VIPServer.Registry
    Public Class CRegistryClientTbl
        Inherits CRegistryTbl


        Public Sub New(ByVal oApp As TApplicationBase)
            MyBase.New(oApp)

            With Me.Fields
                ' Clearing first drops any fields the base constructor defined, so the schema is
                ' exactly the fields added below.
                .Clear()
                Dim f As TField
                f = .AddNumericField("RegisterID", "注册编号", MyNumericDataType.MyInt, 0, 0)
                f.IsPrimaryKey = True : f.ShowInGrid = False


                f = .AddTextField("RegAccountID", "登录帐号", 70)
                f = .AddTextField("RegWorkNo", "管理工号", 25)
                f = .AddTextField("RegPassword", "管理密码", 25)
                f = .AddTextField("CompanyName", "企业名称", 70)
                f = .AddTextField("ContactPerson", "联系人", 35)
                f = .AddDateTimeField("RegDate", "注册日期", False)
                f = .AddDateTimeField("Cut_Off_Date", "终止日期", False)

                Me.AddInsertModifyTimeFds()
            End With

            'Add Unique Constraint 
            Dim oUnique As New CUniqueConstraint(Me, "RegAccountID")
            Me.UniqueConstraints.AddObject(oUnique, -1)
        End Sub

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            Dim oRec As New CRegistryRecord(Me)
            Return oRec
        End Function

        Public Overrides Function NewTable() As TTableBase
            ' The copy is built with the same App, so its constructor rebuilds this same schema
            ' and constraint.
            Dim oTbl As New CRegistryClientTbl(App)
            Return oTbl
        End Function

        Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
            ' The ordering is fixed, so the passed field list and table alias are ignored.
            Return "RegAccountID"
        End Function

        Public Overrides Function OnGetWhereSegment_DeleteAll() As String
            Return ""
        End Function

        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            Return ""
        End Function
    End Class
End Namespace
