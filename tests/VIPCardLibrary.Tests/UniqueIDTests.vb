Imports VIPCardLibrary

''' <summary>
''' Every order ID is expected to be 18 digits: the 8 date digits plus 10 more, because location 3
''' times 1000000000 is already a 10-digit number.
''' </summary>
Public Class UniqueIDTests

    <Fact>
    Public Sub OrderIDsRiseAndCarryTimeAndLocation()
        Dim nPrev As Long = 0
        For i As Integer = 1 To 50
            Dim nID As Long = TUniqueIDGenerator.gNewOrderID(3)
            Assert.Equal(18, CStr(nID).Length)
            ' IDs must rise strictly from call to call, so two IDs taken in the same instant must
            ' still differ.
            Assert.True(nID > nPrev)
            nPrev = nID
        Next
        ' The first 8 digits are today's date; the location 3 adds 3000000000.
        Dim nOther As Long = TUniqueIDGenerator.gNewOrderID(4)
        Assert.StartsWith(Now.ToString("yyyyMMdd"), CStr(nOther))
        ' The location-3 ID is taken after nOther, so its running part may be higher. The gap can
        ' therefore fall below 1000000000 by up to 100001.
        Assert.InRange(nOther - TUniqueIDGenerator.gNewOrderID(3), 1000000000L - 1L - 100000L, 1000000000L)
    End Sub

    <Fact>
    Public Sub LongIDsAreDistinct()
        Dim oIDs As New HashSet(Of Long)
        For i As Integer = 1 To 1000
            ' HashSet.Add returns False for a value already present, so any repeat among the 1000
            ' IDs fails here.
            Assert.True(oIDs.Add(TUniqueIDGenerator.gGenerateLongID()))
        Next
    End Sub

End Class
