' Shared helpers that convert comma-separated ID strings to and from integer-keyed collections
' whose keys equal their values, plus a pass-through path helper. GenFuncIDDict and GenFuncIDList
' round-trip through a Dictionary. GenIDSortedList and GenIDList do the same through a SortedList,
' which puts the output in ascending order. Parsing keeps only the first occurrence of a repeated
' ID.
Option Strict On
Option Explicit On
Imports System

Public Class CFuncs

    ''''''''''''''''''''''''''''''''''''''''''''''''''
    'Name: Public Shared Function SafePath
    'Parameters:  1
    '1:  sPath     Path
    'Returns:   String
    'Description: safe path.(delete "\", add mypath)
    'Modified Date:
    '''''''''''''''''''''''''''''''''''''''''''''''''
    Public Shared Function SafePath(ByVal sPath As String) As String


        Return mdlFuncs.SafePath(sPath)

    End Function

    Public Shared Function GenFuncIDDict(ByVal sFuncIDList As String) As Dictionary(Of Integer, Integer)


        Dim oFuncIDDict As New Dictionary(Of Integer, Integer)
        Dim iID As Integer
        Dim aFuncIDList() As String


        'get the func id list.
        aFuncIDList = Split(sFuncIDList, ",")
        For I As Integer = 0 To aFuncIDList.GetUpperBound(0)
            ' Each piece goes through TxtToNum and then CInt; "3,5,3" yields keys 3 and 5, because
            ' the ContainsKey check skips the second 3.
            iID = CInt(TxtToNum(aFuncIDList(I)))
            If Not oFuncIDDict.ContainsKey(iID) Then
                oFuncIDDict.Add(iID, iID)
            End If

        Next

        Return oFuncIDDict

    End Function


    Public Shared Function GenFuncIDList(ByVal oFuncIDDict As Dictionary(Of Integer, Integer)) As String


        Dim iCount As Integer = 0
        Dim sFuncIDList As String = ""

        ' Output follows the dictionary's enumeration order, not numeric order; only the first
        ' value is written without a leading comma.
        For Each aPair As KeyValuePair(Of Integer, Integer) In oFuncIDDict

            If iCount = 0 Then
                sFuncIDList = CStr(aPair.Value)
            Else
                sFuncIDList = sFuncIDList & "," & CStr(aPair.Value)
            End If

            iCount = iCount + 1

        Next

        Return sFuncIDList

    End Function

    Public Shared Function GenIDSortedList(ByVal sIDList As String) As SortedList(Of Integer, Integer)


        Dim oDict As New SortedList(Of Integer, Integer)
        Dim iID As Integer
        Dim aKeyList() As String


        'get the func id list.
        aKeyList = Split(sIDList, ",")
        For I As Integer = 0 To aKeyList.GetUpperBound(0)
            ' Same parsing as GenFuncIDDict, but the SortedList keeps keys ascending, so "9,2,9"
            ' holds 2 then 9.
            iID = CInt(TxtToNum(aKeyList(I)))
            If Not oDict.ContainsKey(iID) Then
                oDict.Add(iID, iID)
            End If

        Next

        Return oDict

    End Function


    Public Shared Function GenIDList(ByVal oIDDict As SortedList(Of Integer, Integer)) As String


        Dim sKeyList As String = ""

        ' Values are read by index in key order, so the result is ascending; an empty list returns
        ' an empty string.
        For I As Integer = 0 To oIDDict.Count - 1

            If I = 0 Then
                sKeyList = CStr(oIDDict.Values(I))
            Else
                sKeyList = sKeyList & "," & CStr(oIDDict.Values(I))
            End If

        Next

        Return sKeyList

    End Function


End Class
