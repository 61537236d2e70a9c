' Shared helper functions with no shared state: quoting and splitting strings, turning missing or
' database-null values into defaults, padding and rounding, appending a check character to a code,
' and packing dates and times into integers. The date and time encoders have matching decoders,
' and MergeLngDateTime runs both decoders to rebuild one Date value.
Imports System
Imports System.Security
Imports System.Security.Principal

Module mdlFuncs


#Region "Funcs contain strings"
    Public Function AddC(ByVal sText As String) As String
        AddC = "'" & sText & "'"
    End Function

    Public Function AddNC(ByVal sText As String) As String
        AddNC = "N'" & sText & "'"
    End Function

    Public Function AddQ(ByVal sText As String) As String
        AddQ = """" & sText & """"
    End Function

    ''' <summary>
    ''' GetID reverses this by dropping the first character, so K12 gives back 12.
    ''' </summary>
    Public Function GetKey(ByVal ID As Integer) As String         '传入全国ID,返回节点主键
        GetKey = "K" & ID
    End Function

    Public Function MyLeft(ByVal sText As String, ByVal nLength As Integer) As String
        MyLeft = Left(sText, nLength)
    End Function

    Public Function MyRight(ByVal sText As String, ByVal nLength As Integer) As String
        MyRight = Right(sText, nLength)
    End Function

    ''' <summary>
    ''' Returns the text after the last occurrence of SepChars, found by scanning backwards; for
    ''' example, "a.b.c" with "." gives nPos=4 and keeps 5-4-1+1=1 character, "c". If there is no
    ''' match, the whole text is returned.
    ''' </summary>
    Public Function RightString(ByVal sText As String, ByVal SepChars As String) As String
        Dim i As Integer = 0
        Dim nSepLen As Integer = Len(SepChars)
        Dim nPos As Integer = 0
        For i = Len(sText) To 1 Step -1
            If Mid(sText, i, nSepLen) = SepChars Then
                nPos = i
                Exit For
            End If
        Next
        If nPos > 0 Then
            RightString = Right(sText, Len(sText) - nPos - nSepLen + 1)
        Else
            RightString = sText
        End If
    End Function

    ''' <summary>
    ''' Returns the text before the first occurrence of SepChars, matched without regard to case, so
    ''' "abcXdef" with "x" gives "abc"; if there is no match, the whole text is returned.
    ''' </summary>
    Public Function LeftString(ByVal sText As String, ByVal SepChars As String) As String
        Dim nPos As Integer = InStr(1, sText, SepChars, CompareMethod.Text)
        If nPos > 0 Then
            LeftString = Left(sText, nPos - 1)
        Else
            LeftString = sText
        End If
    End Function

    ''' <summary>
    ''' True as soon as any character has a code above 255, so any non-Latin-1 character counts, not
    ''' only Chinese ones.
    ''' </summary>
    Public Function IfExistChinaWord(ByVal sText As String) As Boolean
        Dim sChar As String
        Dim i As Integer
        For i = 1 To Len(sText)
            sChar = Mid(sText, i, 1)
            If Math.Abs(AscW(sChar)) > 255 Then Return True
        Next
        Return False
    End Function

    Public Function GetID(ByVal sKey As String) As Integer
        Dim sID As String
        If Len(sKey) > 0 Then
            ' Drops the single prefix character; an empty or non-numeric remainder yields 0.
            sID = Right(sKey, Len(sKey) - 1)
            If IsNumeric(sID) Then
                GetID = CInt(sID)
            Else
                GetID = 0
            End If
        Else
            GetID = 0
        End If
    End Function
#End Region


#Region "Funcs contain numbers"

    '将文本转化为数值类型
    Public Function TxtToNum(ByVal sText As String) As Double
        If IsNumeric(sText) Then
            TxtToNum = CDbl(sText)
        Else
            TxtToNum = 0
        End If
    End Function
