' Keeps this machine's settings and a free-form string key/value map in memory and saves them as a
' binary file named UserData.dat in the application path. WriteAll writes a fixed run of fields
' and then the key list, and ReadAll must read them back in that same order. Every setter and the
' indexer set DataChanged only when a value really changes, and ReadAll or WriteAll clear it once
' they finish. NeedUniqueIntID compares the stored CPU ID with the one PCInfo reports for the
' current processor.
Option Explicit On
Option Strict On
Imports VIPCardLibrary.Help
Imports VIPCardLibrary.lbnUtilities
Imports System.IO
Imports VIPCardLibrary.lbnICExcelDll
Imports VIPCardLibrary.lbnMisc
Imports VIPCardLibrary.lbnIC
Imports VIPCardLibrary.lbnUtilities.lbnMisc
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Collections.Generic

Public Class CUserData
    Inherits lbDataAccessHelper.lbnUtilities.CBinaryFileBase
    ''' <summary>
    ''' Caps the key list on disk: WriteAll saves at most this many entries, and ReadAll reads at
    ''' most this many.
    ''' </summary>
    Private Const C_MaxCount As Integer = 1000
    Private m_App As TCommonApplicationLib

#Region "KeyList"
    ''' <summary>
    ''' One entry of the key list, stored as two length-prefixed strings with the key first, so its
    ''' ReadAll and WriteAll must keep the same order.
    ''' </summary>
    Private Class CKeyValue
        Public Key As String = ""
        Public Value As String = ""

        Public Function ReadAll(ByVal rd As BinaryReader) As Boolean
            Me.Key = rd.ReadString
            Me.Value = rd.ReadString
        End Function

        Public Function WriteAll(ByVal wt As BinaryWriter) As Boolean
            wt.Write(Me.Key)
            wt.Write(Me.Value)
        End Function
    End Class
