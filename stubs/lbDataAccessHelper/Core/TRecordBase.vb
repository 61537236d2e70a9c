' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
' A record: public members mirroring its table's Fields, copied to and from the shared buffer by
' SyncWithFields, and the insert/update/delete life cycle.
Namespace lbDataAccessHelper.lbnDataAccess

    Public MustInherit Class TRecordBase
        Protected m_Table As TTableBase
        Friend m_State As lbeRecordState = lbeRecordState.Added
        Public Insert_Date As Date = TField.ZeroDate
        Public Modify_Date As Date = TField.ZeroDate
        ''' <summary>The row the record was last loaded from (GetValuesFromDataRow), as it came; Nothing before.</summary>
        Public LoadedDataRow As DataRow = Nothing

        Public Sub New(ByVal oTable As TTableBase)
            m_Table = oTable
        End Sub

        Public ReadOnly Property Table() As TTableBase
            Get
                Return m_Table
            End Get
        End Property
        Public ReadOnly Property App() As TApplicationBase
            Get
                Return m_Table.App
            End Get
        End Property
        Public ReadOnly Property DB() As lbnDB.lbcDBBase
            Get
                Return m_Table.DB
            End Get
        End Property
        Public ReadOnly Property SelectDB() As lbnDB.lbcDBBase
            Get
                Return m_Table.SelectDB
            End Get
        End Property
        Public ReadOnly Property ActionDB() As lbnDB.lbcDBBase
            Get
                Return m_Table.ActionDB
            End Get
        End Property
        ''' <summary>Value of a field of the shared buffer.</summary>
        Public Property FieldValue(ByVal sFieldName As String) As Object
            Get
                Return m_Table.Fields(sFieldName).Value
            End Get
            Set(ByVal v As Object)
                m_Table.Fields(sFieldName).Value = v
            End Set
        End Property

        '--- buffer sync
        ''' <summary>True: members to Fields; False: Fields to members. The base handles the stamp dates.</summary>
        Public Overridable Sub SyncWithFields(ByVal bRecordToField As Boolean)
            With m_Table.Fields
                If bRecordToField Then
                    If .ContainsKey("Insert_Date") Then .Item("Insert_Date").Value = Insert_Date
                    If .ContainsKey("Modify_Date") Then .Item("Modify_Date").Value = Modify_Date
                Else
                    If .ContainsKey("Insert_Date") Then Insert_Date = .Item("Insert_Date").Value
                    If .ContainsKey("Modify_Date") Then Modify_Date = .Item("Modify_Date").Value
                End If
            End With
        End Sub
        Public Sub SetValuesToFields()
            SyncWithFields(True)
        End Sub
        Public Sub GetValuesFromFields()
            SyncWithFields(False)
        End Sub
        Public Sub GetValuesFromDataTbl(ByVal dt As DataTable, ByVal nRow As Integer)
            GetValuesFromDataRow(dt.Rows(nRow))
        End Sub
        ''' <summary>Takes the row's values; fields without a column become empty.</summary>
        Public Sub GetValuesFromDataRow(ByVal dr As DataRow)
            LoadedDataRow = dr
            m_Table.Fields.EmptyValues()
            m_Table.Fields.GetValuesFromDataRow(dr)
            GetValuesFromFields()
        End Sub
        ''' <summary>Members become 0, "" or the zero date.</summary>
        Public Sub EmptyValues()
            m_Table.Fields.EmptyValues()
            GetValuesFromFields()
        End Sub
        ''' <summary>Takes the values of another record (of this or another table) field by field name.</summary>
        Public Sub CopyFrom(ByVal oRecord As TRecordBase)
            oRecord.SetValuesToFields()
            If oRecord.Table IsNot m_Table Then
                Dim oSrc As TFieldList = oRecord.Table.Fields
                For i As Integer = 0 To m_Table.Fields.UBound
                    With m_Table.Fields(i)
                        If oSrc.ContainsKey(.Name) Then .Value = oSrc(.Name).Value
                    End With
                Next
            End If
            GetValuesFromFields()
        End Sub
        ''' <summary>Shows the buffer's formatted values in the controls bound to the fields.</summary>
        Public Sub SetFormatedTextToControls()
            For i As Integer = 0 To m_Table.Fields.UBound
                With m_Table.Fields(i)
                    If .HasBindedControl AndAlso TypeOf .BindedControl.FormControl Is Control Then
                        CType(.BindedControl.FormControl, Control).Text = .GetFormatedText()
                    End If
                End With
            Next
        End Sub

        '--- state
        Public Sub SetAdded()
            m_State = lbeRecordState.Added
        End Sub
        Public Sub SetModified()
            m_State = lbeRecordState.Modified
        End Sub

        '--- hooks
        Public Overridable Sub GenerateValuesForNewRecord()
            Insert_Date = Now
            Modify_Date = Insert_Date
        End Sub
        Public Overridable Sub GenerateValuesForModify()
            Modify_Date = Now
        End Sub
        ''' <summary>A non-Nothing error aborts the submit.</summary>
        Protected Overridable Function OnValidated() As CError
            Return Nothing
        End Function
        ''' <summary>False vetoes Delete (the reason goes to DB.Errors or a message box).</summary>
        Protected Overridable Function OnBeforeDelete() As Boolean
            Return True
        End Function
        Protected Overridable Sub OnAfterDelete()
        End Sub
        ''' <summary>UI check; Delete does not call it.</summary>
        Public Overridable Function CanDelete() As Boolean
            Return True
        End Function
        ''' <summary>UI check; Submit does not call it.</summary>
        Public Overridable Function CanModify() As Boolean
            Return True
        End Function
        Public Overridable Sub Refresh()
            GetDetail()
        End Sub
        ''' <summary>Text of a system-log line about this record.</summary>
        Public Overridable Function GetSysLogText() As String
            Return ""
        End Function
        ''' <summary>Key of the record in a keyed TRecordList: its key values joined.</summary>
        Public Overridable Function UniqueKey() As String
            SetValuesToFields()
            Dim oKeys As New List(Of String)
            For i As Integer = 0 To m_Table.Fields.UBound
                If m_Table.Fields(i).IsPrimaryKey Then oKeys.Add(CStr(m_Table.Fields(i).Value))
            Next
            Return String.Join(",", oKeys)
        End Function

        '--- reading
        Private Function pKeyWhere() As String
            Return TTableBase.ValidatedWhere(m_Table.GetWhereSegment(""))
        End Function
        ''' <summary>Loads the row of the current key members. Found: True and Modified; else False and Added, members unchanged.</summary>
        Public Overridable Function GetDetail() As Boolean
            SetValuesToFields()
            Dim dt As DataTable = SelectDB.GetDataTable(DB.SelectHead & "* from " & m_Table.TableName & pKeyWhere())
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                GetValuesFromDataTbl(dt, 0)
                m_State = lbeRecordState.Modified
                Return True
            End If
            m_State = lbeRecordState.Added
            Return False
        End Function
        ''' <summary>True if a row with this key exists.</summary>
        Public Function CheckExist(ByVal bSyncFieldsFirst As Boolean) As Boolean
            If bSyncFieldsFirst Then SetValuesToFields()
            Return ActionDB.CheckExist(DB.SelectHead & DB.TopKeyWords(1) & " * from " & m_Table.TableName & pKeyWhere())
        End Function

        '--- writing
        Public Overridable Function Submit(Optional ByVal bPopupErrMsg As Boolean = True) As Boolean
            Return pSubmit(bPopupErrMsg)
        End Function
        Public Overridable Function SubmitExtend(Optional ByVal bPopupErrMsg As Boolean = True) As Boolean
            Return pSubmit(bPopupErrMsg)
        End Function
        ''' <summary>Updates only the listed columns (comma list) of this key.</summary>
        Public Function SubmitFields(ByVal sFieldList As String) As Boolean
            SetValuesToFields()
            Dim oFields As New List(Of TField)
            For Each sName As String In Split(sFieldList, ",")
                sName = Trim(sName)
                If Len(sName) > 0 Then oFields.Add(m_Table.Fields(sName))
            Next
            If Not pWrite(False, oFields) Then Return False
            App.OnRecordSubmitted(Me, New CRecordSubmittedArgs(Me, lbeExpandEditStatus.Modified))
            Return True
        End Function
        Public Function SubmitExtendFields(ByVal sFieldList As String) As Boolean
            Return SubmitFields(sFieldList)
        End Function

        ''' <summary>Added inserts, Modified updates, any other state updates when the key exists; then the record is Modified.</summary>
        Private Function pSubmit(ByVal bPopupErrMsg As Boolean) As Boolean
            Dim bInsert As Boolean
            Select Case m_State
                Case lbeRecordState.Added
                    bInsert = True
                Case lbeRecordState.Modified
                    bInsert = False
                Case Else
                    bInsert = Not CheckExist(True)
            End Select
            If bInsert Then GenerateValuesForNewRecord() Else GenerateValuesForModify()
            SetValuesToFields()
            m_Table.OnBoforeSubmit(Me)
            Dim bOK As Boolean = pValidate()
            If bOK Then
                Dim oFields As New List(Of TField)
                For i As Integer = 0 To m_Table.Fields.UBound
                    With m_Table.Fields(i)
                        ' An image left out of the select list (Nothing) is not written over by an update.
                        If .IsTableField() AndAlso (bInsert OrElse Not .IsImage() OrElse .Value IsNot Nothing) Then oFields.Add(m_Table.Fields(i))
                    End With
                Next
                bOK = pWrite(bInsert, oFields)
            End If
            If bOK Then
                m_State = lbeRecordState.Modified
                App.OnRecordSubmitted(Me, New CRecordSubmittedArgs(Me, If(bInsert, lbeExpandEditStatus.Added, lbeExpandEditStatus.Modified)))
            End If
            If bPopupErrMsg Then DB.DisplayErrorMsgIfExist()
            Return bOK
        End Function
        ''' <summary>OnValidated, then the lower limits (MinLtd) of the table fields, then the unique constraints: no other row may hold the same values.</summary>
        Private Function pValidate() As Boolean
            Dim oErr As CError = OnValidated()
            If oErr IsNot Nothing Then
                DB.Errors.Add(oErr)
                Return False
            End If
            For i As Integer = 0 To m_Table.Fields.UBound
                With m_Table.Fields(i)
                    If .IsTableField() AndAlso .MinLtd.Value IsNot Nothing AndAlso .Value < .MinLtd.Value Then
                        DB.Errors.Add(3, .Name, .Text & " 不能小于 " & CStr(.MinLtd.Value) & "!")
                        Return False
                    End If
                End With
            Next
            Dim sKey As String = m_Table.GetWhereSegment("")
            For Each oUC As CUniqueConstraint In m_Table.UniqueConstraints
                Dim sWhere As String = oUC.GetValueCondition()
                If Len(sKey) > 0 Then sWhere = TTableBase.MergeWhere_And(sWhere, "not (" & sKey & ")")
                If ActionDB.CheckExist(DB.SelectHead & DB.TopKeyWords(1) & " * from " & m_Table.TableName & TTableBase.ValidatedWhere(sWhere)) Then
                    DB.Errors.Add(3, "UniqueConstraint", oUC.GetTexts() & " 已存在,不能重复!")
                    Return False
                End If
            Next
            Return True
        End Function
        ''' <summary>INSERT of, or UPDATE by key of, the given fields' buffer values. Binary values go as parameters.</summary>
        Private Function pWrite(ByVal bInsert As Boolean, ByVal oFields As List(Of TField)) As Boolean
            Dim sKey As String = m_Table.GetWhereSegment("")
            If Not bInsert AndAlso Len(sKey) < 1 Then
                DB.Errors.Add(2, m_Table.TableName, "没有主键,不能更新记录")
                Return False
            End If
            Dim oParams As lbnDB.CProcParamList = Nothing
            Dim oCols As New List(Of String), oVals As New List(Of String)
            For Each oFld As TField In oFields
                Dim sVal As String
                If oFld.IsBinary() Then
                    If oParams Is Nothing Then oParams = New lbnDB.CProcParamList()
                    sVal = "@" & oFld.Name
                    oParams.AddParam(oFld.Name, If(oFld.Value, DBNull.Value))
                Else
                    sVal = oFld.AddCValue()
                End If
                oCols.Add(oFld.Name)
                oVals.Add(If(bInsert, sVal, oFld.Name & "=" & sVal))
            Next
            If oCols.Count < 1 Then Return True
            Dim sSql As String
            If bInsert Then
                sSql = DB.InsertHead & m_Table.TableName & " (" & String.Join(",", oCols) & ") values (" & String.Join(",", oVals) & ")"
            Else
                sSql = DB.UpdateHead & m_Table.TableName & " set " & String.Join(",", oVals) & TTableBase.ValidatedWhere(sKey)
            End If
            Return ActionDB.NonQuery(sSql, CommandType.Text, oParams) >= 0
        End Function

        ''' <summary>Deletes the row of this key, unless OnBeforeDelete vetoes. The record stays in Rows.</summary>
        Public Function Delete() As Boolean
            SetValuesToFields()
            If Not OnBeforeDelete() Then Return False
            Dim sKey As String = m_Table.GetWhereSegment("")
            If Len(sKey) < 1 Then
                DB.Errors.Add(2, m_Table.TableName, "没有主键,不能删除记录")
                Return False
            End If
            If ActionDB.NonQuery(DB.DeleteHead & m_Table.TableName & TTableBase.ValidatedWhere(sKey)) < 0 Then Return False
            m_State = lbeRecordState.Deleted
            OnAfterDelete()
            App.OnRecordSubmitted(Me, New CRecordSubmittedArgs(Me, lbeExpandEditStatus.Deleted))
            Return True
        End Function
    End Class

End Namespace
