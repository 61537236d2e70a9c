' Stores per-grid column settings in the VIP_Grid_Control table, one row per field name, keyed by
' user state, grid ID and field name, and keeps them in step with an enquiry's field list. Loading
' is filtered to the current grid and user state through the where segment, and rows come back
' ordered by grid and position. SyncFromEnquiry seeds an empty table from the enquiry,
' ApplyToEnquiry pushes stored order and visibility onto the enquiry, and RestoreToDefault
' rebuilds the rows from the enquiry and writes them back. GetGridControlFieldItems links them: it
' turns the current row order into the numbered list the enquiry methods consume.
Option Explicit On
Option Strict On

Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnCalculate
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnFuncDef

Namespace Sys

    ''' <summary>
    ''' Each instance is bound to one grid ID and one user state for its lifetime. Both feed the
    ''' delete statement, the select filter and NewTable, so a different grid or user state needs a
    ''' new table.
    ''' </summary>
    Public Class CGridControlTblBase
        Inherits TVIPCardTable

        Protected m_GridID As String = ""      '对应的GridID
        Protected m_UserState As Int16 = 0      '客户自己定义的状态

        ''' <summary>
        ''' Field names listed here keep their enquiry visibility whatever ShowInGrid holds;
        ''' ApplyToEnquiry checks each enquiry field's Name against these keys.
        ''' </summary>
        Protected m_MustFields As New Dictionary(Of String, String)

        ''' <summary>
        ''' The access rule ID passed in becomes the user state, so UserState and GridAccessRuleID
        ''' return the same number. The three primary key columns (UserState, GridID, FieldName)
        ''' make a field name unique within one grid and user state.
        ''' </summary>
        Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sGridID As String, ByVal nGridAccessRuleID As Int16)
            MyBase.New(oApp, "VIP_Grid_Control")
            m_GridID = sGridID
            m_UserState = nGridAccessRuleID
            With Fields
                With .AddNumericField("UserState", "用户类型", MyNumericDataType.mdtSmallInteger, 0, 0)
                    .IsPrimaryKey = True
                    ' The user state column offers the grid access rule choices, which matches the
                    ' constructor storing the access rule ID as the user state.
                    .ComboBoxFillItems.AddFrom(oApp.ObjectManager.EnumComboItems.GridAccessRuleFillItems, True)
                End With
                With .AddTextField("GridID", "GridID", 50)
                    .IsPrimaryKey = True
                End With
                .AddNumericField("FieldPosition", "字段位置", MyNumericDataType.mdtInteger, 0, 0)
                With .AddTextField("FieldName", "字段名", 50)
                    .IsPrimaryKey = True
                End With
                .AddNumericField("ShowInGrid", "是否可见", MyNumericDataType.mdtSmallInteger, 0, 0)
                .AddTextField("FieldText", "列标题", 50)
                AddInsertModifyTimeFds()
                .AddNumericField("ColumnWidth", "列宽度", MyNumericDataType.mdtInteger, 0, 0)
            End With
            '创建必须显示的字段列表
            m_MustFields.Add("State", "State")
        End Sub
        Public ReadOnly Property GridID() As String
            Get
                Return m_GridID
            End Get
        End Property
        Public ReadOnly Property UserState() As Int16
            Get
                Return m_UserState
            End Get
        End Property

        ''' <summary>
        ''' Same stored value as UserState, widened to Int32; NewTable narrows it back with CShort.
        ''' </summary>
        Public ReadOnly Property GridAccessRuleID() As Int32
            Get
                Return m_UserState
            End Get
        End Property
        ''' <summary>
        ''' Builds a delete limited to this register, grid ID and user state, so emptying the table
        ''' touches only the rows this instance loads.
        ''' </summary>
        Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
            Return oApp.DB.DeleteHead() & Me.TableName & " where RegisterID=" & RegisterID & " and GridID=" & DB.AddC(GridID) & " and UserState=" & UserState
        End Function
        ''' <summary>
        ''' In-memory copy of one column setting; its public fields mirror the table columns and are
        ''' copied in and out by SyncWithFields.
        ''' </summary>
        Public Class CGrid_ControlRecord
            Inherits TVIPCardRecord
            Public UserState As Int16 = 0         '客户自己定义的状态
            Public GridID As String = ""      '对应的GridID
            Public FieldPosition As Integer = 0
            Public FieldName As String = ""
            Public FieldText As String = ""
            Public ColumnWidth As Integer = 0
            ''' <summary>
            ''' A new record starts visible unless set otherwise.
            ''' </summary>
            Public ShowInGrid As Integer = 1
            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(CType(oTable, TVIPCardTable))
            End Sub
            ''' <summary>
            ''' Sets the two key parts that identify the grid before GetDetail runs, so the lookup
            ''' uses this grid and user state.
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase, ByVal sGridID As String, ByVal nUserState As Int16)
                MyBase.New(CType(oTable, TVIPCardTable))
                GridID = sGridID
                UserState = nUserState
                GetDetail()
            End Sub
            ''' <summary>
            ''' True copies record fields into the table's field values before writing; False reads
            ''' the field values back into the record, converting each with CStr, CInt or CShort.
            ''' </summary>
            Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
                MyBase.SyncWithFields(bRecordToField)
                With Table.Fields
                    If bRecordToField Then
                        .Item("GridID").Value = GridID
                        .Item("FieldPosition").Value = FieldPosition
                        .Item("FieldName").Value = FieldName
                        .Item("ShowInGrid").Value = ShowInGrid
                        .Item("FieldText").Value = FieldText
                        .Item("ColumnWidth").Value = ColumnWidth
                        .Item("UserState").Value = UserState
                    Else
                        GridID = CStr(.Item("GridID").Value)
                        FieldPosition = CInt(.Item("FieldPosition").Value)
                        FieldName = CStr(.Item("FieldName").Value)
                        ShowInGrid = CInt(.Item("ShowInGrid").Value)
                        FieldText = CStr(.Item("FieldText").Value)
                        ColumnWidth = CInt(.Item("ColumnWidth").Value)
                        UserState = CShort(.Item("UserState").Value)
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
        ''' Linear scan returning the first row whose FieldName equals the argument under the =
        ''' operator, or Nothing when none matches, including on an empty table.
        ''' </summary>
        Public Overloads Function Find(ByVal sFieldName As String) As CGrid_ControlRecord
            Dim rec As CGrid_ControlRecord
            Dim i As Integer
            For i = 0 To Rows.UBound
                rec = CType(Rows(i), CGrid_ControlRecord)
                If rec.FieldName = sFieldName Then
                    Return rec
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same scan as Find but returns the zero-based row index, or -1 when the name is absent.
        ''' </summary>
        Public Overloads Function FindIndex(ByVal sFieldName As String) As Integer
            Dim rec As CGrid_ControlRecord
            Dim i As Integer
            For i = 0 To Rows.UBound
                rec = CType(Rows(i), CGrid_ControlRecord)
                If rec.FieldName = sFieldName Then
                    Return i
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Returning False tells the caller this table generates no extra values when records are
        ''' added or modified.
        ''' </summary>
        Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
            Return False
        End Function

        Protected Overrides Function OnNewRecord() As TRecordBase
            Return New CGrid_ControlRecord(Me)
        End Function
        ''' <summary>
        ''' Clones the setup, not the rows: the copy has the same application, grid ID and user
        ''' state and can load the stored rows on its own, as RestoreToDefault does.
        ''' </summary>
        Public Overrides Function NewTable() As TTableBase
            Return New CGridControlTblBase(Me.App, GridID, CShort(GridAccessRuleID))
        End Function
        Public Overridable Function GetDefaultGridControl() As CGridControlTblBase
            Return Nothing
        End Function
        ''' <summary>
        ''' Appends this grid's filter to whatever the base class returns. With base text "X" the
        ''' result is "X and GridID=... and UserState=2"; with empty base text only the grid filter
        ''' is returned.
        ''' </summary>
        Public Overrides Function OnGetWhereSegment_SelectAll() As String
            Dim sResult As String = MyBase.OnGetWhereSegment_SelectAll()
            Dim sOwn As String = "GridID=" & AddC(GridID) & " and UserState=" & UserState
            If Len(sResult) > 0 Then
                Return sResult & " and " & sOwn
            Else
                Return sOwn
            End If
        End Function
        ''' <summary>
        ''' Ignores both arguments; rows come back sorted by grid ID then field position, which is
        ''' the order GetGridControlFieldItems numbers.
        ''' </summary>
        Protected Overrides Function OnGetOrderBySegment(ByVal oFields As TFieldList, ByVal sTableAlias As String) As String
            Return "GridID,FieldPosition"
        End Function
        ''' <summary>
        ''' Only seeds a table that has no rows yet, so existing settings are never overwritten
        ''' here. New records are only added to Rows; this method does not write them to the
        ''' database.
        ''' </summary>
        Public Overloads Overridable Sub SyncFromEnquiry(ByVal oEnquiry As IEnquiryNavigate)
            If Rows.Count > 0 Then
                Exit Sub
            End If
            Dim j As Integer, nMaxCount As Integer, oTFieldBase As TFieldBase
            Dim sNewExportedFLs As TIntKeyValueList = Nothing
            Dim sOverDueExportFLs As TIntKeyValueList = Nothing
            ' The enquiry fills the two lists by comparing its fields with the current names; the
            ' list returned in the third position is the one appended below.
            oEnquiry.PickOutOverdueAndNewFields(GetGridControlFieldItems, sOverDueExportFLs, sNewExportedFLs)
            nMaxCount = Rows.Count
            Dim sField As String, rec As CGrid_ControlRecord
            For j = 0 To sNewExportedFLs.UBound
                sField = sNewExportedFLs(j).Value
                rec = CType(NewRecord(), CGrid_ControlRecord)
                rec.FieldName = sField
                rec.ShowInGrid = 1
                rec.GridID = GridID
                ' nMaxCount is 0 because the table is empty, so three new fields get positions 1,
                ' 2 and 3.
                rec.FieldPosition = nMaxCount + j + 1
                ' The caption falls back to the field name when the enquiry has no such field.
                oTFieldBase = oEnquiry.GetEnquiryField(sField)
                If oTFieldBase IsNot Nothing Then
                    rec.FieldText = oTFieldBase.Text
                Else
                    rec.FieldText = sField
                End If
                rec.UserState = UserState
                rec.ColumnWidth = 0
                Rows.AddObject(rec)
            Next
        End Sub
        ''' <summary>
        ''' Numbers the rows in their current order from 1: rows A, B, C give keys 1, 2, 3 with
        ''' values A, B, C. Numbers come from row order, not from the FieldPosition column.
        ''' </summary>
        Public Function GetGridControlFieldItems() As TIntKeyValueList
            Dim cseNew As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKey, False)
            Dim rec As CGrid_ControlRecord
            Dim i As Integer, nMaxCount As Integer
            nMaxCount = Rows.UBound
            For i = 0 To nMaxCount
                rec = CType(Rows(i), CGrid_ControlRecord)
                cseNew.Add(i + 1, rec.FieldName, "")
            Next
            Return cseNew
        End Function
        ''' <summary>
        ''' First reorders the enquiry from the row order, then sets each matching field's
        ''' visibility from ShowInGrid, where any value above zero means shown. Rows naming fields
        ''' the enquiry lacks are skipped.
        ''' </summary>
        Public Overridable Sub ApplyToEnquiry(ByVal oEnquiry As IEnquiryNavigate)
            oEnquiry.AdjustFieldShowPosition(GetGridControlFieldItems())
            '更新到Enquiry
            Dim oField As TFieldBase
            Dim oRec As CGrid_ControlRecord, i As Integer
            For i = 0 To Rows.UBound
                oRec = CType(Rows(i), CGrid_ControlRecord)
                oField = oEnquiry.GetEnquiryField(oRec.FieldName)
                If oField IsNot Nothing Then
                    If Not m_MustFields.ContainsKey(oField.Name) Then
                        oField.UserShowInGrid = (oRec.ShowInGrid > 0)
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Rebuilds the settings from the enquiry's defaults and writes every remaining row back.
        ''' The output arguments to PickOutOverdueAndNewFields are in the opposite order from
        ''' SyncFromEnquiry: here the second output drives deletion and the third drives additions.
        ''' </summary>
        Public Overridable Sub RestoreToDefault(ByVal oEnquiry As IEnquiryNavigate)
            Dim sNewExportedFLs As TIntKeyValueList = Nothing
            Dim sOverDueExportFLs As TIntKeyValueList = Nothing
            Dim oRecs As New List(Of TRecordBase), oTblDefFLs As TFieldList
            oEnquiry.PickOutOverdueAndNewFields(GetGridControlFieldItems, sNewExportedFLs, sOverDueExportFLs)
            Dim i As Integer
            ' Rows are copied first so that removing records in the next loop does not shift the
            ' indexes being walked; walking backwards keeps this true as well.
            For i = 0 To Rows.UBound
                oRecs.Add(Rows(i))
            Next

            Dim rec As CGrid_ControlRecord, oTFieldBase As TFieldBase
            Dim j As Integer, nMaxCount As Integer
            For j = oRecs.Count - 1 To 0 Step -1
                rec = CType(oRecs(j), CGrid_ControlRecord)
                ' A positive key means the name is in the removal list; the row leaves Rows only
                ' when its database delete succeeds.
                If sNewExportedFLs.GetKey(rec.FieldName) > 0 Then
                    If rec.Delete() Then
                        Rows.Remove(rec)
                    End If
                Else
                    oTFieldBase = oEnquiry.GetEnquiryField(rec.FieldName)
                    If oTFieldBase IsNot Nothing Then
                        ' Kept rows only get their caption refreshed, and only that column is
                        ' submitted, and only when the enquiry's text differs.
                        If oTFieldBase.Text <> rec.FieldText Then
                            rec.FieldText = oTFieldBase.Text
                            rec.SubmitExtendFields("FieldText")
                        End If
                    End If
                End If
            Next
            ' Added rows are numbered after the rows left, e.g. four rows left and two additions
            ' give positions 5 and 6; the reordering below then replaces these numbers.
            nMaxCount = Rows.Count
            Dim sField As String
            For j = 0 To sOverDueExportFLs.UBound
                sField = sOverDueExportFLs(j).Value
                rec = CType(NewRecord, CGrid_ControlRecord)
                rec.FieldName = sField
                rec.ShowInGrid = 1
                rec.GridID = GridID
                rec.FieldPosition = nMaxCount + j + 1
                oTFieldBase = oEnquiry.GetEnquiryField(sField)
                If oTFieldBase IsNot Nothing Then
                    rec.FieldText = oTFieldBase.Text
                Else
                    rec.FieldText = sField
                End If
                rec.UserState = UserState
                rec.ColumnWidth = 0
                Rows.AddObject(rec)
            Next
            '调整顺序-------------
            Dim oFL As TFieldList, k As Integer
            Dim oRange As TFieldRange, oMtFL As TMultiTblFieldList
            ' Positions follow the field's index in the enquiry's own field list plus one; a name
            ' not in that list takes its row index plus one. Each of the three enquiry kinds
            ' exposes its fields through a different collection, and any other kind leaves
            ' positions unchanged.
            If TypeOf oEnquiry Is TTableBase Then
                oFL = CType(oEnquiry, TTableBase).Fields
                For k = 0 To Rows.UBound
                    rec = CType(Rows(k), CGrid_ControlRecord)
                    If oFL.ContainsKey(rec.FieldName) Then
                        rec.FieldPosition = oFL.IndexOfKey(rec.FieldName) + 1
                    Else
                        rec.FieldPosition = k + 1
                    End If
                Next
                oFL = Nothing
            ElseIf TypeOf oEnquiry Is TEnquiry Then
                oRange = CType(oEnquiry, TEnquiry).EnquiryFields
                For k = 0 To Rows.UBound
                    rec = CType(Rows(k), CGrid_ControlRecord)
                    If oRange.ContainsKey(rec.FieldName) Then
                        rec.FieldPosition = oRange.IndexOfKey(rec.FieldName) + 1
                    Else
                        rec.FieldPosition = k + 1
                    End If
                Next
                oRange = Nothing
            ElseIf TypeOf oEnquiry Is TMultiTblEnquiry Then
                oMtFL = CType(oEnquiry, TMultiTblEnquiry).EnquiryFields
                For k = 0 To Rows.UBound
                    rec = CType(Rows(k), CGrid_ControlRecord)
                    If oMtFL.ContainsKey(rec.FieldName) Then
                        rec.FieldPosition = oMtFL.IndexOfKey(rec.FieldName) + 1
                    Else
                        rec.FieldPosition = k + 1
                    End If
                Next
                oMtFL = Nothing
            End If
            '调整顺序-------------
            oTblDefFLs = Fields
            Dim oTblFLs As CGridControlTblBase
            ' A fresh copy loaded from the database with a key list shows which rows already
            ' exist, so each row is marked for update or insert before it is submitted.
            oTblFLs = CType(NewTable(), CGridControlTblBase)
            oTblFLs.Rows.HasKeyList = True
            oTblFLs.LoadFromTable()
            For j = 0 To Rows.UBound
                rec = CType(Rows(j), CGrid_ControlRecord)

                If oTblFLs.Rows.ContainsKey(rec.UniqueKey) Then
                    rec.SetModified()
                Else
                    rec.SetAdded()
                End If
                ' Restoring makes every remaining column visible again.
                rec.ShowInGrid = 1
                rec.SubmitExtend()
            Next
            oRecs.Clear()
            oRecs = Nothing
        End Sub

        ''' <summary>
        ''' Unlike Find, the comparison ignores case, so "name" matches "Name".
        ''' </summary>
        Protected Function FieldExists(ByVal sFieldName As String) As Boolean
            Dim rec As CGrid_ControlRecord, i As Integer

            For i = 0 To Rows.UBound
                rec = CType(Rows(i), CGrid_ControlRecord)
                If StrComp(rec.FieldName, sFieldName, CompareMethod.Text) = 0 Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class
End Namespace
