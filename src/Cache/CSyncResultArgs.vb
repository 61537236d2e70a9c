' Holds a table name together with the number of records updated and the number deleted. All three
' are set once in the constructor and can only be read afterwards, so a handler receives a fixed
' snapshot of the result.
Option Explicit On
Option Strict On
Namespace Cache
    Public Class CSyncResultArgs

        Public Sub New(ByVal sTableName As String, ByVal nUpdateRecordCount As Integer, ByVal nDeleteRecordCount As Integer)
            Me.m_TableName = sTableName
            Me.m_UpdateRecordCount = nUpdateRecordCount
            Me.m_DeleteRecordCount = nDeleteRecordCount
        End Sub

        Protected m_TableName As String
        Public ReadOnly Property TableName() As String
            Get
                Return Me.m_TableName
            End Get
        End Property

        Protected m_UpdateRecordCount As Integer = 0
        Public ReadOnly Property UpdateRecordCount() As Integer
            Get
                Return Me.m_UpdateRecordCount
            End Get
        End Property

        Protected m_DeleteRecordCount As Integer = 0
        Public ReadOnly Property DeleteRecordCount() As Integer
            Get
                Return Me.m_DeleteRecordCount
            End Get
        End Property
    End Class
End Namespace
