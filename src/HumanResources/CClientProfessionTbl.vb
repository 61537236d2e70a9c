' Maps the VIP_ClientProfession table of client professions, each row holding a parent link,
' names, a type, an activation flag, a permission list and a title suffix. The constructor
' declares the columns, and the record class copies them in both directions in SyncWithFields.
' GetSelectAllSql reads rows with its own fixed column list. Each record converts its permission
' dictionary to the FuncIDList string and back through CFuncs, and picks the name shown to users
' by falling back from DisplayName to Name.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Resources.Resource

Namespace HumanResources
    ''' <summary>
    ''' 客户行业表供相关销售员添加、修改会员时使用,用来创建行业，如美容、牙科等。
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CClientProfessionTbl
        ' Access database

        Inherits TVIPCardTable

        Public Sub New(ByVal oApp As TVIPCardApplicationLib)
            MyBase.New(oApp, "VIP_ClientProfession")

            With Me.Fields
                Dim fd As TField

                fd = .AddNumericField("ProfessionID", "行业编号", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lngInteger, 0, 0)
                ' ProfessionID is declared but explicitly not marked as a primary key.
                fd.IsPrimaryKey = False

                fd = .AddNumericField("ParentID", "父行业编号", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.lngInteger, 0, 0)
                ' ParentID is kept out of grids and hidden.
                fd.ShowInGrid = False
                fd.Hidden = True


                fd = .AddTextField("Name", "行业名称", 70)

                fd = .AddNumericField("ProfessionType", "行业类型", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.shtSmallInt, 0, 0)

                fd = .AddTextField("EnglishName", "英文名称", 70)

                fd = .AddNumericField("ProfessionChanged", "行业是否改变", MyNumericDataType.bytTinyInt, 0, 0)
                fd.ShowInGrid = False

                fd = .AddTextField("DisplayName", "行业显示名称", 70)

                ''added on 2007.06.15
                fd = .AddNumericField("Actived", "启用", lbDataAccessHelper.lbnDataAccess.MyNumericDataType.bytTinyInt, 0, 0)


                '加入行业权限相关设置
                fd = .AddTextField("FuncIDList", "FuncIDList", 8000)
                ' The permission list can hold up to 8000 characters and is kept out of grids and
                ' hidden.
                fd.ShowInGrid = False
                fd.Hidden = True

                fd = .AddNumericField("ProfessionState", "ProfessionState", MyNumericDataType.bytTinyInt, 0, 0)

                fd = .AddTextField("FormTitleRightPrefix", "FormTitleRightPrefix", 35)

                Me.AddInsertModifyTimeFds()
            End With
        End Sub

        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean

        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CClientProfessionRecord(Me)
        End Function

        Public Overrides Function NewTable() As TTableBase
            Return New VIPCardLibrary.HumanResources.CClientProfessionTbl(Me.App)
        End Function

        ''' <summary>
        ''' 查询客户行业信息的sql
        ''' </summary>
        ''' <returns>返回查询语句</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetSelectAllSql() As String
            ' The column list is written by hand and does not follow Fields. It names
            ' AllowOtherJoinMe, MaxJoinedMeCount and OpUserID, which the constructor does not
            ' declare, and leaves out FuncIDList, ProfessionState and FormTitleRightPrefix, so any
            ' column change must be made here as well.
            Dim sFieldList As String = " RegisterID,ProfessionID,ParentID,Name,EnglishName,DisplayName,ProfessionType,ProfessionChanged,Insert_Date,Modify_Date,AllowOtherJoinMe,MaxJoinedMeCount,OpUserID,Actived"
            Dim sWhere As String = Me.GetWhereSegment_SelectAll
            Dim sOrderBy As String = Me.OnGetOrderBySegment("")
            Dim sSql As String
            ' The where and order-by segments come from the base table and pass through
            ' ValidatedWhere and ValidatedOrderBy before joining, each clause on its own line.
            sSql = DB.SelectHead & sFieldList & " from " & Me.TableName & vbCrLf _
                           & lbDataAccessHelper.lbnDataAccess.TTableBase.ValidatedWhere(sWhere) & vbCrLf _
                           & lbDataAccessHelper.lbnDataAccess.TTableBase.ValidatedOrderBy(sOrderBy)
            Return sSql
        End Function

        ''' <summary>
        ''' Returns True without touching any rows.
        ''' </summary>
        Public Overrides Function EmptyTable() As Boolean
            Return True
        End Function
        ''' <summary>
        ''' 删除条件
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function OnGetWhereSegment_DeleteAll() As String
            ' Supplies no delete condition of its own.
            Return ""
        End Function

#Region "Record inner class"
        ''' <summary>
        ''' 客户行业类，主要放一些类型与行业的变量和方法
        ''' </summary>
        ''' <remarks></remarks>
        Public Class CClientProfessionRecord
            Inherits TVIPCardRecord

#Region "Variables"
            Public ProfessionID As Integer = 0
            Public ParentID As Integer = 0
            Public Name As String = ""
            Public EnglishName As String = ""
            Public ProfessionType As Short
            Public ProfessionChanged As Byte = 0      '普通客户
            Public DisplayName As String = ""
            ''' <summary>
            ''' Read from and written to the tinyint Actived column; a new record starts as 否.
            ''' </summary>
            Public Actived As lbeYesNo = lbeYesNo.否

            'added on 2008.12.24
            '行业权限设置，默认全选。
            Public FuncIDList As String = ""

            Public ProfessionState As Byte = 0
            'added on 2009.01.18
            '让设置好权限的行业的标题右侧有定制内容，比如(测试专用)
            Public FormTitleRightPrefix As String = ""

            'added on 2008.08.20
            Public Function GetDisplayName() As String
                ' Falls back to Name when DisplayName has no characters: with DisplayName "" and
                ' Name "Dental", it returns "Dental", and any non-empty DisplayName wins.
                If Len(DisplayName) < 1 Then
                    Return Name
                Else
                    Return DisplayName
                End If
            End Function
