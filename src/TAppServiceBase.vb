' Base class for an application service. It holds the owning application and builds table objects
' on first request, then caches them for later calls. Derived classes supply the image lists,
' image keys, the per-key global value store and the member record. The typed table properties go
' through the same cached lookup, and the expand-table setting is kept in the derived global value
' store.
Imports lbDataAccessHelper

Public MustInherit Class TAppServiceBase
    Protected m_App As TApplicationBase
    Protected m_TableDict As Dictionary(Of String, TVIPCardTable)

    Public MustOverride Function GetImageList(ByVal e As Enums.lbeMenuImgList) As System.Windows.Forms.ImageList
    Public MustOverride Function GetImageKey(ByVal e As Enums.lbeMenuItemIcon) As String
    Public MustOverride Function CreateImageList(ByVal ParamArray eArray() As Enums.lbeMenuItemIcon) As System.Windows.Forms.ImageList

    Public Sub New(ByVal oApp As TApplicationBase)
        ' App is returned unchecked and passed to every table constructor, so a null application
        ' is refused up front.
        If oApp Is Nothing Then Throw New Exception("oApp is nothing.")
        m_App = oApp
        m_TableDict = New Dictionary(Of String, TVIPCardTable)
    End Sub
    Public ReadOnly Property App() As TApplicationBase
        Get
            Return m_App
        End Get
    End Property
    Default Public MustOverride Property GlobalValue(ByVal sKey As String) As Object

    Public ReadOnly Property Tables(ByVal sTableName As String) As TVIPCardTable
        Get
            ' A known name is created once and then served from the cache. An unknown name returns
            ' Nothing and is not cached, so it is looked up again on each call.
            If m_TableDict.ContainsKey(sTableName) Then Return m_TableDict(sTableName)
            Dim oTable As TVIPCardTable = Nothing
            Select Case sTableName
                Case "Sales_Member"
                    ' DirectCast throws InvalidCastException if the application is not a
                    ' TCommonApplicationLib.
                    oTable = New Sales.CMemberTbl(DirectCast(App, TCommonApplicationLib), False, False)
                Case "Prod_Product"
                    oTable = New Products.CProductTbl(DirectCast(App, TCommonApplicationLib), Products.lbeProductType.Normal, False)
                Case Else
                    oTable = Nothing
            End Select
            ' The cache key is the new table's own TableName, so a later request hits the cache
            ' only when that name equals the requested string.
            If oTable IsNot Nothing Then If Not m_TableDict.ContainsKey(oTable.TableName) Then m_TableDict.Add(oTable.TableName, oTable)
            Return oTable
        End Get
    End Property
    Public ReadOnly Property MemberTbl() As Sales.CMemberTbl
        Get
            Return DirectCast(Tables("Sales_Member"), Sales.CMemberTbl)
        End Get
    End Property
    Public ReadOnly Property ProductTbl() As Products.CProductTbl
        Get
            Return DirectCast(Tables("Prod_Product"), Products.CProductTbl)
        End Get
    End Property
    Public MustOverride Function GetMemberRecord() As Sales.CMemberTbl.CMemberRecord

    Public MustOverride Function ImgKeyToImageIdx(ByVal eImageList As Enums.lbeMenuImgList, ByVal sImgKey As String) As Integer

    Public Property ExpandTableID(ByVal e As Enums.lbeTableType) As Integer
        Get
            ' The key is built from the enum's numeric value, so value 3 gives "ExpandTable3".
            ' CByte overflows for values above 255, and an unset value read as Nothing converts to
            ' 0.
            Return CInt(Me.GlobalValue("ExpandTable" & CStr(CByte(e))))
        End Get
        Set(ByVal value As Integer)
            Me.GlobalValue("ExpandTable" & CStr(CByte(e))) = value
        End Set
    End Property
End Class
