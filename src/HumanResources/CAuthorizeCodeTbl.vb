' Maps the VIP_AuthorizeCode table, where each authorize code row is keyed by the pair UserID and
' AuthorizeID. The table object carries the UserID, which limits the max-ID query and is written
' into every record's UserID column when a record syncs to fields. The UserID must therefore be
' set on the table before new records get IDs or are saved. Records hold only AuthorizeID and
' AuthorizeCode and reach the UserID through their table.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Resources.Resource


Namespace HumanResources

    Public Class CAuthorizeCodeTbl
        ' Access database
        Inherits TVIPCardTable

        'Member variables
        Public UserID As Integer = 0

#Region "Constructer & recordt new"

        Public Sub New(ByVal oApp As TCommonApplicationLib)
            MyBase.New(oApp, "VIP_AuthorizeCode")

            With Me.Fields
                Dim fd As TField

                fd = .AddNumericField("UserID", "UserID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lngInteger, 0, 0)
                fd.IsPrimaryKey = True
                fd = .AddNumericField("AuthorizeID", "AuthorizeID", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lngInteger, 0, 0)
                fd.IsPrimaryKey = True
                fd = .AddTextField("AuthorizeCode", "AuthorizeCode", 25)
            End With
        End Sub

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CAuthorizeCodeTblRecord(Me)
        End Function

        Public Overrides Function NewTable() As TTableBase
            ' The new table starts with UserID 0; the value is not copied from this one.
            Return New VIPCardLibrary.HumanResources.CAuthorizeCodeTbl(Me.App)
        End Function

        ''' <summary>
        ''' 获取最大ID的Sql
        ''' </summary>
        ''' <param name="sID_Field">ID列名</param>
        ''' <returns>Sql语句</returns>
        ''' <remarks></remarks>
        Public Overrides Function OnGetMaxIDSql(ByVal sID_Field As String) As String
            ' Scopes the maximum to the current RegisterID and this table's UserID, so IDs count
            ' per user: a user holding 1, 2 and 5 gets 6 next, while another user continues from
            ' their own maximum.
            Return DB.SelectHead & " max(" & sID_Field & ") from " & Me.TableName & _
                                     " where RegisterID=" & Me.RegisterID & _
                                     " and UserID=" & UserID
        End Function

#End Region

#Region "Record inner class"
        Public Class CAuthorizeCodeTblRecord
            Inherits TVIPCardRecord

#Region "Variables"
            Public AuthorizeID As Integer = 0
            Public AuthorizeCode As String = ""
#End Region

#Region "Fields mapping methods"
            Public ReadOnly Property AuthorizeCodeTbl() As CAuthorizeCodeTbl
                Get
                    Return Me.Table
                End Get
            End Property

            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
            End Sub

            ''' <summary>
            ''' Loads the row through GetDetail, then assigns the requested ID again so it stays
            ''' even if loading changed it.
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase, ByVal nAuthorizeID As Integer)
                MyBase.New(oTable)
                Me.AuthorizeID = nAuthorizeID
                Me.GetDetail()
                Me.AuthorizeID = nAuthorizeID
            End Sub

            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                With Me.Table.Fields
                    If bRecordToField Then
                        .Item("UserID").Value = Me.AuthorizeCodeTbl.UserID
                        .Item("AuthorizeID").Value = Me.AuthorizeID
                        .Item("AuthorizeCode").Value = Me.AuthorizeCode
                    Else
                        ' Reading back leaves the table's UserID untouched; the record never keeps
                        ' its own copy.
                        Me.AuthorizeID = .Item("AuthorizeID").Value
                        Me.AuthorizeCode = .Item("AuthorizeCode").Value
                    End If
                End With
            End Sub

#End Region

#Region "Overrides"

            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
                ' Only records without a positive ID get a generated one, so an ID set by the
                ' caller is kept; the max comes from the per-user query above.
                If Me.AuthorizeID < 1 Then
                    Me.AuthorizeID = CType(Me.Table.GetMaxID("AuthorizeID") + 1, Integer)
                End If
            End Sub

            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub
#End Region
        End Class
#End Region
    End Class
End Namespace
