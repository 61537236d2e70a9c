' Adds shop columns (ShopID, ParentShopID, ShopOwnerUserID) to base classes for main, plain and
' detail tables and their records. The tables restrict selects to an optional pointed shop and to
' the logged-in user's where segment. When asked, they also fill the ShopID field's combo lists
' from the VIP card application: all shops for display and the user's shops for editing. The
' records copy the three columns to and from Table.Fields. They derive the parent shop and owner
' from the current ShopID, using either the application's operating shop or the cache container.
Option Strict Off
Option Explicit On

Imports lbDataAccessHelper
Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

#Region " CWithShopMainView2 "
Public MustInherit Class TWithShopMainTbl
    Inherits TMainTable

    ''' <summary>
    ''' Zero or a negative value means the select adds no shop condition.
    ''' </summary>
    Private m_PointedShopID As Integer = 0

    Public MustOverride Overrides Function NewTable() As TTableBase
    Protected MustOverride Overrides Function OnNewRecord() As TRecordBase

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, _
                    ByVal bComboBoxFillItems As Boolean)
        MyBase.New(oApp, sTableName)
        With Fields
            Dim f As TField
            ' Unlike ShopID and ParentShopID, the owner column is not marked IsAllowNull = False
            ' here.
            f = .AddNumericField("ShopOwnerUserID", "店面拥有者", MyNumericDataType.nftInteger)
            f.ShowInGrid = False
            f = .AddNumericField("ShopID", "店面", MyNumericDataType.nftInteger)
            f.IsAllowNull = False
            ' Combo items are added only when the caller asks, a DB exists and the application is
            ' a TVIPCardApplicationLib. Otherwise ShopID is a plain number field. The display list
            ' and the editing list come from separate application lists.
            If bComboBoxFillItems AndAlso (Not oApp.DB Is Nothing) Then
                If TypeOf oApp Is TVIPCardApplicationLib Then
                    With CType(oApp, TVIPCardApplicationLib)
                        f.ComboBoxFillItems.AddFrom(.AllShopComboBoxFillItems(), True)
                        f.EditingFillItems.CopyFrom(.UserShopComboBoxFillItems(False))
                    End With
                End If
            End If
            f = .AddNumericField("ParentShopID", "上级店面", MyNumericDataType.nftInteger)
            f.IsAllowNull = False
            f.ShowInGrid = False
        End With
    End Sub

    ''' <summary>
    ''' The setter only stores the value. It changes nothing in loaded records and takes effect on
    ''' the next OnGetWhereSegment_SelectAll.
    ''' </summary>
    Property PointedShopID() As Integer
        Get
            Return m_PointedShopID
        End Get
        Set(ByVal value As Integer)
            If (m_PointedShopID <> value) Then
                m_PointedShopID = value
            End If
        End Set
    End Property

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim s As String

        s = ""
        ' Example: a pointed shop of 5 yields FdPrefix & "ShopID=5". With 0, s stays empty and
        ' only the user segment is merged onto it.
        If (m_PointedShopID > 0) Then
            s = FdPrefix & "ShopID=" & m_PointedShopID
        End If
        ' The login user's segment is built with this table's alias. With no current user, no user
        ' restriction is added.
        If (Not App.CurrentUser Is Nothing) Then
            s = MergeWhere_And(s, App.CurrentUser.LoginUserWhereSegment(Me.TableAlias))
        End If
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, s)
    End Function

    Public Overrides Function OnGetWhereSegment_DeleteAll() As String
        Dim s As String

        s = ""
        ' Delete-all ignores the pointed shop and restricts only by the login user's segment.
        If (Not App.CurrentUser Is Nothing) Then
            s = App.CurrentUser.LoginUserWhereSegment(Me.TableAlias)
        End If
        Return MergeWhere_And(MyBase.OnGetWhereSegment_DeleteAll, s)
    End Function

    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Return oApp.DB.DeleteHead() & _
                    Me.TableName & " where RegisterID=" & Me.RegisterID & " and ShopOwnerUserID=" & oApp.ShopOwnerUserID
    End Function
End Class

Public Class TWithShopMainRecord
    Inherits TMainTableRecord
    ''' <summary>
    ''' ShopID is public so callers can change it and then call UpdateParentShopID to re-derive the
    ''' other two values.
    ''' </summary>
    Public ShopID As Integer = 0
    Protected ParentShopID As Integer = 0
    Protected ShopOwnerUserID As Integer = 0
    Public Sub New(ByVal oTable As TWithShopMainTbl)
        MyBase.New(oTable)
    End Sub
    ''' <summary>
    ''' ParentShopID is read and written only under the ShopID check, which relies on the
    ''' constructor adding both fields together.
    ''' </summary>
    Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        Dim oFields As TFieldList
        MyBase.SyncWithFields(bRecordToField)
        oFields = Table.Fields

        If bRecordToField Then
            If oFields.ContainsKey("ShopID") Then
                oFields("ShopID").Value = ShopID
                oFields("ParentShopID").Value = ParentShopID
            End If
            If oFields.ContainsKey("ShopOwnerUserID") Then oFields("ShopOwnerUserID").Value = ShopOwnerUserID
        Else
            If oFields.ContainsKey("ShopID") Then
                ShopID = oFields("ShopID").Value
                ParentShopID = oFields("ParentShopID").Value
            End If
            If oFields.ContainsKey("ShopOwnerUserID") Then ShopOwnerUserID = oFields("ShopOwnerUserID").Value
        End If
    End Sub

    ''' <summary>
    ''' UpdateParentShopID works from whatever ShopID holds after the base defaults.
    ''' </summary>
    Public Overrides Sub GenerateValuesForNewRecord()
        MyBase.GenerateValuesForNewRecord()
        UpdateParentShopID()
    End Sub
    ''' <summary>
    ''' Example: with ShopID = 3 and App.OpShopID = 3, the parent comes from App.OpParentShopID and
    ''' the owner from CurShopOwnerUserID, with no cache lookup. Any other ShopID goes through the
    ''' cache container. That branch casts App, so App must be a TVIPCardApplicationLib.
    ''' </summary>
    Public Sub UpdateParentShopID()
        If (ShopID = App.OpShopID) Then
            ParentShopID = App.OpParentShopID
            ShopOwnerUserID = CurShopOwnerUserID
        Else
            With CType(App, TVIPCardApplicationLib)
                ParentShopID = .CacheContainer.GetShopParentID(ShopID)
                ShopOwnerUserID = .CacheContainer.GetShopOwnerUserID(ShopID)
            End With
        End If

    End Sub

End Class

Public MustInherit Class TWithShopTbl
    Inherits TVIPCardTable

    ''' <summary>
    ''' This works like the main table's pointed shop. In addition, the record constructor copies it
    ''' into new records.
    ''' </summary>
    Private m_PointedShopID As Integer = 0

    Public MustOverride Overrides Function NewTable() As TTableBase
    Protected MustOverride Overrides Function OnNewRecord() As TRecordBase

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, _
                    ByVal bComboBoxFillItems As Boolean)
        MyBase.New(oApp, sTableName)
        With Fields
            Dim f As TField
            ' For plain tables all three shop columns are marked IsAllowNull = False.
            f = .AddNumericField("ShopID", "店面名称", MyNumericDataType.nftInteger)
            f.IsAllowNull = False
            If bComboBoxFillItems AndAlso (Not oApp.DB Is Nothing) Then
                If TypeOf oApp Is TVIPCardApplicationLib Then
                    With CType(oApp, TVIPCardApplicationLib)
                        f.ComboBoxFillItems.AddFrom(.AllShopComboBoxFillItems(), True)
                        f.EditingFillItems.CopyFrom(.UserShopComboBoxFillItems(False))
                    End With
                End If
            End If
            f = .AddNumericField("ParentShopID", "上级店面", MyNumericDataType.nftInteger)
            f.IsAllowNull = False
            f.ShowInGrid = False
            f = .AddNumericField("ShopOwnerUserID", "店面拥有者", MyNumericDataType.nftInteger)
            f.ShowInGrid = False
            f.IsAllowNull = False
        End With
    End Sub
    Property PointedShopID() As Integer
        Get
            Return m_PointedShopID
        End Get
        Set(ByVal value As Integer)
            If (m_PointedShopID <> value) Then
                m_PointedShopID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the same filter as the main table's select. This class does not override delete-all,
    ''' so the base delete filter applies unchanged.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim s As String

        s = ""
        If (m_PointedShopID > 0) Then
            s = FdPrefix & "ShopID=" & m_PointedShopID
        End If
        If (Not App.CurrentUser Is Nothing) Then
            s = MergeWhere_And(s, App.CurrentUser.LoginUserWhereSegment(Me.TableAlias))
        End If
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, s)
    End Function

    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Return oApp.DB.DeleteHead() & _
                    Me.TableName & " where RegisterID=" & Me.RegisterID & " and ShopOwnerUserID=" & oApp.ShopOwnerUserID
    End Function

