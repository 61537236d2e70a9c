''' <summary>
''' Collects error entries (ID, source, message) in the order they were added. Callers append
''' entries, read LastError for the newest one, or call DisplayErrorMsgIfExist to show a message
''' box; Clear empties the list for reuse.
''' </summary>
Public Class CError
    Public ID As Integer
    Public Source As String
    Public Message As String
    Public Sub Clear()
        ID = 0
        Source = ""
        Message = ""
    End Sub
    Public Sub New(ByVal nID As Integer, ByVal sSource As String, ByVal sMessage As String)
        ID = nID
        Source = sSource
        Message = sMessage
    End Sub
End Class
Public Class CErrors
    Private m_ObjList As List(Of CError)
    ''' <summary>
    ''' Shows the oldest entry, index 0, not LastError; nothing happens when the list is empty.
    ''' </summary>
    Public Sub DisplayErrorMsgIfExist()
        If Count() > 0 Then
            MsgBox(Item(0).Message, MsgBoxStyle.Critical)
        End If
    End Sub
    Public Sub New()
        m_ObjList = New List(Of CError)
    End Sub
    Function Count() As Integer
        Return m_ObjList.Count
    End Function
    ''' <summary>
    ''' Backed by List, so an index outside 0 to Count-1 throws ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As CError
        Get
            Return m_ObjList.Item(nIndex)
        End Get
    End Property
    Sub Clear()
        m_ObjList.Clear()
    End Sub
    Sub Add(ByVal oError As CError)
        m_ObjList.Add(oError)
    End Sub
    ''' <summary>
    ''' Returns the new entry so that a caller can keep or adjust it after adding.
    ''' </summary>
    Function Add(ByVal nID As Integer, ByVal sSource As String, ByVal sMessage As String) As CError
        Dim oError As New CError(nID, sSource, sMessage)
        Add(oError)
        Return oError
    End Function

    ''' <summary>
    ''' Returns Nothing rather than throwing when no error has been recorded.
    ''' </summary>
    Public ReadOnly Property LastError() As CError
        Get
            If Count() > 0 Then
                Return Item(Count() - 1)
            Else
                Return Nothing
            End If
        End Get
    End Property
End Class
