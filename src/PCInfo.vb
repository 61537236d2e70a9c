' Static helpers that read machine facts: the processor ID through WMI, the screen and
' working-area sizes, special folders, the host name and address, and the current Windows user.
' GetFormSize works out a form size as a fraction of the working area, and AdjustFormSize applies
' that size along with optional minimums. The CPU ID is cached in a shared field once it has been
' read. The late-bound calls on the WMI objects need Option Strict to be off, which is why this
' file leaves it out.
Option Explicit On
Imports System.Net
Imports System
Imports System.Drawing
Imports VIPCardLibrary.Enums
Imports System.Windows.Forms
Imports System.Security.Principal

Public Class PCInfo

    ''' <summary>
    ''' Shared cache for gGetCpuID. An empty value means the processor has not been read yet.
    ''' </summary>
    Private Shared gCpuID As String = ""
    Public Shared Function gGetCpuID() As String
        Dim strComputer As String
        Dim objWMIService As Object
        Dim objItems As Object
        Dim objItem As Object
        Dim strCpuID As String

        ' A non-empty cached value is returned without a new query. This includes the error
        ' marker, so after a failure later calls return that marker instead of retrying.
        If Len(gCpuID) > 0 Then
            Return gCpuID
        End If
        Try
            strComputer = "."
            strCpuID = ""
            objWMIService = GetObject("winmgmts:\\" & strComputer)
            objItems = objWMIService.ExecQuery("Select * From Win32_Processor")
            ' Takes the first processor that reports a non-empty ID. If none does, the cache stays
            ' empty and the next call queries again.
            For Each objItem In objItems
                strCpuID = objItem.ProcessorID
                If (Len(strCpuID) > 0) Then
                    Exit For
                End If
            Next
            gCpuID = strCpuID
        Catch ex As Exception
            gCpuID = "GetCpuID_Error"
        End Try
        Return gCpuID
    End Function

    Public Sub XX()
        Dim lngWidthPixels As Short
        Dim lngHeightPixels As Short
        Dim ipHostEntry As IPHostEntry

        lngWidthPixels = CShort(Screen.PrimaryScreen.Bounds.Width)
        lngHeightPixels = CShort(Screen.PrimaryScreen.Bounds.Height)
        MsgBox(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory))
        MsgBox(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Favorites))
        MsgBox(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData))
        MsgBox(System.Environment.OSVersion.ToString)
        MsgBox(System.Environment.UserName)   'windowUserName
        MsgBox(System.Environment.CurrentDirectory)
        ipHostEntry = System.Net.Dns.GetHostEntry(Dns.GetHostName)
        ipHostEntry = Dns.GetHostEntry(Dns.GetHostName)

    End Sub

    Public Shared Function GetScreenBounds() As Rectangle
        Return Screen.PrimaryScreen.Bounds
    End Function
    Public Shared Function GetWindowVersion() As String
        Return Environment.OSVersion.ToString          'windows version
    End Function
    Public Shared Function GetFavoritesDirectory() As String
        Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.Favorites)
    End Function
    Public Shared Function GetDesktopDirectory() As String
        Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)
    End Function
    Public Shared Function GetApplicationDataDirectory() As String
        Return System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
    End Function
    '-------------------------------------------------------------------------------------
    Public Shared Function GetHostHame() As String
        Return Dns.GetHostName
    End Function

    Public Shared Function GetIpAddress() As String
        Dim ipHostEntry As IPHostEntry
        Dim hostAddress As IPAddress
        Dim sIP As String
        Dim nIndex As Integer

        ipHostEntry = System.Net.Dns.GetHostEntry(Dns.GetHostName)
        If ipHostEntry.AddressList.GetLength(0) > 0 Then
            For nIndex = 0 To ipHostEntry.AddressList.GetUpperBound(0)
                hostAddress = ipHostEntry.AddressList(nIndex)
                sIP = hostAddress.ToString
                ' A dotted IPv4 text has at most 15 characters, so this check favours IPv4 and
                ' very short IPv6 texts over longer IPv6 ones.
                If Len(sIP) <= 20 Then
                    Return sIP
                End If
            Next
            ' If every address is longer than 20 characters, the first one is returned anyway.
            Return CStr(ipHostEntry.AddressList.GetValue(0).ToString)   'Ip address
        Else
            Return ""
        End If
    End Function
    '-------------------------------------------------------------------------------------
    Public Shared Function LBGetNetUser() As String
        Dim sUser As String

        sUser = WindowsIdentity.GetCurrent.Name

        ' Turns "DOMAIN\name" into "DOMAIN_name".
        sUser = Replace(sUser, "\", "_")
        Return sUser
    End Function

    Public Shared Function GetScreenSize() As Size
        Dim bounds As Rectangle = Screen.PrimaryScreen.Bounds
        Dim bit As Single = Screen.PrimaryScreen.BitsPerPixel
        Dim FormSize As Size

        FormSize = New Size(bounds.Width, bounds.Height)
        Return FormSize
    End Function

    Public Shared Function GetWorkingAreaSize() As Size
        Return Screen.PrimaryScreen.WorkingArea.Size
    End Function

    Public Shared Function GetSystem32Path() As String
        Dim sSystemPath As String

        sSystemPath = Environment.GetFolderPath(Environment.SpecialFolder.System)
        ' Appends "32" when the system folder path does not already end in it, so "...\System"
        ' becomes "...\System32".
        If Right(sSystemPath, 2) <> "32" Then
            sSystemPath = sSystemPath + "32"
        End If
        Return sSystemPath
    End Function

    Public Shared Function GetFormSize(ByVal oForm As Form, ByVal eFormSizeType As lbeFormSizeType) As Size
        Dim oScreenSize As Size
        Dim nWidthScale As Single
        Dim nHeightScale As Single
        Dim oFormSize As Size

        Select Case eFormSizeType
            Case lbeFormSizeType.None
                Return oForm.Size

            ' The scale is 0.8 unless the type changes it. On a 1600x900 working area, MiddleSize
            ' gives 800x450 and PopupFormSize gives 560x270.
            Case lbeFormSizeType.SmallSize, lbeFormSizeType.MiddleSize, lbeFormSizeType.HugeSize, lbeFormSizeType.PopupFormSize
                oScreenSize = GetWorkingAreaSize()
                nWidthScale = 0.8
                nHeightScale = 0.8
                If eFormSizeType = lbeFormSizeType.SmallSize Then
                    nWidthScale = 0.35
                    nHeightScale = 0.35
                ElseIf eFormSizeType = lbeFormSizeType.MiddleSize Then
                    nWidthScale = 0.5
                    nHeightScale = 0.5
                ElseIf eFormSizeType = lbeFormSizeType.PopupFormSize Then   'Popup Form Size
                    nWidthScale = 0.35
                    nHeightScale = 0.3
                End If
                oFormSize = New Size(CInt(oScreenSize.Width * nWidthScale), CInt(oScreenSize.Height * nHeightScale))
                Return oFormSize

            Case lbeFormSizeType.ScreenSize
                Return GetScreenSize()
            Case lbeFormSizeType.WorkingAreaSize
                Return GetWorkingAreaSize()
            ' None and any unlisted type keep the form's current size.
            Case Else
                Return oForm.Size
        End Select
    End Function

    Public Shared Function AdjustFormSize(ByVal oForm As Form, _
        ByVal eFormSizeType As lbeFormSizeType, _
        Optional ByVal nMinWidth As Integer = 0, _
        Optional ByVal nMinHeight As Integer = 0) As Size
        Dim oFormSize As Size

        oFormSize = GetFormSize(oForm, eFormSizeType)
        ' A minimum applies only when it is above 0. For example, SmallSize on a 1024x768 working
        ' area gives 358x269, and with nMinWidth 400 that becomes 400x269.
        If nMinWidth > 0 AndAlso oFormSize.Width < nMinWidth Then
            oFormSize.Width = nMinWidth
        End If
        If nMinHeight > 0 AndAlso oFormSize.Height < nMinHeight Then
            oFormSize.Height = nMinHeight
        End If
        ' Compares the two boxed Size values and assigns the size only when it differs.
        If Object.Equals(oForm.Size, oFormSize) = False Then
            oForm.Size = oFormSize
        End If
        Return oFormSize
    End Function

    '----------------------------------------------------------
    Public Shared Sub gSendKeys(ByVal keys As String)
        SendKeys.Send(keys)
    End Sub
    '------------------------------------------------------------------
End Class