End Class

Public Class TWithShopRecord
    Inherits TVIPCardRecord
    Public ShopID As Integer = 0
    Protected ParentShopID As Integer = 0
    Protected ShopOwnerUserID As Integer = 0
    ''' <summary>
    ''' Seeding ShopID from the table's pointed shop makes a new record in a shop-filtered table
    ''' default to that shop. GenerateValuesForNewRecord then derives the parent and owner from it.
    ''' </summary>
    Public Sub New(ByVal oTable As TWithShopTbl)
        MyBase.New(oTable)
        ShopID = oTable.PointedShopID
    End Sub

    ''' <summary>
    ''' There are no ContainsKey guards here. All three fields must exist, which the TWithShopTbl
    ''' constructor guarantees.
    ''' </summary>
    Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        Dim oFields As TFieldList
        MyBase.SyncWithFields(bRecordToField)
        oFields = Table.Fields
        If bRecordToField Then
            oFields("ShopID").Value = ShopID
            oFields("ParentShopID").Value = ParentShopID
            oFields("ShopOwnerUserID").Value = ShopOwnerUserID

        Else
            ShopID = oFields("ShopID").Value
            ParentShopID = oFields("ParentShopID").Value
            ShopOwnerUserID = oFields("ShopOwnerUserID").Value
        End If
    End Sub

    Public Overrides Sub GenerateValuesForNewRecord()
        MyBase.GenerateValuesForNewRecord()
        UpdateParentShopID()
    End Sub
    ''' <summary>
    ''' This uses the same rule as the main record: the operating shop uses application values, and
    ''' any other shop is looked up in the cache container by ShopID.
    ''' </summary>
    Public Sub UpdateParentShopID()
        If (ShopID = App.OpShopID) Then
            ParentShopID = App.OpParentShopID
            ShopOwnerUserID = CurShopOwnerUserID
        Else
            With CType(App, TVIPCardApplicationLib)
                ParentShopID = .CacheContainer.GetShopParentID(ShopID)
                ShopOwnerUserID = .CacheContainer.GetShopOwnerUserID(ShopID)
            End With
        End If

    End Sub