#End Region
    '-----------------------------------------------------------------------------------
    Private m_UniqueIntID As Integer = 0
    Private m_PCLocationID As String = ""
    Private m_StoredCpuID As String = ""
    Private m_StopInputDeviceName As String = ""            '软件锁, 0为使用, 其他为停止使用具体的键盘, 按设备名称, 2012-07-06

    ''' <summary>
    ''' Five strings that hold fixed slots in the file layout, between StopInputDeviceName and the
    ''' key count.
    ''' </summary>
    Private m_Spare1 As String = ""
    Private m_Spare2 As String = ""
    Private m_Spare3 As String = ""
    Private m_Spare4 As String = ""
    Private m_Spare5 As String = ""

    ''' <summary>
    ''' Keyed by each entry's own Key. Because the list is sorted, WriteAll saves the entries in key
    ''' order.
    ''' </summary>
    Private m_KeyList As New SortedList(Of String, CKeyValue)
    Private m_DataChanged As Boolean = False

    Public Property DataChanged() As Boolean
        Get
            Return Me.m_DataChanged
        End Get
        Set(ByVal value As Boolean)
            Me.m_DataChanged = value
        End Set
    End Property

    Public Property PCLocationID() As String
        Get
            Return Me.m_PCLocationID
        End Get
        Set(ByVal value As String)
            If Me.m_PCLocationID = value Then Exit Property
            Me.m_PCLocationID = value
            Me.DataChanged = True
        End Set
    End Property

    Public Property StoredCpuID() As String
        Get
            Return Me.m_StoredCpuID
        End Get
        Set(ByVal value As String)
            If Me.m_StoredCpuID = value Then Exit Property
            Me.m_StoredCpuID = value
            Me.DataChanged = True
        End Set
    End Property

    Public Property StopInputDeviceName() As String
        Get
            Return Me.m_StopInputDeviceName
        End Get
        Set(ByVal value As String)
            If Me.m_StopInputDeviceName = value Then Exit Property
            Me.m_StopInputDeviceName = value
            Me.DataChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Returns True when no location ID is stored, or when the stored CPU ID differs from the
    ''' current one (for example, an ID recorded on another processor, or the error marker from
    ''' PCInfo).
    ''' </summary>
    Public Function NeedUniqueIntID() As Boolean
        If Len(Me.PCLocationID) < 1 Then
            Return True
        ElseIf Me.StoredCpuID <> gGetCpuID() Then
            Return True
        End If
        Return False
    End Function

    Public Shared Function gGetCpuID() As String
        Return PCInfo.gGetCpuID
    End Function


    Public Property UniqueIntID() As Integer
        Get
            Return Me.m_UniqueIntID
        End Get
        Set(ByVal value As Integer)
            If Me.m_UniqueIntID = value Then Exit Property
            Me.m_UniqueIntID = value
            Me.DataChanged = True
        End Set
    End Property

    Public Overrides Function GetFilename() As String
        Return CStr(mdlFuncs.SafePath(Me.m_App.FileManager.AppPath) & "UserData.dat")
    End Function
    Public Overrides Function ReadAll(ByVal rd As System.IO.BinaryReader) As Boolean
        Dim oKeyValue As CKeyValue
        Dim nCount As Integer

        Try
            ' Assigns the fields directly rather than through the setters, so loading does not
            ' mark the data as changed.
            Me.m_UniqueIntID = rd.ReadInt32
            Me.m_PCLocationID = rd.ReadString
            Me.m_StoredCpuID = rd.ReadString
            Me.m_StopInputDeviceName = rd.ReadString

            Me.m_Spare1 = rd.ReadString
            Me.m_Spare2 = rd.ReadString
            Me.m_Spare3 = rd.ReadString
            Me.m_Spare4 = rd.ReadString
            Me.m_Spare5 = rd.ReadString

            ' Clears the list first so loaded entries replace the old ones rather than merging
            ' with them.
            Me.m_KeyList.Clear()
            nCount = rd.ReadInt32
            ' A stored count of 1500 reads only 1000 entries.
            If nCount > C_MaxCount Then nCount = C_MaxCount
            For I As Integer = 0 To nCount - 1
                oKeyValue = New CKeyValue
                oKeyValue.ReadAll(rd)
                ' If a key appears twice, the first entry is kept.
                If Not Me.m_KeyList.ContainsKey(oKeyValue.Key) Then
                    Me.m_KeyList.Add(oKeyValue.Key, oKeyValue)
                End If
            Next
            Me.DataChanged = False
        Catch ex As Exception
        End Try
    End Function

    Public Overrides Function WriteAll(ByVal wt As System.IO.BinaryWriter) As Boolean
        Dim nCount As Integer
        Dim oKeyValue As CKeyValue

        Try
            wt.Write(Me.m_UniqueIntID)
            wt.Write(Me.m_PCLocationID)
            wt.Write(Me.m_StoredCpuID)
            wt.Write(Me.m_StopInputDeviceName)

            wt.Write(Me.m_Spare1)
            wt.Write(Me.m_Spare2)
            wt.Write(Me.m_Spare3)
            wt.Write(Me.m_Spare4)
            wt.Write(Me.m_Spare5)

            ' With 1200 keys, the count written is 1000 and only the first 1000 entries in key
            ' order are saved.
            nCount = Me.m_KeyList.Count
            If nCount > C_MaxCount Then nCount = C_MaxCount
            wt.Write(nCount)
            For I As Integer = 0 To nCount - 1
                oKeyValue = Me.m_KeyList.Values(I)
                oKeyValue.WriteAll(wt)
            Next
            Me.DataChanged = False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub New(ByVal oApp As TCommonApplicationLib)
        Me.m_App = oApp
    End Sub

    Public ReadOnly Property App() As TCommonApplicationLib
        Get
            Return Me.m_App
        End Get
    End Property

    ''' <summary>
    ''' A missing key reads as "", the same as a key that stores an empty string.
    ''' </summary>
    Default Public Property UserValue(ByVal sKey As String) As String
        Get
            If Me.m_KeyList.ContainsKey(sKey) Then
                Return Me.m_KeyList(sKey).Value
            End If
            Return ""
        End Get
        Set(ByVal value As String)
            Dim oKeyValue As CKeyValue

            If Me.m_KeyList.ContainsKey(sKey) Then
                oKeyValue = Me.m_KeyList(sKey)
                If oKeyValue.Value <> value Then
                    oKeyValue.Value = value
                    Me.DataChanged = True
                End If
            Else
                oKeyValue = New CKeyValue
                oKeyValue.Key = sKey
                oKeyValue.Value = value
                Me.m_KeyList.Add(sKey, oKeyValue)
                Me.DataChanged = True
            End If
        End Set
    End Property

End Class
