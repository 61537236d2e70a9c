' Hands out sequential Int64 IDs per (table name, field name) pair and keeps the last value issued
' in the Sys_IDGenerator table. On SQL Server, gGenerateID passes the register, table and field to
' the stored procedure lbsGenerateID. On other providers it reads the matching counter row, adds
' one to MaxID (or starts at 1), and writes the row back. gRestoreMaxID raises a stored counter to
' the real maximum found in the target table. RestoreMaxIDToZero resets every counter of one table
' to 0.
Imports lbDataAccessHelper.lbnDataAccess

Public Class CIDGeneratorTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' One counter row: TableName and FieldName pick the counter, and MaxID holds the last value
    ''' issued for it.
    ''' </summary>
    Public Class CIDGeneratorTblRecord
        Inherits TVIPCardRecord

        Public TableName As String = ""
        Public MaxID As Int64 = 0
        Public FieldName As String = ""

        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' True copies the three members into the table's field list before a write; False reads
        ''' the field values back into the members. The base call runs first so inherited members
        ''' sync too.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            Dim oFieldList As TFieldList = Table.Fields
            With oFieldList
                If bRecordToField Then
                    .Item("TableName").Value = Me.TableName
                    .Item("MaxID").Value = Me.MaxID
                    .Item("FieldName").Value = Me.FieldName
                Else
                    Me.TableName = .Item("TableName").Value
                    Me.MaxID = .Item("MaxID").Value
                    Me.FieldName = .Item("FieldName").Value
                End If
            End With
        End Sub
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
        ''' <summary>
        ''' Takes Max(FieldName) from the table named by TableName, limited to the current
        ''' RegisterID, and passes it through NZN. TableName and FieldName must be set first. If the
        ''' query returns no table or no rows, the result is 0.
        ''' </summary>
        Public Function GetActualMaxID() As Int64
            Dim sSql As String = DB.SelectHead() & " Max(" & Me.FieldName & ") as MaxID from " & Me.TableName _
            & " where RegisterID=" & Me.RegisterID

            Dim oDt = DB.GetDataTable(sSql)
            If Not oDt Is Nothing Then
                If oDt.Rows.Count > 0 Then
                    Return NZN(oDt.Rows(0).Item(0))
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        End Function
    End Class

    ''' <summary>
    ''' Set only by the second constructor and read back through GroupID.
    ''' </summary>
    Private m_GroupID As Integer = 0
    Public Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp, "Sys_IDGenerator")
        ' TableName plus FieldName form the composite key. MaxID is an 8-byte integer to match the
        ' Int64 member.
        With Me.Fields
            With .AddTextField("TableName", "表名称", 70)
                ' TableName and FieldName together form the key.
                .IsPrimaryKey = True
            End With
            With .AddTextField("FieldName", "字段名称", 70)
                .IsPrimaryKey = True
                .ShowInGrid = True
            End With
            .AddNumericField("MaxID", "最大值", MyNumericDataType.mntInteger8)
        End With
    End Sub
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal nGroupID As Integer)
        Me.New(oApp)
        m_GroupID = nGroupID
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CIDGeneratorTblRecord(Me)
    End Function
    ''' <summary>
    ''' Uses the one-argument constructor, so the new table's GroupID is 0 whatever this table's
    ''' GroupID is.
    ''' </summary>
    Public Overrides Function NewTable() As TTableBase
        Return New CIDGeneratorTbl(Me.App)
    End Function
    ReadOnly Property GroupID() As Integer
        Get
            Return m_GroupID
        End Get
    End Property
    ''' <summary>
    ''' Returns the next ID for sTableName/sFieldName under the application's RegisterID.
    ''' </summary>
    Shared Function gGenerateID(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, ByVal sFieldName As String) As Int64
        If oApp.DB.ProviderType = lbDataAccessHelper.lbnDB.lbeProviderType.msSql Then
            Dim oPL As New lbDataAccessHelper.lbnDB.CProcParamList
            With oPL
                .AddParam("RegisterID", oApp.RegisterID, MyDataTEnum.mdtInteger)
                .AddParam("TableName", sTableName, MyDataTEnum.mdtText, 70)
                .AddParam("FieldName", sFieldName, MyDataTEnum.mdtText, 70)
            End With

            Dim oDt = oApp.DB.ExecProcReturnDTEx("lbsGenerateID", oPL)
            ' The ID is the first column of the first row. An empty result gives 1.
            If oDt.Rows.Count > 0 Then
                Return oDt.Rows(0).Item(0)
            Else
                Return 1
            End If
        Else
            ' Fallback read-increment-write: a stored MaxID of 41 yields 42, which is stored and
            ' returned. A missing row yields 1.
            Dim oGenIDT As New CIDGeneratorTbl(oApp)
            With CType(oGenIDT.NewRecord(), CIDGeneratorTblRecord)
                .TableName = sTableName
                .FieldName = sFieldName
                Dim nGenedID As Int64 = 0
                If .GetDetail() Then
                    nGenedID = .MaxID + 1
                Else
                    nGenedID = 1
                End If
                .MaxID = nGenedID
                .FieldName = sFieldName
                ' Writes the new MaxID back so the next call continues from it.
                .SubmitExtend()
                Return nGenedID
            End With
        End If
    End Function
    ''' <summary>
    ''' Convenience overload that takes the App and table name from the destination table.
    ''' </summary>
    Shared Function gGenerateID(ByVal oDestTable As TVIPCardTable, ByVal sFieldName As String) As Int64
        Return CIDGeneratorTbl.gGenerateID(oDestTable.App, oDestTable.TableName, sFieldName)
    End Function

    ''' <summary>
    ''' Sets MaxID to 0 for every field counter of sTableName under the current RegisterID, so the
    ''' next fallback generation for that table returns 1.
    ''' </summary>
    Sub RestoreMaxIDToZero(ByVal sTableName As String)
        Dim sSql As String = DB.UpdateHead() & " " & Me.TableName & " set MaxID=0 " _
        & " where RegisterID=" & Me.RegisterID & " and TableName=" & DB.AddC(sTableName)
        Me.DB.NonQuery(sSql)
    End Sub
    ''' <summary>
    ''' Created on the first gRestoreMaxID call with that caller's App, then reused by later calls.
    ''' </summary>
    Friend Shared gDefaultIDGenTbl As CIDGeneratorTbl = Nothing
    ''' <summary>
    ''' Returns the actual maximum found in the destination table, not the stored counter. Any
    ''' exception gives 0.
    ''' </summary>
    Shared Function gRestoreMaxID(ByVal oDestTable As TVIPCardTable, ByVal sFieldName As String) As Int64
        If gDefaultIDGenTbl Is Nothing Then
            gDefaultIDGenTbl = New CIDGeneratorTbl(oDestTable.App)
        End If
        Try
            With CType(gDefaultIDGenTbl.NewRecord(), CIDGeneratorTblRecord)
                .TableName = oDestTable.TableName
                .FieldName = sFieldName
                ' The actual maximum is read while TableName and FieldName are still set. If
                ' GetDetail finds no stored row, the names are set again so the submit below
                ' targets this pair.
                Dim nMaxID As Int64 = .GetActualMaxID()
                If Not .GetDetail Then
                    .TableName = oDestTable.TableName
                    .FieldName = sFieldName
                End If
                Dim bTmp As Boolean = False
                ' The counter only moves up. Stored 10 with actual 80 becomes 80. Stored 100 with
                ' actual 80 stays 100.
                If .MaxID < nMaxID Then
                    .MaxID = nMaxID
                    bTmp = .SubmitExtend(False)
                End If
                Return nMaxID
            End With
        Catch ex As Exception
            Return 0
        End Try
    End Function
End Class
