' Collects records added singly, from a table or from a record list, and submits them in the order
' they were added. Submit and SubmitExtend stop at the first record whose submit returns False and
' then return False themselves. Records submitted before that one are not undone here, and Clear
' empties the list for reuse.
Imports lbDataAccessHelper.lbnUtilities
Imports lbDataAccessHelper.lbnDataAccess
Imports System
Public Class TBatchSubmit
    Protected m_SubmitRecordList As New MyListBase(Of TRecordBase)
    Protected m_App As TCommonApplicationLib
    Public ReadOnly Property SubmitRecordList As MyListBase(Of TRecordBase)
        Get
            Return m_SubmitRecordList
        End Get
    End Property

    Public Sub Add(oRecord As TRecordBase)
        m_SubmitRecordList.AddObject(oRecord)
    End Sub

    ''' <summary>
    ''' Adds every row of the table's Rows list through the record-list overload.
    ''' </summary>
    Public Sub AddFrom(oTable As TTableBase)
        AddFrom(oTable.Rows)
    End Sub

    Public Sub AddFrom(oRecordList As TRecordList)
        Dim ii As Integer
        For ii = 0 To oRecordList.UBound
            Add(oRecordList(ii))
        Next
    End Sub

    Public Sub Clear()
        m_SubmitRecordList.Clear()
    End Sub

    ''' <summary>
    ''' An empty list returns True without submitting anything. bPopupErrMsg is passed through to
    ''' each record's submit.
    ''' </summary>
    Public Function Submit(Optional bPopupErrMsg As Boolean = False) As Boolean
        Dim oRecord As TRecordBase
        Dim ii As Integer
        For ii = 0 To SubmitRecordList.UBound
            oRecord = SubmitRecordList(ii)
            If oRecord.Submit(bPopupErrMsg) = False Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Function SubmitExtend(Optional bPopupErrMsg As Boolean = False) As Boolean
        Dim oRecord As TRecordBase
        Dim ii As Integer
        For ii = 0 To SubmitRecordList.UBound
            oRecord = SubmitRecordList(ii)
            If oRecord.SubmitExtend(bPopupErrMsg) = False Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Sub New(oApp As TCommonApplicationLib)
        m_App = oApp
    End Sub

    Public ReadOnly Property App As TCommonApplicationLib
        Get
            Return m_App
        End Get
    End Property
End Class
