' Represents one row of an owner-scoped table and adds soft deletion on top of TRecordBase.
' PutToRecycle sets DeleteFlag to 1, RestoreFromRecycle sets it back to 0, and DeleteFromRecycle
' removes a flagged row for good. Each one first copies the record's values into the table fields
' with SetValuesToFields, builds its SQL from the table's where segment, and judges success by the
' DB error count. On success it raises App.OnRecordSubmitted and notifies App.RecycleTbl.
' SyncWithFields moves RegisterID, DeleteFlag and OpUserID between the record and the field list,
' and the Generate methods stamp the current operator.
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Public Class TVIPCardRecord
    Inherits TRecordBase
    Public Shadows ReadOnly Property App() As TCommonApplicationLib
        Get
            Return CType(MyBase.App, TCommonApplicationLib)
        End Get
    End Property
    Public ReadOnly Property RegisterID() As Integer
        Get
            Return CType(Table, TVIPCardTable).RegisterID
        End Get
    End Property
    Public ReadOnly Property CurShopOwnerUserID() As Integer
        Get
            Return App.ShopOwnerUserID
        End Get
    End Property
    Public Function GetOpWorkerNo() As String
        If Not App.CurrentUser Is Nothing Then
            Return App.CurrentUser.WorkerNo
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' With no logged-in user the result is 0, just as GetOpWorkerNo gives an empty string, so rows
    ''' written without a session carry OpUserID 0.
    ''' </summary>
    Public Function GetOpUserID() As Integer
        If Not App.CurrentUser Is Nothing Then
            Return App.CurrentUser.UserID
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Defaults to the delete veto, so any rule that blocks Delete also blocks moving the record to
    ''' the recycle bin.
    ''' </summary>
    Protected Overridable Function OnBeforePutToRecycle() As Boolean
        Return OnBeforeDelete()
    End Function
    Protected Overridable Sub OnAfterPutToRecycle()
    End Sub
    ''' <summary>
    ''' 0 for a live row and 1 once it is in the recycle bin, matching the DeleteFlag values the SQL
    ''' below writes.
    ''' </summary>
    Public Dim DeleteFlag As Byte = 0
    Public Dim OpUserID As Integer = 0
    Public Overridable Function PutToRecycle() As Boolean
        SetValuesToFields()
        ' Cache applications skip the OnBeforePutToRecycle veto and always run the update.
        If App.IsCacheApp OrElse OnBeforePutToRecycle() Then
            Dim bSuccess As Boolean, sSQL$
            Dim v = Table
            Dim sModifyDate$ = DB.AddC(Now)
            sSQL = v.DB.UpdateHead & " " & v.TableName & " set DeleteFlag=1," & _
                "Modify_Date=" & sModifyDate & ",OpUserID=" & GetOpUserID() & " " & ValidatedWhere(v.GetWhereSegment(""))
            v.DB.ExecSql(sSQL)
            v.DB.DisplayErrorMsgIfExist()
            bSuccess = (v.DB.Errors.Count() < 1)

            If bSuccess Then '通知其他子应用，有记录已放入回收站
                '刷新操作人
                Dim e = New CRecordSubmittedArgs(Me, lbeExpandEditStatus.PutToRecycle)
                v.App.OnRecordSubmitted(Me, e)

                App.RecycleTbl.AfterRecord_PutToRecycle(Me)
                OnAfterPutToRecycle()

                ' Checked again so that an error raised by the event handlers, the recycle table
                ' or the after-hook makes the call return False even though the update itself
                ' succeeded.
                bSuccess = (v.DB.Errors.Count() < 1)
            End If
            Return bSuccess
        End If
        Return False
    End Function
    Public Overridable Function RestoreFromRecycle() As Boolean
        SetValuesToFields()
        Dim bSuccess As Boolean
        Dim v = Table
        Dim sModifyDate$ = DB.AddC(Now)
        Dim sSQL = v.DB.UpdateHead & " " & v.TableName & " set DeleteFlag=0," & _
            "Modify_Date=" & sModifyDate & ValidatedWhere(v.GetWhereSegment(""))
        v.DB.ExecSql(sSQL)
        v.DB.DisplayErrorMsgIfExist()
        bSuccess = (v.DB.Errors.Count() < 1)

        If bSuccess Then
            '刷新操作人
            Dim e = New CRecordSubmittedArgs(Me, lbeExpandEditStatus.RestoreFromRecycle)
            v.App.OnRecordSubmitted(Me, e)

            App.RecycleTbl.AfterRecord_RestoreFromRecycle(Me)
            bSuccess = (v.DB.Errors.Count() < 1)
        End If
        Return bSuccess
    End Function
    Public Overridable Function DeleteFromRecycle() As Boolean
        Dim bSuccess As Boolean = False
        SetValuesToFields()
        ' Only a record already flagged as recycled can be deleted permanently; a live record
        ' returns False without touching the database.
        If DeleteFlag > 0 Then
            bSuccess = Delete()
            If bSuccess Then
                App.RecycleTbl.AfterRecord_DeleteFromRecycle(Me)
                bSuccess = App.DB.Errors.Count() < 1
            End If
        End If
        Return bSuccess
    End Function
    Public Sub New(ByVal oTable As TVIPCardTable)
        MyBase.New(oTable)
    End Sub

    Public Overrides Sub GenerateValuesForNewRecord()
        MyBase.GenerateValuesForNewRecord()
        ' Stamps the current operator on every table except VIP_Users.
        If Table.TableName <> "VIP_Users" Then OpUserID = GetOpUserID()
    End Sub
    Public Overrides Sub GenerateValuesForModify()
        MyBase.GenerateValuesForModify()
        If Table.TableName <> "VIP_Users" Then OpUserID = GetOpUserID()
    End Sub

    ''' <summary>
    ''' When writing to the fields, RegisterID comes from the table rather than from the record, so
    ''' the row is saved under the table's current owner; reading back does not touch RegisterID.
    ''' Each column is guarded with ContainsKey, so tables without it are skipped.
    ''' </summary>
    Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        MyBase.SyncWithFields(bRecordToField)
        With Table.Fields
            If bRecordToField Then
                If .ContainsKey("RegisterID") Then .Item("RegisterID").Value = RegisterID
                If .ContainsKey("DeleteFlag") Then .Item("DeleteFlag").Value = DeleteFlag
                If .ContainsKey("OpUserID") Then .Item("OpUserID").Value = OpUserID
            Else
                If .ContainsKey("INSERT_DATE") Then Insert_Date = .Item("INSERT_DATE").Value
                If .ContainsKey("MODIFY_DATE") Then Modify_Date = .Item("MODIFY_DATE").Value
                If .ContainsKey("DeleteFlag") Then DeleteFlag = .Item("DeleteFlag").Value
                If .ContainsKey("OpUserID") Then OpUserID = .Item("OpUserID").Value
            End If
        End With
    End Sub
    ''' <summary>
    ''' Import hooks that accept every row by default; subclasses override them to reject or
    ''' post-process imported records.
    ''' </summary>
    Public Overridable Function CheckImportValidated() As Boolean
        Return True
    End Function
    Public Overridable Function OnAfterImportRecord() As Boolean
        Return True
    End Function
End Class
