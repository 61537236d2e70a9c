' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite
Imports lbDataAccessHelper.lbnDataAccess

Namespace lbDataAccessHelper.lbnDB

    ''' <summary>
    ''' Database kinds the library branches on. Firebird is 2 (the library casts 2 to it).
    ''' </summary>
    Public Enum lbeProviderType
        Access = 0
        SqlServer = 1
        MSSql = 1
        SQL = 1
        Firebird = 2
        Oledb = 3
        MySql = 4
        VistaDB = 5
    End Enum

    ''' <summary>
    ''' One input parameter of a stored procedure; Value may be changed before the list is run again.
    ''' </summary>
    Public Class CProcParam
        Public Name As String
        Public Value As Object
        Public DataType As MyDataTEnum
        Public Size As Integer
    End Class

    ''' <summary>
    ''' Named input parameters of a stored procedure, matched to the procedure's declared
    ''' parameters by name (without "@", case ignored).
    ''' </summary>
    Public Class CProcParamList
        Private m_Params As New List(Of CProcParam)
        ''' <summary>
        ''' nSize is a string length: longer texts are cut to it, as a sized parameter does.
        ''' </summary>
        Public Sub AddParam(ByVal sName As String, ByVal vValue As Object, Optional ByVal eType As MyDataTEnum = CType(0, MyDataTEnum), Optional ByVal nSize As Integer = 0)
            m_Params.Add(New CProcParam With {.Name = sName.TrimStart("@"c), .Value = vValue, .DataType = eType, .Size = nSize})
        End Sub
        ''' <summary>
        ''' The parameter of that name, or Nothing.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal sName As String) As CProcParam
            Get
                sName = sName.TrimStart("@"c)
                Return m_Params.Find(Function(p) String.Compare(p.Name, sName, True) = 0)
            End Get
        End Property
        Friend ReadOnly Property Params() As List(Of CProcParam)
            Get
                Return m_Params
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The DB object (App.DB, Table.DB): one connection to a SQLite database file standing in for
    ''' SQL Server. It reports SqlServer, accepts the T-SQL forms the library sends (Translate),
    ''' keeps stored procedures of the schema script in the table lb_procedures and runs them by
    ''' name. Statements never throw: failures go to Errors, which is cleared at the start of each
    ''' statement run outside BeginTask/BeginTransaction, and when the outermost of those opens.
    ''' </summary>
    Public Class lbcDBBase
        Private Const PROC_TABLE As String = "lb_procedures"
        Private Const LIT As Char = ChrW(1)
        Private m_DBFile As String
        Private m_Conn As SqliteConnection
        Private m_Trans As SqliteTransaction
        Private m_TransLevel As Integer = 0
        Private m_TaskLevel As Integer = 0
        Private m_Errors As New CErrors

        ''' <summary>
        ''' sDBFile is the SQLite database file; it is opened on first use (and created if absent).
        ''' </summary>
        Public Sub New(ByVal sDBFile As String)
            m_DBFile = sDBFile
        End Sub

        Public ReadOnly Property ProviderType() As lbeProviderType
            Get
                Return lbeProviderType.SqlServer
            End Get
        End Property
        Public ReadOnly Property Errors() As CErrors
            Get
                Return m_Errors
            End Get
        End Property
        Public Function HasError() As Boolean
            Return m_Errors.Count() > 0
        End Function
        ''' <summary>
        ''' Shows the first error, if any; the list is kept.
        ''' </summary>
        Public Sub DisplayErrorMsgIfExist()
            m_Errors.DisplayErrorMsgIfExist()
        End Sub

