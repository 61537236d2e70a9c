' Counts the members of the current register that are not flagged deleted, optionally narrowed by
' a user filter. The part methods build "select count(*) as MemberCount from <member table> a"
' plus the filter. GetRecordCount runs that query once and caches the number.
Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports System.Text
Namespace Sales

    '提取会员数量
    Public Class CMemberCountEnquiry
        Inherits TSepcialSqlEnquiry
        ''' <summary>
        ''' -1 means the count has not been queried yet; a real count is never negative, so the
        ''' cache holds after the first call.
        ''' </summary>
        Private m_RecordCount As Integer = -1


        Public Function GetRecordCount() As Integer
            If Me.m_RecordCount < 0 Then
                Dim oDt As DataTable = Me.GetDataTable
                If oDt.Rows.Count > 0 Then
                    ' COUNT(*) returns a number even when nothing matches, so no NZN guard is used
                    ' here; the Else branch covers an empty result table.
                    Me.m_RecordCount = CInt(oDt.Rows(0)(0))
                Else
                    Me.m_RecordCount = 0
                End If
            End If
            Return Me.m_RecordCount


        End Function


        Public Sub New(ByVal oMemberTbl As CMemberTbl)
            MyBase.New(oMemberTbl, New CCountFormatTbl(oMemberTbl.App))

        End Sub

        Protected Overrides Function OnGetConnectSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim ss As New StringBuilder
            ss.Append(" from ")
            ss.Append(Me.MainTable.TableName)


            ss.Append(" ")
            ss.Append("a")
            ss.Append(" ")
            Return ss.ToString


        End Function

        Protected Overrides Function OnGetGroupBySegment() As String
            Return ""
        End Function

        Protected Overrides Function OnGetOrderBySegment() As String
            Return ""
        End Function

        Protected Overrides Function OnGetSelectAllSql() As String
            Return Me.OnGetSelectedFieldList & vbCrLf & " " & Me.OnGetConnectSegment & vbCrLf & " " & Me.OnGetWhereSegment() & vbCrLf & " " & Me.OnGetGroupBySegment & vbCrLf & " " & Me.OnGetOrderBySegment()

        End Function

        Protected Overrides Function OnGetSelectedFieldList() As String
            Me.MainTable.TableAlias = "a"

            Dim Sql As String
            Sql = ""
            Sql = "select count(*) as MemberCount"


            Return Sql


        End Function

        Protected Overrides Function OnGetWhereSegment() As String
            Me.MainTable.TableAlias = "a"
            Dim strWhere As String

            ' DeleteFlag=0 excludes deleted members; the user filter, if any, is merged with AND
            ' and the result passed through ValidatedWhere.
            strWhere = "a.RegisterID=" & Me.App.RegisterID & " and a.DeleteFlag=0"
            Return TTableBase.ValidatedWhere(Me.MainTable.MergeWhere_And(strWhere, UserFilterWhere))

        End Function

        Public ReadOnly Property App() As TCommonApplicationLib
            Get
                Return CType(Me.MainTable.App, TCommonApplicationLib)
            End Get

        End Property


    End Class
End Namespace