#End Region

#Region "Field mapping methods"
            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(oTable)
            End Sub

            Public Sub New(ByVal oTable As TTableBase, ByVal nProfessionID As Integer)
                MyBase.New(oTable)
                Me.ProfessionID = nProfessionID
                ' ProfessionID is assigned before GetDetail fills the rest of the record.
                Me.GetDetail()
            End Sub

            ''' <summary>
            ''' 行业权限设置，默认全选。
            ''' </summary>
            ''' <param name="oFuncIDDict"></param>
            ''' <remarks></remarks>
            Public Sub SetRights(ByVal oFuncIDDict As Generic.Dictionary(Of Integer, Integer))
                ' Replaces any earlier list outright; this string is what SyncWithFields writes to
                ' the FuncIDList column.
                Me.FuncIDList = VIPCardLibrary.CFuncs.GenFuncIDList(oFuncIDDict)
            End Sub

            ''' <summary>
            ''' 获得行业的权限信息
            ''' </summary>
            ''' <returns>GetFuncDict</returns>
            ''' <remarks></remarks>
            Public Function GetFuncDict() As Generic.Dictionary(Of Integer, Integer)
                ' Rebuilds the dictionary from the stored string on each call, so edits to the
                ' returned dictionary take effect only after they are passed back through
                ' SetRights.
                Return VIPCardLibrary.CFuncs.GenFuncIDDict(FuncIDList)
            End Function

            ''' <summary>
            ''' True copies record members into the table's fields before a write; False copies the
            ''' fields back into members after a read. Both branches cover the same eleven columns
            ''' after the base call, so a new column needs a line in each branch.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                With Me.Table.Fields
                    If bRecordToField Then
                        .Item("ProfessionID").Value = Me.ProfessionID
                        .Item("ParentID").Value = Me.ParentID
                        .Item("Name").Value = Me.Name
                        .Item("EnglishName").Value = Me.EnglishName
                        .Item("ProfessionType").Value = Me.ProfessionType
                        .Item("ProfessionChanged").Value = Me.ProfessionChanged
                        .Item("DisplayName").Value = Me.DisplayName
                        .Item("Actived").Value = Me.Actived

                        'Added on 2008.12.24
                        .Item("FuncIDList").Value = Me.FuncIDList

                        .Item("ProfessionState").Value = Me.ProfessionState

                        'added on 2009.01.18
                        .Item("FormTitleRightPrefix").Value = Me.FormTitleRightPrefix
                    Else

                        Me.ProfessionID = .Item("ProfessionID").Value
                        Me.ParentID = .Item("ParentID").Value
                        Me.Name = .Item("Name").Value
                        Me.EnglishName = .Item("EnglishName").Value
                        Me.ProfessionType = .Item("ProfessionType").Value
                        Me.ProfessionChanged = .Item("ProfessionChanged").Value
                        Me.DisplayName = .Item("DisplayName").Value
                        ' The stored number is assigned straight into the lbeYesNo member.
                        Me.Actived = .Item("Actived").Value


                        'Added on 2008.12.24
                        Me.FuncIDList = .Item("FuncIDList").Value

                        Me.ProfessionState = .Item("ProfessionState").Value

                        'added on 2009.01.18
                        Me.FormTitleRightPrefix = .Item("FormTitleRightPrefix").Value
                    End If
                End With
            End Sub
#End Region

#Region "Overrides"
            Public Overrides Sub GenerateValuesForNewRecord()
                MyBase.GenerateValuesForNewRecord()
                ' Every new record is forced to top level, which overwrites any ParentID set
                ' earlier; a parent must be set after this call.
                Me.ParentID = 0
            End Sub

            Public Overrides Sub GenerateValuesForModify()
                MyBase.GenerateValuesForModify()
            End Sub
#End Region
        End Class
#End Region

    End Class
End Namespace
