Imports lbDataAccessHelper.lbnDataAccess

''' <summary>
''' Lookups of a record by a column other than its key (a name or a work number), shared by the
''' GetDetailExtend methods of the worker, category and vendor records.
''' </summary>
Friend Module mdlRecordLookup
    ''' <summary>
    ''' Loads into oRecord the first row of its table in the record's register whose sField equals
    ''' sValue (and that meets sMoreWhere, when given). Returns False, leaving the record as it
    ''' was, when no row matches. The text is quoted by the DB's AddC, because the DB object runs
    ''' SQL text only.
    ''' </summary>
    Friend Function gLoadByField(ByVal oRecord As TVIPCardRecord, ByVal sField As String, ByVal sValue As String, _
                                 Optional ByVal sMoreWhere As String = "") As Boolean
        Dim sWhere As String = "RegisterID=" & oRecord.RegisterID & " and " & sField & "=" & oRecord.SelectDB.AddC(sValue)
        sWhere = MergeWhere_And(sWhere, sMoreWhere)
        Dim sSql As String = oRecord.SelectDB.SelectHead & "* from " & oRecord.Table.TableName & ValidatedWhere(sWhere)
        Dim oDataTbl As DataTable = oRecord.SelectDB.GetDataTable(sSql)
        If oDataTbl.Rows.Count < 1 Then Return False
        oRecord.GetValuesFromDataTbl(oDataTbl, 0)
        Return True
    End Function
End Module
