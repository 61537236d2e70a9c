' Builds on the base table cache by showing its first two type bytes as enum values and its third
' byte as the StopClearCache flag.
Option Explicit On
Option Strict On
Imports VIPCardLibrary.lbnDataAccess

Namespace Cache
    Public Class CTableCache
        Inherits lbDataAccessHelper.lbnDataAccess.TTableCacheBase

        Public Sub New(ByVal oTableCacheGroup As lbDataAccessHelper.lbnDataAccess.TTableCacheGroupBase, ByVal sTableName As String, ByVal bIsCacheTbl As Boolean, ByVal bPartitionTbl As Boolean)
            MyBase.New(oTableCacheGroup, sTableName, bIsCacheTbl, bPartitionTbl)
            ' Resets the third byte after the base constructor has run, so StopClearCache always
            ' starts False.
            Me.m_TblType3 = 0
        End Sub


        Public ReadOnly Property TblTypeA() As lbeTblTypeA
            Get
                Return CType(Me.m_TblType1, lbeTblTypeA)
            End Get
        End Property

        Public ReadOnly Property TblTypeB() As lbeTblTypeB
            Get
                Return CType(Me.m_TblType2, lbeTblTypeB)
            End Get
        End Property

        Public Overloads Property StopClearCache() As Boolean
            Get
                ' Any value above 0 reads as True, while the setter only ever stores 1 or 0.
                If Me.m_TblType3 > 0 Then
                    Return True
                End If
                Return False
            End Get
            Set(ByVal value As Boolean)
                Me.m_TblType3 = CByte(IIf(value = True, 1, 0))
            End Set
        End Property

    End Class

End Namespace
