' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
Namespace lbDataAccessHelper.lbnDataAccess

    ''' <summary>
    ''' One error entry; Clear resets it to ID 0 and empty texts.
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

    ''' <summary>
    ''' The error list of a DB object (lbcDBBase.Errors): statements add to it instead of throwing.
    ''' </summary>
    Public Class CErrors
        Private m_ObjList As New List(Of CError)
        ''' <summary>
        ''' Shows the first recorded error, not the latest; nothing is shown when the list is empty.
        ''' The list is not cleared.
        ''' </summary>
        Public Sub DisplayErrorMsgIfExist()
            If Count() > 0 Then
                MsgBox(Item(0).Message, MsgBoxStyle.Critical)
            End If
        End Sub
        Public Function Count() As Integer
            Return m_ObjList.Count
        End Function
        Default Public ReadOnly Property Item(ByVal nIndex As Integer) As CError
            Get
                Return m_ObjList.Item(nIndex)
            End Get
        End Property
        Public Sub Clear()
            m_ObjList.Clear()
        End Sub
        Public Sub Add(ByVal oError As CError)
            m_ObjList.Add(oError)
        End Sub
        ''' <summary>
        ''' Builds the entry, appends it and returns it so the caller can keep a reference.
        ''' </summary>
        Public Function Add(ByVal nID As Integer, ByVal sSource As String, ByVal sMessage As String) As CError
            Dim oError As New CError(nID, sSource, sMessage)
            Add(oError)
            Return oError
        End Function
        ''' <summary>
        ''' Most recently added entry, or Nothing when the list is empty.
        ''' </summary>
        Public ReadOnly Property LastError() As CError
            Get
                If Count() > 0 Then Return Item(Count() - 1)
                Return Nothing
            End Get
        End Property
    End Class
End Namespace