#Region "SQL keywords and literals"
        Public Function SelectHead() As String
            Return "select "
        End Function
        Public Function DeleteHead() As String
            Return "delete from "
        End Function
        Public Function UpdateHead() As String
            Return "update "
        End Function
        Public Function InsertHead() As String
            Return "insert into "
        End Function
        ''' <summary>
        ''' "top n " with a trailing space, since callers write SelectHead &amp; TopKeyWords(20) &amp; sFields.
        ''' </summary>
        Public Function TopKeyWords(ByVal n As Integer) As String
            Return "top " & n & " "
        End Function
        ''' <summary>
        ''' The value as a SQL literal: text quoted with ' doubled; dates (and strings made by
        ''' CStr of a date) as 'yyyy-MM-dd HH:mm:ss'; numbers invariant; True/False as 1/0;
        ''' Nothing as null.
        ''' </summary>
        Public Function AddC(ByVal vValue As Object) As String
            If TypeOf vValue Is String AndAlso IsDate(vValue) AndAlso CStr(CDate(vValue)) = CStr(vValue) Then vValue = CDate(vValue)
            Dim v As Object = DbValue(vValue)
            If IsDBNull(v) Then Return "null"
            Dim eCode As TypeCode = Type.GetTypeCode(v.GetType())
            If eCode >= TypeCode.SByte AndAlso eCode <= TypeCode.Decimal Then Return Convert.ToString(v, CultureInfo.InvariantCulture)
            Return Quote(CStr(v))
        End Function
        Public Function AddNC(ByVal s As String) As String
            Return "N" & Quote(s)
        End Function
        Public Function AddCLike(ByVal s As String) As String
            Return Quote("%" & s & "%")
        End Function
        Public Function AddNCLike(ByVal s As String) As String
            Return "N" & AddCLike(s)
        End Function
        Public Function AddIsNull(ByVal sExpr As String, ByVal vDefault As Object) As String
            Return "isnull(" & sExpr & "," & AddC(vDefault) & ")"
        End Function
        Private Shared Function Quote(ByVal s As String) As String
            Return "'" & (s & "").Replace("'", "''") & "'"
        End Function
        ''' <summary>
        ''' A value as stored: dates as text, booleans as 1/0, enums and whole Decimals as Long, Single and Decimal
        ''' as Double (Single rounded to its 7 digits), texts cut to nSize when given.
        ''' </summary>
        Private Shared Function DbValue(ByVal v As Object, Optional ByVal nSize As Integer = 0) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
            If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            If TypeOf v Is [Enum] Then Return Convert.ToInt64(v)
            ' A whole number within a Long (a 16-digit order number, a 64-bit ID) stays exact.
            If TypeOf v Is Decimal AndAlso Math.Abs(CDec(v)) <= Long.MaxValue AndAlso Decimal.Truncate(CDec(v)) = CDec(v) Then Return CLng(v)
            If TypeOf v Is Single OrElse TypeOf v Is Decimal Then Return CDbl(CDec(v))
            If TypeOf v Is Char Then Return CStr(v)
            If TypeOf v Is Drawing.Image Then
                Using oStream As New MemoryStream()
                    CType(v, Drawing.Image).Save(oStream, Drawing.Imaging.ImageFormat.Png)
                    Return oStream.ToArray()
                End Using
            End If
            If TypeOf v Is String AndAlso nSize > 0 AndAlso CStr(v).Length > nSize Then Return CStr(v).Substring(0, nSize)
            Return v
        End Function
#End Region

#Region "Connection, tasks and transactions"
        ''' <summary>
        ''' Closes any open connection and opens it again; False with the reason in Errors.
        ''' </summary>
        Public Function Connect() As Boolean
            ReleaseResouce()
            Try
                Command("select 1", Nothing).Dispose()
                Return True
            Catch ex As Exception
                AddError("Connect", ex, m_DBFile)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Closes the connection (an open transaction is rolled back), so that the file can be
        ''' copied; the next statement opens it again.
        ''' </summary>
        Public Sub ReleaseResouce()
            m_TransLevel = 0
            m_Trans = Nothing
            If m_Conn IsNot Nothing Then m_Conn.Dispose()
            m_Conn = Nothing
        End Sub
        ''' <summary>
        ''' Groups statements: errors accumulate until the matching EndTask (nesting is counted).
        ''' </summary>
        Public Sub BeginTask()
            OpenScope()
            m_TaskLevel += 1
        End Sub
        Public Sub EndTask()
            If m_TaskLevel > 0 Then m_TaskLevel -= 1
        End Sub
        ''' <summary>
        ''' One transaction on the shared connection; nested calls only count, the outermost
        ''' Commit commits and any Rollback rolls the whole transaction back.
        ''' </summary>
        Public Sub BeginTransaction()
            OpenScope()
            m_TransLevel += 1
            If m_TransLevel > 1 Then Return
            Try
                Command("select 1", Nothing).Dispose()
                m_Trans = m_Conn.BeginTransaction()
            Catch ex As Exception
                AddError("BeginTransaction", ex, "")
            End Try
        End Sub
        Public Sub CommitTransaction()
            If m_TransLevel = 0 Then Return
            m_TransLevel -= 1
            If m_TransLevel = 0 Then EndTransaction(True)
        End Sub
        Public Sub RollbackTransaction()
            If m_TransLevel = 0 Then Return
            m_TransLevel = 0
            EndTransaction(False)
        End Sub
        Private Sub EndTransaction(ByVal bCommit As Boolean)
            If m_Trans Is Nothing Then Return
            Try
                If bCommit Then m_Trans.Commit() Else m_Trans.Rollback()
            Catch ex As Exception
                AddError(If(bCommit, "CommitTransaction", "RollbackTransaction"), ex, "")
            Finally
                m_Trans.Dispose()
                m_Trans = Nothing
            End Try
        End Sub
        Private Sub OpenScope()
            If m_TaskLevel = 0 AndAlso m_TransLevel = 0 Then m_Errors.Clear()
        End Sub
        Private Sub AddError(ByVal sSource As String, ByVal ex As Exception, ByVal sSQL As String)
            m_Errors.Add(1, sSource & If(Len(sSQL) > 0, ": " & sSQL, ""), ex.Message)
        End Sub
