Imports VIPCardLibrary

Public Class UniqueIDTests

    <Fact>
    Public Sub OrderIDsCarryTimeAndLocation()
        Dim oIDs As New HashSet(Of Long)
        For i As Integer = 1 To 50
            Dim nID As Long = TUniqueIDGenerator.gNewOrderID(3)
            Assert.Equal(19, CStr(nID).Length)
            Assert.True(oIDs.Add(nID))
        Next
        ' The first 6 digits are today's date; the location has two digits of its own after the
        ' time, so it never shifts the time digits.
        Dim sOther As String = CStr(TUniqueIDGenerator.gNewOrderID(12))
        Assert.StartsWith(Now.ToString("yyMMdd"), sOther)
        Assert.Equal("12", sOther.Substring(15, 2))
    End Sub

    <Fact>
    Public Sub LongIDsAreDistinct()
        Dim oIDs As New HashSet(Of Long)
        For i As Integer = 1 To 1000
            Assert.True(oIDs.Add(TUniqueIDGenerator.gGenerateLongID()))
        Next
    End Sub

End Class
