' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
' SQL segment glue, callable unqualified from records and enquiries. TTableBase forwards to these.
Namespace lbDataAccessHelper.lbnDataAccess

    Public Module mdlSqlSegments
        ''' <summary>"" for a blank condition, else " where " & condition (an existing "where" is kept).</summary>
        Public Function ValidatedWhere(ByVal sWhere As String) As String
            Return pValidated(sWhere, "where")
        End Function
        Public Function ValidatedOrderBy(ByVal sOrderBy As String) As String
            Return pValidated(sOrderBy, "order by")
        End Function
        Public Function ValidatedFrom(ByVal sFrom As String) As String
            Return pValidated(sFrom, "from")
        End Function
        Public Function MergeWhere_And(ByVal sWhere1 As String, ByVal sWhere2 As String) As String
            Return pMerge(sWhere1, sWhere2, "and")
        End Function
        Public Function MergeWhere_Or(ByVal sWhere1 As String, ByVal sWhere2 As String) As String
            Return pMerge(sWhere1, sWhere2, "or")
        End Function

        Private Function pValidated(ByVal s As String, ByVal sKeyWord As String) As String
            s = Trim(s)
            If Len(s) < 1 Then Return ""
            If s.StartsWith(sKeyWord & " ", StringComparison.OrdinalIgnoreCase) Then Return " " & s
            Return " " & sKeyWord & " " & s
        End Function
        Private Function pMerge(ByVal s1 As String, ByVal s2 As String, ByVal sOp As String) As String
            If Len(Trim(s1)) < 1 Then Return s2
            If Len(Trim(s2)) < 1 Then Return s1
            Return "(" & s1 & ") " & sOp & " (" & s2 & ")"
        End Function
    End Module

End Namespace

Namespace lbDataAccessHelper

''' <summary>Text helpers called fully qualified as lbDataAccessHelper.mdlFuncs.</summary>
Public Module mdlFuncs
    ''' <summary>Text after the last SepChars; the whole text when absent.</summary>
    Public Function RightString(ByVal sText As String, ByVal SepChars As String) As String
        Dim nPos As Integer = InStrRev(sText, SepChars)
        If nPos > 0 AndAlso Len(SepChars) > 0 Then Return Mid(sText, nPos + Len(SepChars))
        Return sText
    End Function
    ''' <summary>Text before the first SepChars, compared without case; the whole text when absent.</summary>
    Public Function LeftString(ByVal sText As String, ByVal SepChars As String) As String
        Dim nPos As Integer = InStr(1, sText, SepChars, CompareMethod.Text)
        If nPos > 0 Then Return Left(sText, nPos - 1)
        Return sText
    End Function
End Module

End Namespace
