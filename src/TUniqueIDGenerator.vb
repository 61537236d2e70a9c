''' <summary>
''' Produces 64-bit IDs and a machine identifier from shared state. gNewOrderID builds IDs from the
''' current time to the millisecond, a location number and a shared counter that starts at a random
''' positive value. Randbit supplies random values and, without a parameter, also advances that
''' counter. gGetCpuID caches the processor ID from a WMI query for later calls.
''' </summary>
Public Class TUniqueIDGenerator
    Private Shared gCpuID As String = ""
    Private Shared gOrderCount As Integer = 0
    Private Shared gLastLTime As Long = 0
    Private Shared gMemberCountTotay As Integer = 1
    '取得一个随机的长整数ID：
    Public Shared Function gGenerateLongID() As Long
        ' The first 8 bytes of a new GUID become the result, so it can be any Long, negatives
        ' included.
        Dim buffer As Byte() = Guid.NewGuid().ToByteArray()
        Return BitConverter.ToInt64(buffer, 0)
    End Function
    '生成订单ID：由当前时间、电脑位置号和计数器组成的64位长整数
    Public Shared Function gNewOrderID(ByVal nPCLocation As Integer) As Long
        Try
            Dim nMaxNumber As Long = Long.MaxValue
            Dim sTimeText As String = Now.ToString("yyMMddHHmmssfff")     ' 精确到毫秒,15位
            Dim nRestLength As Integer
            If gOrderCount <= 0 Then
                gOrderCount = Randbit(0)
            End If
            nRestLength = 19 - Len(sTimeText)
            ' 15 time digits plus "0000" give a 19-digit number; the location's last two digits
            ' and the counter's last two take the four zeros, so neither reaches the time digits.
            Dim nNowLong As Long = CLng(sTimeText & "0000")
            ' Location 1234 and counter 5678 add 3400 and 78, so the result is the time digits
            ' followed by 3478. Any exception returns -1.
            Dim nNewLong As Long = nNowLong + (nPCLocation Mod 100) * 100 + gOrderCount Mod 100
            gOrderCount += 1
            Return nNewLong
        Catch ex As Exception
            Return -1
        End Try
    End Function
    '取得一台电脑的唯一识别码：
    Public Shared Function gGetCpuID() As String
        ' An empty result is not cached, so a failed query runs again on the next call.
        If Len(gCpuID) > 0 Then
            gGetCpuID = gCpuID
        Else
            Dim objWMIService, objItems
            Dim objItem As Object
            Dim strID As String
            Dim StrComputer As String = "."
            strID = ""
            On Error Resume Next    ' Ignore errors to keep Next For loop running
            objWMIService = GetObject("winmgmts:\\" & StrComputer)
            objItems = objWMIService.ExecQuery("Select * From Win32_Processor")
            ' With several processors, the last one's ID is kept.
            For Each objItem In objItems
                strID = objItem.ProcessorID
            Next
            gCpuID = strID
            gGetCpuID = gCpuID
        End If
    End Function
    Public Shared Sub TestTimeTicks()
        Dim nDateBegin As Long = Now.Ticks
        Dim nTick As Integer = Environment.TickCount
        Dim sl_RandomData As New Random(Environment.TickCount)
        Dim t As String = CStr(Randbit(12))
        Dim sl_StpW As New Stopwatch()
        sl_StpW.Start()
        Threading.Thread.Sleep(2719)
        sl_StpW.Stop()
        Dim sl_fX As Double
        ' Elapsed seconds are the Stopwatch ticks divided by Frequency, which is ticks per second.
        sl_fX = CDbl(sl_StpW.ElapsedTicks) / CDbl(Stopwatch.Frequency)
    End Sub
    ''' <summary>
    ''' 返回一个随机正整数
    ''' </summary>
    ''' <param name="p">随机数参数</param>
    Public Shared Function Randbit(ByVal p As Integer) As Integer
        Dim g As Guid = Guid.NewGuid()
        Dim i As Integer = g.GetHashCode + p
        Dim rd As New Random(i)

        ' Random.Next excludes its upper bound, so the result runs from 1 to Integer.MaxValue
        ' minus 1.
        Return rd.Next(1, Integer.MaxValue)
    End Function
    Public Shared Function Randbit() As Integer
        Dim rd As New Random(Guid.NewGuid().GetHashCode)
        Dim nResult As Integer = rd.Next(1, Int32.MaxValue)
        ' This overload also advances the order counter, which shifts the counter digits of later
        ' order IDs.
        gOrderCount += 1
        Return nResult
    End Function
End Class
