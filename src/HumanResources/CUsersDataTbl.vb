' Maps the VIP_UsersData table, one row per user keyed by UserID, with a hidden ShopIDList text
' column. The table holds the current UserID, and each record reads it through its Table, so
' records keep no user of their own. A record keeps ShopIDList as a string and builds a cached
' dictionary of shop IDs from it on demand, adding the application's operating shop. GetDetail and
' SetShopIDDict drop that cache, and SyncWithFields copies the string to or from the field.
Imports lbDataAccessHelper.lbnDataAccess
Imports System.Collections.Generic

Namespace HumanResources
'****************************************************************************************
Public Class CUsersDataTbl
    Inherits TVIPCardTable
'****************************************************************************************
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal nUserID As Integer, _
                        Optional ByVal bFillComboItems As Boolean = True)
        MyBase.New( _
            oApp _
            , "VIP_UsersData" _
        )
        m_UserID = nUserID

        With Fields
            ' The key's value comes from the table's m_UserID during SyncWithFields, not from a
            ' record member.
            .AddNumericField("UserID", "UserID", MyNumericDataType.Integer, 0, 0).IsPrimaryKey = True
            With .AddTextField("ShopIDList", "ShopIDList", 8000)
                .ShowInGrid = False
                .Hidden = True
            End With
        End With
    End Sub
    Public Property UserID() As Integer
        Get
            Return m_UserID
        End Get
        Set(ByVal Value As Integer)
            If Not (m_UserID = Value) Then
                m_UserID = Value
            End If
        End Set
    End Property
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CUsersDataRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        ' The new table keeps the same application and current UserID.
        Return New CUsersDataTbl(App, UserID, False)
    End Function
    Public Class CUsersDataRecord
        Inherits TVIPCardRecord
        Public ReadOnly Property UserID() As Integer
            Get
                Return DirectCast(Table, CUsersDataTbl).UserID
            End Get
        End Property
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(DirectCast(oTable, TVIPCardTable))
        End Sub
        Public ShopIDList As String = ""
        Private m_ShopIDDict As Dictionary(Of Integer, Integer) = Nothing
        Public Overrides Function GetDetail() As Boolean
            ' Dropping the cache first makes the next GetShopIDDict rebuild from the newly loaded
            ' ShopIDList.
            Reset()
            Return MyBase.GetDetail()
        End Function

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields()
                If bRecordToField Then
                    ' UserID is written only in the record-to-field direction; the reverse leaves
                    ' it alone because records read it from the table.
                    .Item("UserID").Value = UserID
                    .Item("ShopIDList").Value = ShopIDList
                Else
                    ShopIDList = CStr(.Item("ShopIDList").Value)
                End If
            End With
        End Sub
        Public Overrides Sub GenerateValuesForNewRecord()
            MyBase.GenerateValuesForNewRecord()
        End Sub
        Public Overrides Sub GenerateValuesForModify()
            MyBase.GenerateValuesForModify()
        End Sub
        Public Function ShopIDComboBoxItems() As TIntKeyValueList
            Dim ShopIDDict As Dictionary(Of Integer, Integer) = GetShopIDDict()

            ' This local shadows the record's ShopIDList string inside this function.
            Dim ShopIDList As New TIntKeyValueList(TIntKeyValueList.SortByMode.ByKey, False)

            For Each ShopID As KeyValuePair(Of Integer, Integer) In ShopIDDict
                ShopIDList.Add(ShopID.Key, CStr(ShopID.Value), "")
            Next

            Return ShopIDList
        End Function
        Public Function GetShopIDDict() As Dictionary(Of Integer, Integer)
            If m_ShopIDDict Is Nothing Then
                m_ShopIDDict = CFuncs.GenFuncIDDict(ShopIDList)

                'Default ShopID
                Dim ShopID As Integer = App.OpShopID
                ' Example: with OpShopID 5 and a list giving keys 3 and 7, the keys become 3, 5
                ' and 7. The added 5 stays out of ShopIDList until SetShopIDDict writes it.
                If Not m_ShopIDDict.ContainsKey(ShopID) Then
                    m_ShopIDDict.Add(ShopID, ShopID)
                End If
            End If

            Return m_ShopIDDict
        End Function
        Public Sub SetShopIDDict(ByVal oShopIDDict As Dictionary(Of Integer, Integer))
            ' The string changes here and the cached lookup is dropped. The field gets it on the next SyncWithFields.
            ShopIDList = CFuncs.GenFuncIDList(oShopIDDict)
            m_ShopIDDict = Nothing
        End Sub
        Public Sub Reset()
            If m_ShopIDDict IsNot Nothing Then
                ' Clear empties the same instance that GetShopIDDict returned, so callers still
                ' holding it see it empty.
                m_ShopIDDict.Clear()
                m_ShopIDDict = Nothing
            End If
        End Sub
    End Class
    Dim m_UserID As Integer = 0
End Class
End Namespace
'****************************************************************************************
'END: CUsersDataTbl.vb
'****************************************************************************************
