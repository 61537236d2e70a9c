' Lists member balances and consumption figures together with each member's shop owner for the
' current register, and defines the layout table for that list. The query joins Sales_Member,
' Sales_MemberData and VIP_Users. It leaves out the stored value or score columns when
' MustShareStoredValue or MustShareStoredScore is set. CMemberDataEnquiry is built over a member
' table and a CShopTotalFormatTbl. GetFormatTbl lazily creates the CMemberDataFormatTbl whose
' fields match most selected columns by name.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Namespace Sales
    Public Class CMemberDataEnquiry
        Inherits TSepcialSqlEnquiry
        Private m_MemberDataFormatTbl As CMemberDataFormatTbl

        ''' <summary>
        ''' Created on the first call and reused afterwards, bound to the same App as the main
        ''' table.
        ''' </summary>
        Public Function GetFormatTbl() As CMemberDataFormatTbl
            If Me.m_MemberDataFormatTbl Is Nothing Then
                m_MemberDataFormatTbl = New CMemberDataFormatTbl(Me.App)
            End If
            Return Me.m_MemberDataFormatTbl
        End Function

        Public Sub New(ByVal oMemberTbl As CMemberTbl)
            MyBase.New(oMemberTbl, New CShopTotalFormatTbl(oMemberTbl.App))

            ' The alias must be "a" because the hand-written FROM and WHERE parts refer to
            ' Sales_Member as a.
            oMemberTbl.TableAlias = "a"


        End Sub

        Public ReadOnly Property App() As TCommonApplicationLib
            Get
                Return CType(Me.MainTable.App, TCommonApplicationLib)
            End Get

        End Property


        Protected Overrides Function OnGetSelectAllSql() As String
            Return Me.OnGetSelectedFieldList & vbCrLf & " " & Me.OnGetConnectSegment & vbCrLf & " " & Me.OnGetWhereSegment() & vbCrLf & " " & Me.OnGetGroupBySegment & vbCrLf & " " & Me.OnGetOrderBySegment()

        End Function

        Protected Overrides Function OnGetSelectedFieldList() As String
            Me.MainTable.TableAlias = "a"
            Dim strB As String
            strB = ""
            Dim Sql As String
            Sql = ""
            ' When both share flags are false the list becomes b.StoredValueAmount,
            ' b.StoredScoreQty, b.AccTotalScoreQty followed by the consumption fields; a set flag
            ' drops its columns, leaving an empty list for ConnTwoFieldList to join.
            If Me.App.RegistryInfo.MustShareStoredValue = True Then
                Sql = ""
            Else
                Sql = "b.StoredValueAmount"
            End If
            If Me.App.RegistryInfo.MustShareStoredScore Then
                Sql = mdlFuncs.ConnTwoFieldList(Sql, "")
            Else
                Sql = mdlFuncs.ConnTwoFieldList(Sql, "b.StoredScoreQty,b.AccTotalScoreQty")
            End If
            Sql = mdlFuncs.ConnTwoFieldList(Sql, "b.ConsumedCount,b.ConsumedAmount,b.LastConsumedDate")

            strB = "select  c.WorkerNo ,c.Name ,c.OpShopID ,a.RegisterID,a.MemberID,a.DeleteFlag,b.ShopOwnerUserID," & Sql


            Return strB


        End Function

        Protected Overrides Function OnGetConnectSegment() As String
            Dim str3 As String

            str3 = ""
            ' Inner joins keep only members that have a Sales_MemberData row and whose
            ' ShopOwnerUserID matches a user in VIP_Users for the same register.
            str3 = " from Sales_Member a " & _
                   " inner  join Sales_MemberData b on a.RegisterID=b.RegisterID and a.MemberID=b.MemberID " & vbCrLf & " inner join VIP_Users c on a.RegisterID =c.RegisterID and b.ShopOwnerUserID =c.UserID "

            Return str3

        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            Dim rtn As String
            rtn = Me.MainTable.GetWhereSegment_SelectAll
            Dim sFdPrefix As String
            sFdPrefix = Me.MainTable.FdPrefix


            ' MemberID>0 keeps only members with a positive ID, on top of the register and
            ' deletion filters.
            rtn = "a.RegisterID=" & Me.App.RegisterID & " and a.DeleteFlag=0 and a.MemberID>0"
            Return TTableBase.ValidatedWhere(Me.MainTable.MergeWhere_And(rtn, UserFilterWhere))

        End Function

        Protected Overrides Function OnGetGroupBySegment() As String
            Return ""
        End Function
        Protected Overrides Function OnGetOrderBySegment() As String
            ' Sorting by owner ID keeps each shop owner's members together.
            Return "order by b.ShopOwnerUserID"
        End Function

    End Class


    '****************************************************************
    '商户汇总使用的格式视图
    '****************************************************************
    Public Class CMemberDataFormatTbl
        Inherits TVIPCardTable

        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp, "")
            Me.TableText = "格式化表格使用"
            With Me.Fields
                Dim Fd As lbnDataAccess.TField

                Fd = .AddTextField("WorkerNo", "店面拥有者", 35)
                Fd = .AddTextField("Name", "店面拥有者姓名", 35)
                Fd = .AddTextField("OpShopID", "主店面名称", 35)
                Fd = .AddNumericField("ShopOwnerUserID", "店面拥有者")
                ' The owner and member IDs stay as columns but are hidden from grids.
                Fd.ShowInGrid = False


                Fd = .AddNumericField("MemberID", "MemberID")
                Fd.ShowInGrid = False


                Fd = .AddNumericField("StoredValueAmount", "储值金额", MyNumericDataType.Currency)

                Fd = .AddNumericField("StoredScoreQty", "积分数量")
                Fd = .AddNumericField("AccTotalScoreQty", "累计积分数量")

                Fd = .AddNumericField("ConsumedCount", "消费次数")
                Fd = .AddNumericField("ConsumedAmount", "消费金额")
                Fd = .AddDateTimeField("LastConsumedDate", "最后消费时间")

                ' Fd still holds LastConsumedDate here, so only that field gets this format,
                ' showing year-month-day and the time to the minute.
                Fd.TextFormat = "yyyy-MM-dd HH:mm"

            End With

        End Sub
        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As lbnDataAccess.CUserFuncArgs) As Boolean


        End Function

        Protected Overrides Function OnNewRecord() As lbnDataAccess.TRecordBase
            Return Nothing
        End Function

        Public Overrides Function NewTable() As lbnDataAccess.TTableBase
            Return New CMemberDataFormatTbl(Me.App)
        End Function
    End Class


End Namespace
