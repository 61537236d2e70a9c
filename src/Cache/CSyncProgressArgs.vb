' Carries a table name, an index and an upper bound, all fixed by the constructor and exposed
' read-only. When the caller leaves out the bound, Maximum is 0, so handlers should not divide by
' it unchecked.
Option Explicit On
Option Strict On
Imports System
Imports VIPCardLibrary.lbnDataAccess

Namespace Cache
    Public Class CSyncProgressArgs


        Public Sub New(ByVal sTableName As String, ByVal nIndex As Integer, Optional ByVal nMaximum As Integer = 0)
            Me.m_TableName = sTableName
            Me.m_Index = nIndex
            Me.m_Maximum = nMaximum
        End Sub

        Protected m_TableName As String

        Public ReadOnly Property TableName() As String
            Get
                Return Me.m_TableName
            End Get
        End Property

        Protected m_Index As Integer = 0

        Public ReadOnly Property Index() As Integer
            Get
                Return Me.m_Index
            End Get
        End Property

        Protected m_Maximum As Integer = 0

        Public ReadOnly Property Maximum() As Integer
            Get
                Return Me.m_Maximum
            End Get
        End Property
    End Class
End Namespace