#End Region

#Region "Running SQL"
        Private Function Command(ByVal sSQL As String, ByVal oParams As Dictionary(Of String, Object)) As SqliteCommand
            If m_Conn Is Nothing Then
                Dim oConn As New SqliteConnection("Data Source=" & m_DBFile & ";Version=3;")
                oConn.Open()
                m_Conn = oConn
            End If
            Dim oCmd As New SqliteCommand(sSQL, m_Conn, m_Trans)
            If oParams IsNot Nothing Then
                For Each kv In oParams
                    oCmd.Parameters.Add(New SqliteParameter("@" & kv.Key, kv.Value))
                Next
            End If
            Return oCmd
        End Function
        Private Function Query(ByVal sSQL As String, ByVal oParams As Dictionary(Of String, Object)) As DataTable
            Dim dt As New DataTable
            Using oCmd = Command(sSQL, oParams), oAdapter As New SqliteDataAdapter(oCmd)
                oAdapter.Fill(dt)
            End Using
            Return dt
        End Function
        Private Function Execute(ByVal sSQL As String, ByVal oParams As Dictionary(Of String, Object)) As Integer
            Using oCmd = Command(sSQL, oParams)
                Return oCmd.ExecuteNonQuery()
            End Using
        End Function
        ''' <summary>
        ''' Runs oAction inside a savepoint: all of it or, when it throws, none of it.
        ''' </summary>
        Private Sub AllOrNothing(ByVal oAction As Action)
            Execute("savepoint lb_sp", Nothing)
            Try
                oAction()
            Catch
                Execute("rollback to lb_sp", Nothing)
                Throw
            Finally
                Execute("release lb_sp", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' The rows of a query; an empty table (never Nothing) when it fails.
        ''' </summary>
        Public Function GetDataTable(ByVal sSQL As String) As DataTable
            OpenScope()
            Try
                Return Query(Translate(sSQL), Nothing)
            Catch ex As Exception
                AddError("GetDataTable", ex, sSQL)
                Return New DataTable
            End Try
        End Function
        ''' <summary>
        ''' Runs a statement and returns the rows affected, -1 when it fails. oParams may be a
        ''' CProcParamList whose names appear as @Name in the SQL; with CommandType.StoredProcedure
        ''' sSQL is a procedure name.
        ''' </summary>
        Public Function NonQuery(ByVal sSQL As String, Optional ByVal eCmdType As CommandType = CommandType.Text, Optional ByVal oParams As Object = Nothing) As Integer
            If eCmdType = CommandType.StoredProcedure Then Return ExecProcEx(sSQL, oParams)
            OpenScope()
            Try
                Dim oValues As Dictionary(Of String, Object) = Nothing
                If oParams IsNot Nothing Then
                    oValues = New Dictionary(Of String, Object)
                    For Each p In CType(oParams, CProcParamList).Params
                        oValues(p.Name) = DbValue(p.Value, p.Size)
                    Next
                End If
                Return Execute(Translate(sSQL), oValues)
            Catch ex As Exception
                AddError("NonQuery", ex, sSQL)
                Return -1
            End Try
        End Function
        Public Function ExecSql(ByVal sSQL As String) As Integer
            Return NonQuery(sSQL)
        End Function
        Public Function CheckExist(ByVal sSQL As String) As Boolean
            Return GetDataTable(sSQL).Rows.Count > 0
        End Function
#End Region

#Region "Stored procedures and schema scripts"
        ''' <summary>
        ''' Runs a stored procedure with named parameters; the rows affected by its last
        ''' statement, -1 when it fails (then none of its statements took effect).
        ''' </summary>
        Public Function ExecProcEx(ByVal sProcName As String, ByVal oParams As CProcParamList) As Integer
            Dim nAffected As Integer = 0
            If RunProc(sProcName, oParams, Nothing, nAffected) Is Nothing Then Return -1
            Return nAffected
        End Function
        ''' <summary>
        ''' Runs a stored procedure with named parameters and returns its last select's rows.
        ''' </summary>
        Public Function ExecProcReturnDTEx(ByVal sProcName As String, ByVal oParams As CProcParamList) As DataTable
            Return If(RunProc(sProcName, oParams, Nothing, 0), New DataTable)
        End Function
        ''' <summary>
        ''' The same with the values given in the procedure's declared parameter order.
        ''' </summary>
        Public Function ExecProcReturnDT(ByVal sProcName As String, ByVal ParamArray vValues() As Object) As DataTable
            Return If(RunProc(sProcName, Nothing, vValues, 0), New DataTable)
        End Function

        ''' <summary>
        ''' Runs the body kept by RunScriptFile: statements split at ";", each translated, with
        ''' the parameters bound by name (undeclared ones are null). Also understood:
        ''' "if [not] exists (select ...) statement" and "raiserror('message', ...)", which fails
        ''' the procedure with that message. Returns the last select's rows (an empty table when
        ''' there is none) or Nothing when it failed.
        ''' </summary>
        Private Function RunProc(ByVal sName As String, ByVal oNamed As CProcParamList, ByVal vValues() As Object, ByRef nAffected As Integer) As DataTable
            OpenScope()
            Try
                Dim dtProc = Query("select ParamList, Body from " & PROC_TABLE & " where ProcName=@Name", New Dictionary(Of String, Object) From {{"Name", sName}})
                If dtProc.Rows.Count = 0 Then Throw New ApplicationException("Could not find stored procedure '" & sName & "'.")
                Dim oValues As New Dictionary(Of String, Object)
                Dim nIndex As Integer = 0
                For Each m As Match In Regex.Matches(CStr(dtProc.Rows(0)("ParamList")), "@(\w+)")
                    Dim v As Object = Nothing, nSize As Integer = 0
                    If oNamed IsNot Nothing Then
                        Dim p = oNamed(m.Groups(1).Value)
                        If p IsNot Nothing Then v = p.Value : nSize = p.Size
                    ElseIf vValues IsNot Nothing AndAlso nIndex < vValues.Length Then
                        v = vValues(nIndex)
                    End If
                    oValues(m.Groups(1).Value) = DbValue(v, nSize)
                    nIndex += 1
                Next
                Dim oLits As New List(Of String)
                Dim sBody As String = Mask(CStr(dtProc.Rows(0)("Body")), oLits)
                Dim dtLast As New DataTable, nLast As Integer = 0
                AllOrNothing(Sub()
                                 For Each sStmt In sBody.Split(";"c)
                                     RunProcStatement(sStmt, oLits, oValues, dtLast, nLast)
                                 Next
                             End Sub)
                nAffected = nLast
                Return dtLast
            Catch ex As Exception
                AddError(sName, ex, "")
                Return Nothing
            End Try
        End Function
        Private Sub RunProcStatement(ByVal sStmt As String, ByVal oLits As List(Of String), ByVal oValues As Dictionary(Of String, Object), ByRef dtLast As DataTable, ByRef nAffected As Integer)
            If sStmt.Trim().Length = 0 Then Return
            Dim m As Match = Regex.Match(sStmt, "^\s*if\s+(not\s+)?exists\s*\(", RegexOptions.IgnoreCase)
            If m.Success Then
                Dim nEnd As Integer = FindAtDepth0(sStmt, m.Length, ")"c)
                Dim bExists As Boolean = Query(Unmask(TranslateMasked(sStmt.Substring(m.Length, nEnd - m.Length)), oLits), oValues).Rows.Count > 0
                If bExists <> m.Groups(1).Success Then RunProcStatement(sStmt.Substring(nEnd + 1), oLits, oValues, dtLast, nAffected)
                Return
            End If
            m = Regex.Match(sStmt, "^\s*raiserror\s*\(\s*" & LIT & "(\d+)" & LIT, RegexOptions.IgnoreCase)
            If m.Success Then
                Dim sLit As String = oLits(CInt(m.Groups(1).Value))
                Throw New ApplicationException(sLit.Substring(1, sLit.Length - 2).Replace("''", "'"))
            End If
            Dim sSQL As String = Unmask(TranslateMasked(sStmt), oLits)
            If Regex.IsMatch(sStmt, "^\s*(select|with)\b", RegexOptions.IgnoreCase) Then
                dtLast = Query(sSQL, oValues)
            Else
                nAffected = Execute(sSQL, oValues)
            End If
        End Sub

        ''' <summary>
        ''' Runs a .sql schema script batch by batch (a batch ends at a line "GO"), all of it or
        ''' nothing. A batch "create procedure Name @p1 type, @p2 type ... as body" is stored in
        ''' lb_procedures (replacing one of that name) instead of being run; other batches are
        ''' statements separated by ";", translated like any SQL; a "create trigger" batch is one
        ''' statement. False with the reason in Errors.
        ''' </summary>
        Public Function RunScriptFile(ByVal sFile As String) As Boolean
            OpenScope()
            Try
                Dim sText As String = File.ReadAllText(sFile)
                AllOrNothing(Sub()
                                 Execute("create table if not exists " & PROC_TABLE & " (ProcName varchar(128) not null primary key collate nocase, ParamList text, Body text)", Nothing)
                                 For Each sBatch In Regex.Split(sText, "^[ \t]*go[ \t]*\r?$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                                     Dim oLits As New List(Of String)
                                     Dim sMasked As String = Mask(sBatch, oLits)
                                     Dim m As Match = Regex.Match(sMasked, "^\s*create\s+proc(?:edure)?\s+\[?(\w+)\]?(.*?)\bas\b(.*)$", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                                     If m.Success Then
                                         Execute("insert or replace into " & PROC_TABLE & " (ProcName, ParamList, Body) values (@Name, @Params, @Body)",
                                                 New Dictionary(Of String, Object) From {{"Name", m.Groups(1).Value}, {"Params", Unmask(m.Groups(2).Value, oLits)}, {"Body", Unmask(m.Groups(3).Value, oLits)}})
                                     Else
                                         ' A batch "create trigger ... begin ...; end" is one statement.
                                         Dim aStmts() As String = If(Regex.IsMatch(sMasked, "^\s*create\s+trigger\b", RegexOptions.IgnoreCase), {sMasked}, sMasked.Split(";"c))
                                         For Each sStmt In aStmts
                                             If sStmt.Trim().Length > 0 Then Execute(Unmask(TranslateMasked(sStmt), oLits), Nothing)
                                         Next
                                     End If
                                 Next
                             End Sub)
                Return True
            Catch ex As Exception
                AddError("RunScriptFile", ex, sFile)
                Return False
            End Try
        End Function
#End Region

#Region "T-SQL to SQLite"
        ''' <summary>
        ''' The one place where the T-SQL that the library sends becomes SQLite: string literals
        ''' are kept as they are (N'..' loses its N), comments are dropped, and in each statement
        ''' getdate() becomes local now, isnull( becomes ifnull(, DateDiff(Day|Year, a, b) the number of
        ''' day or year boundaries from a to b, DateAdd(Day|Year, n, d) the date moved by n, and
        ''' "select [distinct] top n ..." ends in "limit n".
        ''' </summary>
        Private Shared Function Translate(ByVal sSQL As String) As String
            Dim oLits As New List(Of String)
            Dim sParts() As String = Mask(sSQL, oLits).Split(";"c)
            For i As Integer = 0 To sParts.Length - 1
                sParts(i) = TranslateMasked(sParts(i))
            Next
            Return Unmask(String.Join(";", sParts), oLits)
        End Function
        ''' <summary>
        ''' Replaces each string literal by a marker (LIT index LIT) kept in oLits, drops "--"
        ''' comments and the N of N'..'.
        ''' </summary>
        Private Shared Function Mask(ByVal sSQL As String, ByVal oLits As List(Of String)) As String
            Dim sb As New StringBuilder
            Dim i As Integer = 0
            While i < sSQL.Length
                Dim c As Char = sSQL(i)
                If c = "'"c Then
                    Dim j As Integer = i + 1
                    While j < sSQL.Length AndAlso Not (sSQL(j) = "'"c AndAlso (j + 1 >= sSQL.Length OrElse sSQL(j + 1) <> "'"c))
                        j += If(sSQL(j) = "'"c, 2, 1)
                    End While
                    j = Math.Min(j, sSQL.Length - 1)
                    Dim n As Integer = sb.Length
                    If n > 0 AndAlso Char.ToUpperInvariant(sb(n - 1)) = "N"c AndAlso (n = 1 OrElse Not (Char.IsLetterOrDigit(sb(n - 2)) OrElse sb(n - 2) = "_"c)) Then sb.Length = n - 1
                    oLits.Add(sSQL.Substring(i, j - i + 1))
                    sb.Append(LIT).Append(oLits.Count - 1).Append(LIT)
                    i = j + 1
                ElseIf c = "-"c AndAlso i + 1 < sSQL.Length AndAlso sSQL(i + 1) = "-"c Then
                    While i < sSQL.Length AndAlso sSQL(i) <> vbLf
                        i += 1
                    End While
                Else
                    sb.Append(c)
                    i += 1
                End If
            End While
            Return sb.ToString()
        End Function
        Private Shared Function Unmask(ByVal sMasked As String, ByVal oLits As List(Of String)) As String
            Return Regex.Replace(sMasked, LIT & "(\d+)" & LIT, Function(m) oLits(CInt(m.Groups(1).Value)))
        End Function
        Private Shared Function TranslateMasked(ByVal s As String) As String
            s = Regex.Replace(s, "\bgetdate\s*\(\s*\)", "datetime('now','localtime')", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "\bisnull\s*\(", "ifnull(", RegexOptions.IgnoreCase)
            ' DateDiff(Day|Year, a, b): day or year boundaries from a to b; DateAdd(Day|Year, n, d).
            Const DATEFN As String = "\b(datediff|dateadd)\s*\(\s*(day|dd|d|year|yyyy|yy)\s*,"
            Dim m As Match = Regex.Match(s, DATEFN, RegexOptions.IgnoreCase)
            While m.Success
                Dim nStart As Integer = m.Index + m.Length
                Dim nComma As Integer = FindAtDepth0(s, nStart, ","c)
                Dim nEnd As Integer = FindAtDepth0(s, nComma + 1, ")"c)
                Dim sA As String = s.Substring(nStart, nComma - nStart), sB As String = s.Substring(nComma + 1, nEnd - nComma - 1)
                Dim bYear As Boolean = m.Groups(2).Value.StartsWith("y", StringComparison.OrdinalIgnoreCase)
                Dim sNew As String
                If String.Compare(m.Groups(1).Value, "dateadd", True) = 0 Then
                    sNew = "datetime(" & sB & ",(" & sA & ")||' " & If(bYear, "years", "days") & "')"
                ElseIf bYear Then
                    sNew = "(cast(strftime('%Y'," & sB & ") as integer) - cast(strftime('%Y'," & sA & ") as integer))"
                Else
                    sNew = "cast(julianday(date(" & sB & ")) - julianday(date(" & sA & ")) as integer)"
                End If
                s = s.Substring(0, m.Index) & sNew & s.Substring(nEnd + 1)
                m = Regex.Match(s, DATEFN, RegexOptions.IgnoreCase)
            End While
            m = Regex.Match(s, "^(\s*select\s+(?:distinct\s+)?)top\s*\(?\s*(\d+)\s*\)?\s*", RegexOptions.IgnoreCase)
            If m.Success Then s = m.Groups(1).Value & s.Substring(m.Length).TrimEnd() & " limit " & m.Groups(2).Value
            Return s
        End Function
        ''' <summary>
        ''' Position of cTarget at parenthesis depth 0 from nStart (a ")" closing the enclosing one).
        ''' </summary>
        Private Shared Function FindAtDepth0(ByVal s As String, ByVal nStart As Integer, ByVal cTarget As Char) As Integer
            Dim nDepth As Integer = 0
            For i As Integer = nStart To s.Length - 1
                If s(i) = cTarget AndAlso nDepth = 0 Then Return i
                If s(i) = "("c Then nDepth += 1
                If s(i) = ")"c Then nDepth -= 1
            Next
            Throw New ApplicationException("Unbalanced parentheses: " & s)
        End Function
#End Region
    End Class
End Namespace