#End Region

    ''' <summary>
    ''' Whitespace-only strings are not treated as empty; only Nothing, DBNull or zero length are.
    ''' </summary>
    Public Function ValueIsEmpty(ByVal value As Object) As Boolean
        If value Is Nothing OrElse IsDBNull(value) Then
            Return True
        Else
            If TypeOf value Is String Then
                If Len(value) = 0 Then Return True
            End If
            Return False
        End If
    End Function

    Public Function CalcStockLastChar(ByVal IEStockCode As String) As String
        Dim bValid As Boolean
        Dim i As Integer, nSum As Integer
        Dim sChar As String
        Dim sCode As String = ""
        nSum = 0
        bValid = False
        Dim nAsc As Integer
        ' Six characters are used as given; eight characters must contain a hyphen, and all
        ' hyphens are removed. Any other length comes back unchanged with no check character.
        Select Case Len(IEStockCode)
            Case 6
                sCode = IEStockCode
                bValid = True
            Case 8
                If InStr(IEStockCode, "-", CompareMethod.Text) > 0 Then
                    sCode = Replace(IEStockCode, "-", "")
                    bValid = True
                End If
            Case Else
                Return IEStockCode
        End Select
        If Not bValid Then Return IEStockCode
        ' Each character is weighted by its position: digits by their value and letters A-Z as
        ' 10-35; other characters add nothing but still use up a position.
        For i = 1 To Len(sCode)
            sChar = UCase(Mid(sCode, i, 1))
            nAsc = Asc(sChar)
            If nAsc >= 48 And nAsc <= 57 Then
                nSum = nSum + CInt(sChar) * i
            ElseIf nAsc >= 65 And nAsc <= 90 Then
                nSum = nSum + (10 + Asc(sChar) - 65) * i
            End If
        Next
        ' Finds the smallest multiple of 11 at or above the sum and appends the difference, with
        ' 10 written as "0". For example, "123456" sums to 1+4+9+16+25+36=91, the next multiple is
        ' 99, so "1234568" is returned.
        For i = 1 To 100
            If 11 * i >= nSum Then
                sChar = CStr(11 * i - nSum)
                If sChar = "10" Then sChar = "0"
                Return IEStockCode & sChar
            End If
        Next
        Return IEStockCode
    End Function

    Public Function SafePath(ByVal sPath As String) As String
        ' An empty path stays empty instead of becoming a bare separator, which would point at the
        ' root.
        If Len(sPath) > 0 Then
            If Right(sPath, 1) = IO.Path.DirectorySeparatorChar Then
                Return sPath
            Else
                Return sPath & IO.Path.DirectorySeparatorChar
            End If
        Else
            Return ""
        End If
    End Function

    Public Function NZZ(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        Else
            Return CStr(value)
        End If
    End Function

    Public Function NZN(ByVal value As Object) As Double
        If value Is Nothing OrElse IsDBNull(value) Then
            Return 0
        Else
            If IsNumeric(value) Then
                Return CDbl(value)
            Else
                Return 0
            End If
        End If
    End Function

    Public Function NZD(ByVal value As Object) As Date
        If value Is Nothing OrElse IsDBNull(value) Then
            ' Missing or unparsable values map to this fixed date, so callers can test for it as a
            ' "no date" marker.
            Return CDate("1989/01/01")
        Else
            If IsDate(value) Then
                Return CDate(value)
            Else
                Return CDate("1989/01/01")
            End If
        End If
    End Function

    Public Function SafeDiv(ByVal A As Double, ByVal B As Double) As Double
        ' Returns 0 where dividing by zero would give Infinity or NaN.
        If B = 0 Then
            Return 0
        Else
            Return A / B
        End If
    End Function

    ''' <summary>
    ''' Truncates or right-pads with spaces to exactly nWidth characters, so "ab" with a width of 4
    ''' becomes "ab  ".
    ''' </summary>
    Public Function SameWidthText(ByVal sText As String, ByVal nWidth As Integer) As String
        Dim i As Integer
        Dim sSpace As String
        If Len(sText) > nWidth Then
            Return Left(sText, nWidth)
        ElseIf Len(sText) = nWidth Then
            Return sText
        Else
            sSpace = ""
            For i = Len(sText) + 1 To nWidth
                sSpace = sSpace & " "
            Next
            Return sText & sSpace
        End If
    End Function

    Public Function RemoveInvalidChars(ByVal sText As String) As String
        ' Only single quotes are removed.
        Dim sInvalid As String = "'"
        If InStr(sText, sInvalid, CompareMethod.Text) > 0 Then
            Return Replace(sText, sInvalid, "")
        Else
            Return sText
        End If
    End Function

    Public Function MyRound(ByVal dValue As Double, ByVal digits As Integer) As Double
        ' AwayFromZero makes 2.5 round to 3, where Math.Round's default to-even mode would give 2.
        Return Math.Round(dValue, digits, MidpointRounding.AwayFromZero)
    End Function

    Public Function PercentToVal(ByVal fPercent As Single) As Single
        ' Converts a percentage to a fraction, so 25 becomes 0.25; ValToPercent does the reverse.
        Return CSng(fPercent / 100.0)
    End Function

    Public Function ValToPercent(ByVal fVal As Single) As Single
        Return CSng(fVal * 100.0)
    End Function

    Public Function LBGetNetUser() As String
        Dim sUser As String = WindowsIdentity.GetCurrent().Name
        sUser = Replace(sUser, "\", "_")
        Return sUser
    End Function

#Region "Funcs contain Date and Time"
    Public Function DateToLng(ByVal dDateTime As Date) As Integer   '将DateTime中的日期part转换为一个Long
        ' Packs the date as the decimal digits yyyymmdd; the time of day is discarded.
        DateToLng = dDateTime.Year * 10000 + dDateTime.Month * 100 + dDateTime.Day
    End Function

    Public Function LngToDate(ByVal nLng As Integer) As Date        '将一个日期Long转换为一个Date
        Dim sLng As String
        sLng = nLng
        ' Expects the eight-digit yyyymmdd form, split by position into 4, 2 and 2 digits.
        LngToDate = DateSerial(CInt(Left(sLng, 4)), CInt(Mid(sLng, 5, 2)), CInt(Mid(sLng, 7, 2)))
    End Function

    Public Function TimeToLng(ByVal dTime As Date) As Integer       '将时间转化为Long
        Dim LTime As Integer
        ' The leading 1 keeps the result at eight digits, so the hour always sits in digits 3-4
        ' and the minute in digits 5-6. Seconds are always stored as 00, so 9:05 becomes 10090500.
        LTime = 10000000
        LTime = LTime + dTime.Hour * 10000
        LTime = LTime + dTime.Minute * 100
        LTime = LTime + 0
        TimeToLng = LTime
    End Function

    Public Function LngToTime(ByVal LTime As Integer) As Date       '将Long转换为Time
        Dim nH As String
        Dim sLng As String
        sLng = CStr(LTime)
        nH = Left(sLng, 4)
        ' For 10090500, Left gives "1009" and its last two characters give the hour "09"; Mid
        ' gives the minute "05", which produces 09:05:00.
        LngToTime = CDate(Right(nH, 2) + ":" + Mid(sLng, 5, 2) + ":" + "00")
    End Function

    '将日期和时间合起来
    Public Function MergeLngDateTime(ByVal nDate As Integer, ByVal nTime As Integer) As Date
        Dim sDate, sTime As String
        Dim sDateTime As String
        ' The date and the time are each rebuilt from their integer forms, joined as text, and the
        ' text is then converted back to a Date on return.
        sDate = Format(LngToDate(nDate), "MM/dd/yyyy")
        sTime = Format(LngToTime(nTime), "HH:mm:ss")
        sDateTime = sDate + " " + sTime
        MergeLngDateTime = Format(sDateTime, "MM/dd/yyyy HH:mm:ss")
    End Function
#End Region

    Public Sub SafeCreatePath(ByVal sPath As String)
        ' Creates the directory only when it does not already exist.
        If Not System.IO.Directory.Exists(sPath) Then MkDir(sPath)
    End Sub

    Public Function ConnTwoFieldList(ByVal sFieldListA As String, ByVal sFieldListB As String) As String
        sFieldListA = Trim(sFieldListA)
        sFieldListB = Trim(sFieldListB)
        ' Both lists are trimmed first and joined with a comma only when both are non-empty;
        ' otherwise the non-empty one, or an empty string, is returned.
        If Len(sFieldListA) > 0 AndAlso Len(sFieldListB) <> 0 Then
            Return sFieldListA & "," & sFieldListB
        ElseIf Len(sFieldListA) > 0 AndAlso Len(sFieldListB) < 1 Then
            Return sFieldListA
        ElseIf Len(sFieldListA) < 1 AndAlso Len(sFieldListB) > 0 Then
            Return sFieldListB
        Else
            Return ""
        End If
    End Function

End Module
