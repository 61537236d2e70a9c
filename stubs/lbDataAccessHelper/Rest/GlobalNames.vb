' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
' These names sit in the global namespace because their callers (CFileManager.vb with no Imports,
' CtlMemberInfo.vb, CMemberBirthdayTbl.vb) reach no framework namespace that would hold them.

''' <summary>
''' An INI file: [Section] lines followed by Key=Value lines. Sections and keys are matched without
''' case; every WriteValue rewrites the file.
''' </summary>
Public Class CIni
    Private ReadOnly m_File As String

    Public Sub New(ByVal sIniFile As String)
        m_File = sIniFile
    End Sub

    Public ReadOnly Property FileName() As String
        Get
            Return m_File
        End Get
    End Property

    Public Function ReadValue(ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String) As String
        Dim oLines As List(Of String) = ReadLines()
        Dim nLine As Integer = FindKey(oLines, sSection, sKey, Nothing)
        If nLine < 0 Then Return sDefault
        Dim s As String = oLines(nLine)
        Return s.Substring(s.IndexOf("="c) + 1).Trim()
    End Function

    Public Sub WriteValue(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)
        Dim oLines As List(Of String) = ReadLines()
        Dim nInsertAt As Integer
        Dim nLine As Integer = FindKey(oLines, sSection, sKey, nInsertAt)
        Dim sLine As String = sKey & "=" & sValue
        If nLine >= 0 Then
            oLines(nLine) = sLine
        ElseIf nInsertAt >= 0 Then
            oLines.Insert(nInsertAt, sLine)
        Else
            oLines.Add("[" & sSection & "]")
            oLines.Add(sLine)
        End If
        Dim sDir As String = System.IO.Path.GetDirectoryName(m_File)
        If Len(sDir) > 0 AndAlso Not System.IO.Directory.Exists(sDir) Then System.IO.Directory.CreateDirectory(sDir)
        System.IO.File.WriteAllLines(m_File, oLines.ToArray(), System.Text.Encoding.UTF8)
    End Sub

    Private Function ReadLines() As List(Of String)
        If System.IO.File.Exists(m_File) Then
            Return New List(Of String)(System.IO.File.ReadAllLines(m_File, System.Text.Encoding.UTF8))
        End If
        Return New List(Of String)
    End Function

    ''' <summary>
    ''' Index of the key's line in the section, or -1. nInsertAt receives the line after the
    ''' section's last entry (-1 when the section is missing).
    ''' </summary>
    Private Shared Function FindKey(ByVal oLines As List(Of String), ByVal sSection As String, ByVal sKey As String, ByRef nInsertAt As Integer) As Integer
        Dim bInSection As Boolean = False
        nInsertAt = -1
        For i As Integer = 0 To oLines.Count - 1
            Dim s As String = oLines(i).Trim()
            If s.StartsWith("[") AndAlso s.EndsWith("]") Then
                bInSection = String.Equals(s.Substring(1, s.Length - 2).Trim(), sSection, StringComparison.OrdinalIgnoreCase)
                If bInSection Then nInsertAt = i + 1
            ElseIf bInSection AndAlso s.Length > 0 Then
                nInsertAt = i + 1
                Dim n As Integer = s.IndexOf("="c)
                If n > 0 AndAlso String.Equals(s.Substring(0, n).Trim(), sKey, StringComparison.OrdinalIgnoreCase) Then Return i
            End If
        Next
        Return -1
    End Function
End Class

''' <summary>Date and money helpers that two library files call without any qualifier.</summary>
Public Module mdlGlobalFuncs
    ''' <summary>The library's "no date" value (the same as CFormat.ZeroDate).</summary>
    Public Function ZeroDate() As Date
        Return New Date(1910, 1, 1)
    End Function

    ''' <summary>Money as shown on screen, e.g. 12.5 → "￥12.50".</summary>
    Public Function FormatMoney(ByVal dValue As Double) As String
        Return "￥" & Format(dValue, "0.00")
    End Function
End Module
