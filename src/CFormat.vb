''' <summary>
''' Holds shared date and number helpers: fixed early-date boundaries, today with the time cut off,
''' day-start and day-end bounds for queries, and fixed-decimal text for amounts and scores.
''' </summary>
Public Class CFormat
    Public Shared MinUsedDate As DateTime = CDate("1920-01-01")

    Public Shared Function ZeroDate() As DateTime
        Return CDate("1910-01-01")
    End Function

    Public Shared Function MinValidedDate() As DateTime
        Return DateSerial(1920, 1, 1)
    End Function

    Public Shared Function CurrentDate() As DateTime
        Return Now
    End Function

    Public Shared Function DefaultDate() As DateTime
        ' Formatting to a date-only string and parsing it back drops the time, so the result is
        ' today at 00:00:00.
        Return CDate(Format(Now, "yyyy-MM-dd"))
    End Function

    Public Shared Function YesterDay() As DateTime
        Dim dNow As DateTime = Now
        Return FormatDate(DateAdd(DateInterval.Day, -1, dNow))
    End Function

    Public Shared Function FormatDate(ByVal dDate As DateTime) As DateTime
        Return CDate(Format(dDate, "yyyy-MM-dd"))
    End Function

    Public Shared Function FormatDateTime(ByVal dDate As DateTime) As DateTime
        ' The seconds are cut off rather than rounded, so a time of 10:15:59 comes back as
        ' 10:15:00.
        Return CDate(Format(dDate, "yyyy-MM-dd HH:mm"))
    End Function

    Public Shared Function DefaultDateTime() As DateTime
        Return Now
    End Function

    Public Shared Function FirstDayOfEveryMonth(ByVal dDate As DateTime) As DateTime
        Dim nMonth As Integer
        Dim nYear As Integer = dDate.Year
        nMonth = dDate.Month
        ' Builds the date from its year, month and day parts, so the result does not depend on
        ' the current culture.
        Return DateSerial(nYear, nMonth, 1)
    End Function

    Public Shared Function GetEnquiryStartDate(ByVal dDate As DateTime) As DateTime
        Dim nDay, nMonth As Integer
        Dim nYear As Integer = dDate.Year
        nMonth = dDate.Month
        nDay = dDate.Day
        ' Gives the start of the same day at 00:00:00. It pairs with GetEnquiryEndDate at 23:59:59
        ' to bound a one-day query range.
        Return New DateTime(nYear, nMonth, nDay, 0, 0, 0)
    End Function

    Public Shared Function GetEnquiryEndDate(ByVal dDate As DateTime) As DateTime
        Dim nDay, nMonth As Integer
        Dim nYear As Integer = dDate.Year
        nMonth = dDate.Month
        nDay = dDate.Day
        Return New DateTime(nYear, nMonth, nDay, 23, 59, 59)
    End Function

    Public Shared Function FormatNumber2(ByVal dNum As Double) As String
        ' Rounds to two decimals and pads with zeros, so 3.456 gives 3.46 and 2 gives 2.00.
        Return Format(dNum, "0.00")
    End Function

    Public Shared Function FormatNumber1(ByVal dNum As Double) As String
        Return Format(dNum, "0.0")
    End Function

    Public Shared Function FormatNumber3(ByVal dNum As Double) As String
        Return Format(dNum, "0.000")
    End Function

    Public Shared Function FormatMoney(ByVal dNum As Double) As String
        ' Prefixes the yuan sign to the two-decimal text, so 5 gives ￥5.00.
        Return "￥" & FormatNumber2(dNum)
    End Function

    Public Shared Function FormatScoreQty(ByVal dScore As Double) As String
        ' Rounds to a whole number, so a score of 12.6 is shown as 13.
        Return Format(dScore, "0")
    End Function

    Public Shared Function StdFormatNumber(ByVal dNum As Double) As String
        Return Format(dNum, "0.00")
    End Function
End Class