End Class

Public MustInherit Class TWithShopDetailTbl
    Inherits TDetailTable

    Public MustOverride Overrides Function NewTable() As TTableBase
    Protected MustOverride Overrides Function OnNewRecord() As TRecordBase
    Public MustOverride Overrides Sub SetLineNumbers()

    ''' <summary>
    ''' There is no combo flag here, so the ShopID lists are filled whenever a DB exists and the
    ''' application is a TVIPCardApplicationLib.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal sTableName As String, ByVal oParentRecord As TVIPCardRecord)
        MyBase.New(oApp, sTableName, oParentRecord)

        With Fields
            Dim f As TField
            f = .AddNumericField("ShopOwnerUserID", "店面拥有者", MyNumericDataType.nftInteger)
            f.ShowInGrid = False
            f = .AddNumericField("ShopID", "店面", MyNumericDataType.nftInteger)
            f.IsAllowNull = False

            If (Not oApp.DB Is Nothing) AndAlso ((TypeOf oApp Is TVIPCardApplicationLib)) _
            Then
                With CType(oApp, TVIPCardApplicationLib)
                    f.ComboBoxFillItems.AddFrom(.AllShopComboBoxFillItems(), True)
                    f.EditingFillItems.CopyFrom(.UserShopComboBoxFillItems(False))
                End With
            End If
            f = .AddNumericField("ParentShopID", "上级店面", MyNumericDataType.nftInteger)
            f.IsAllowNull = False
            f.ShowInGrid = False

        End With
    End Sub
    ''' <summary>
    ''' Detail selects are restricted only by the login user's segment. There is no pointed-shop
    ''' condition.
    ''' </summary>
    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim s As String

        s = ""
        If (Not App.CurrentUser Is Nothing) Then
            s = App.CurrentUser.LoginUserWhereSegment(Me.TableAlias)
        End If
        Return MergeWhere_And(MyBase.OnGetWhereSegment_SelectAll, s)
    End Function

    Public Overrides Function OnGetWhereSegment_DeleteAll() As String
        ' This returns a whole filter without merging the base segment and without FdPrefix. It
        ' uses the table's own ShopOwnerUserID member, whereas OnEmptyByOwnerSQL uses
        ' oApp.ShopOwnerUserID.
        Return "RegisterID = " & RegisterID & " and ShopOwnerUserID=" & Me.ShopOwnerUserID
    End Function

    Public Overrides Function OnEmptyByOwnerSQL(ByVal oApp As TCommonApplicationLib) As String
        Return oApp.DB.DeleteHead() & _
                    Me.TableName & " where RegisterID=" & Me.RegisterID & " and ShopOwnerUserID=" & oApp.ShopOwnerUserID
    End Function

End Class

Public Class TWithShopDetailRecord
    Inherits TVIPCardRecord
    Public ShopID As Integer = 0
    Protected ParentShopID As Integer = 0
    Protected ShopOwnerUserID As Integer = 0
    ''' <summary>
    ''' Unlike TWithShopRecord, this does not seed ShopID, so it stays 0 unless it is set before
    ''' GenerateValuesForNewRecord.
    ''' </summary>
    Public Sub New(ByVal oTable As TWithShopDetailTbl)
        MyBase.New(oTable)
    End Sub
    Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
        Dim oFields As TFieldList
        MyBase.SyncWithFields(bRecordToField)
        oFields = Table.Fields

        If bRecordToField Then
            If oFields.ContainsKey("ShopID") Then
                oFields("ShopID").Value = ShopID
                oFields("ParentShopID").Value = ParentShopID
            End If
            If oFields.ContainsKey("ShopOwnerUserID") Then oFields("ShopOwnerUserID").Value = ShopOwnerUserID
        Else
            If oFields.ContainsKey("ShopID") Then
                ShopID = oFields("ShopID").Value
                ParentShopID = oFields("ParentShopID").Value
            End If
            If oFields.ContainsKey("ShopOwnerUserID") Then ShopOwnerUserID = oFields("ShopOwnerUserID").Value
        End If
    End Sub

    ''' <summary>
    ''' This is an inline copy of the UpdateParentShopID rule. Because of that, detail records have
    ''' no separate method to re-derive the parent and owner after ShopID changes.
    ''' </summary>
    Public Overrides Sub GenerateValuesForNewRecord()
        MyBase.GenerateValuesForNewRecord()
        If (ShopID = App.OpShopID) Then
            ParentShopID = App.OpParentShopID
            ShopOwnerUserID = CurShopOwnerUserID
        Else
            With CType(App, TVIPCardApplicationLib)
                ParentShopID = .CacheContainer.GetShopParentID(ShopID)
                ShopOwnerUserID = .CacheContainer.GetShopOwnerUserID(ShopID)
            End With
        End If

    End Sub

End Class

#End Region
