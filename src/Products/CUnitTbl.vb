' Defines the unit-of-measure table for each shop owner, together with its record type. The
' constructor registers UnitID and UnitName and makes the owner and name pair unique, so the same
' name may appear under different owners. Records copy their fields to and from the table columns
' through SyncWithFields, get the next ID after the current maximum when added, and refuse
' deletion while any product still uses the unit. GetDetailExtend loads a unit by name, and
' UnitIDComboBoxFillItems builds an ID-to-name list for selection controls.
Namespace Products
Public Class CUnitTbl
    Inherits TShopOwnerTbl

#Region "初始化"
    Public Sub New(ByVal oApp As TCommonApplicationLib, Optional ByVal bFillComboBoxItems As Boolean = True)
        ' The optional flag is passed unchanged to the base constructor.
        MyBase.New(oApp, "Prod_Unit", bFillComboBoxItems)
        TableText = "单位设置"
        With Fields
            With .AddNumericField("UnitID", "单位编号")
                .IsPrimaryKey = True
                .ShowInGrid = False
            End With
            With .AddTextField("UnitName", "单位名称", 35)
                .IsAllowNull = False
            End With
        End With

        With Me.UniqueConstraints
            ' Uniqueness is checked on owner and name together, not on name alone.
            .AddObject(New TVIPCardUniqueConstraint(Me, "ShopOwnerUserID,UnitName"))
        End With
    End Sub
    Public Overrides Function GenValuesForRecAddModify(sender As Object, e As lbDataAccessHelper.lbnDataAccess.CUserFuncArgs) As Boolean
    End Function

    Protected Overrides Function OnNewRecord() As lbDataAccessHelper.lbnDataAccess.TRecordBase
        Return New CUnitRecord(Me)
    End Function

    Public Overrides Function NewTable() As lbDataAccessHelper.lbnDataAccess.TTableBase
        Return New CUnitTbl(Me.App)
    End Function

    Public Overrides Function GetRecycleFieldList() As String
        Return MyBase.GetRecycleFieldList() & ",UnitID,UnitName"
    End Function
#End Region

#Region "UnitID ComboBox"
    ''' <summary>
    ''' Rows whose name is empty after NZZ are dropped, and the remaining units are listed in
    ''' ascending UnitID order.
    ''' </summary>
    Public Function UnitIDComboBoxFillItems() As lbDataAccessHelper.lbnDataAccess.TIntKeyValueList
        Dim sSql As String = GetSelectAllSql("UnitID,UnitName")
        Dim oDataTbl As DataTable = SelectDB.GetDataTable(sSql)
        DB.DisplayErrorMsgIfExist()

        Dim oList As New lbDataAccessHelper.lbnDataAccess.TIntKeyValueList(lbDataAccessHelper.lbnDataAccess.TIntKeyValueList.SortByMode.ByKeyAscending, False)

        Dim sName As String = ""
        Dim i As Integer
        With oList
            For i = 0 To oDataTbl.Rows.Count - 1
                With oDataTbl.Rows(i)
                    sName = NZZ(.Item("UnitName"))
                    If Len(sName) > 0 Then
                        oList.Add(.Item("UnitID"), sName)
                    End If
                End With
            Next
        End With

        Return oList
    End Function
#End Region

    ''' <summary>
    ''' With alias "u" the result is "u.ShopOwnerUserID,u.UnitName", so sorting stays unambiguous
    ''' when the table is joined; with no alias the bare column names are used.
    ''' </summary>
    Protected Overrides Function OnGetOrderBySegment(ByVal oFields As lbDataAccessHelper.lbnDataAccess.TFieldList, ByVal sTableAlias As String) As String
        If Len(sTableAlias) > 0 Then
            Return sTableAlias & ".ShopOwnerUserID," & sTableAlias & ".UnitName"
        Else
            Return "ShopOwnerUserID,UnitName"
        End If
    End Function

    Public Class CUnitRecord
        Inherits TShopOwnerRecord

#Region "初始化"
        Public UnitID As Integer = 0
        Public UnitName As String = ""
        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase)
            MyBase.New(oTable)
        End Sub
        Public Sub New(ByVal oTable As lbDataAccessHelper.lbnDataAccess.TTableBase, ByVal nGradeID As Integer)
            MyBase.New(oTable)
            UnitID = nGradeID
            GetDetail()
        End Sub
        Protected Overrides Function OnBeforeDelete() As Boolean
            ' A unit referenced by any product row is kept, the user is shown a message, and False
            ' cancels the delete.
            If CProductTbl.DefaultTbl(Me.App).InUsing("UnitID", UnitID) Then
                MsgBox(UnitName & " 正在使用，禁止删除!", MsgBoxStyle.Critical)
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Looks the name up among rows whose RegisterID matches this record, with the name quoted
        ''' through AddNC; on a match the first row is loaded into this record and its UnitID is
        ''' returned, otherwise -1 is returned and the record is left unchanged.
        ''' </summary>
        Public Function GetDetailExtend(ByVal sUnitName As String) As Integer

            Dim sSql As String
            sSql = "select * from " & Table.TableName & " where RegisterID=" & RegisterID & " and UnitName=" & SelectDB.AddNC(sUnitName)

            Dim oDataTbl As DataTable = SelectDB.GetDataTable(sSql)
            If oDataTbl.Rows.Count > 0 Then
                GetValuesFromDataTbl(oDataTbl, 0)
                Return UnitID
            End If

            Return -1
        End Function
        ''' <summary>
        ''' The field names must match those registered in the table constructor; True writes the
        ''' record into the fields and False reads them back, after the base call.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)

            With Me.Table.Fields
                If bRecordToField Then
                    .Item("UnitID").Value = UnitID
                    .Item("UnitName").Value = UnitName
                Else
                    UnitID = .Item("UnitID").Value
                    UnitName = .Item("UnitName").Value
                End If
            End With
        End Sub
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
            ' As with gift categories, a unit with no ID gets one past the current maximum, so a
            ' maximum of 4 yields 5, and any preset ID of 1 or more is kept.
            If UnitID < 1 Then
                UnitID = Table.GetMaxID("UnitID") + 1
            End If
        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
#End Region
    End Class
End Class
End Namespace
