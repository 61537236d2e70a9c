Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.HumanResources

Namespace Sales
''' <summary>
''' 商店信息设定表 (Sales_Shop): CShopDataView with the shop's posting checks (whether its own stored
''' value, points and message credit must cover what it gives out). Built for a user it holds only
''' the shops that user may work in.
''' </summary>
Public Class CShopTbl
    Inherits CShopDataView

    Protected m_bFillComboBoxItems As Boolean = False
    Private m_bUserFilterOn As Boolean = True

    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal bFillComboBoxItems As Boolean)
        MyBase.New(oApp)
        m_bFillComboBoxItems = bFillComboBoxItems
        TableText = "店面资料"
        With Fields
            pAddCheckField("CheckStoredValueAmount", "检查储值余额")
            pAddCheckField("CheckStoredScoreQty", "检查积分余额")
            pAddCheckField("CheckStoredMsgCount", "检查短信余额")
        End With
    End Sub

    ''' <summary>
    ''' The shops oUserRecord manages: all of them for the registry user; for a shop owner also the
    ''' shops he owns.
    ''' </summary>
    Public Sub New(ByVal oApp As TCommonApplicationLib, ByVal oUserRecord As CUserTbl.CUserRecord)
        Me.New(oApp, False)
        m_UserRecord = oUserRecord
    End Sub

    Private Sub pAddCheckField(ByVal sName As String, ByVal sText As String)
        With Fields.AddNumericField(sName, sText, MyNumericDataType.Byte, 0, 0)
            .ComboBoxFillItems.Add(lbeYesNo.否, "否")
            .ComboBoxFillItems.Add(lbeYesNo.是, "是")
            .ShowInGrid = False
        End With
    End Sub

    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CShopRecord(Me)
    End Function

    Public Overrides Function NewTable() As TTableBase
        If m_UserRecord Is Nothing Then Return New CShopTbl(App, m_bFillComboBoxItems)
        Return New CShopTbl(App, m_UserRecord)
    End Function

    Public Overrides Function GenValuesForRecAddModify(ByVal sender As Object, ByVal e As CUserFuncArgs) As Boolean
    End Function

    ''' <summary>
    ''' The merchant's top shop (ShopID 1, named after the registration's company or account, owned
    ''' by the registrant user), made with that user by CUserTbl.gCreateTopUser when it is missing.
    ''' </summary>
    Friend Shared Sub gCreateTopShop(ByVal oApp As TCommonApplicationLib, ByVal oRegistryRecord As VIPServer.Registry.CRegistryTbl.CRegistryRecord, ByVal nOwnerUserID As Integer)
        Dim oRecord As CShopRecord = New CShopTbl(oApp, False).NewRecord(lbeRecordState.Readonly)
        oRecord.ShopID = 1
        If oRecord.GetDetail() Then Return
        oRecord.ShopName = IIf(Len(oRegistryRecord.CompanyName) > 0, oRegistryRecord.CompanyName, oRegistryRecord.RegAccountID)
        oRecord.ShopOwnerUserID = nOwnerUserID
        oRecord.ContactPerson = oRegistryRecord.ContactPerson
        oRecord.PhoneNo = oRegistryRecord.ContactPhoneNo
        oRecord.SubmitExtend(False)
    End Sub

    Public Overrides Function OnGetWhereSegment_SelectAll() As String
        Dim sWhere As String = MyBase.OnGetWhereSegment_SelectAll()
        If m_UserRecord Is Nothing OrElse Not m_bUserFilterOn OrElse m_UserRecord.IsRegistryUser Then Return sWhere
        Dim sShops As String = ""
        For Each nShopID As Integer In m_UserRecord.GetManagedShopDict().Keys
            sShops &= IIf(Len(sShops) > 0, ",", "") & nShopID
        Next
        Dim sUserWhere As String = IIf(Len(sShops) > 0, FdPrefix & "ShopID in (" & sShops & ")", FdPrefix & "ShopID<0")
        If m_UserRecord.IsShopOwner Then sUserWhere = "(" & MergeWhere_Or(sUserWhere, FdPrefix & "ShopOwnerUserID=" & m_UserRecord.UserID) & ")"
        Return MergeWhere_And(sWhere, sUserWhere)
    End Function

    Public Class CShopRecord
        Inherits CShopDataViewRecord

        Public CheckStoredValueAmount As Byte = lbeYesNo.否
        Public CheckStoredScoreQty As Byte = lbeYesNo.否
        Public CheckStoredMsgCount As Byte = lbeYesNo.否

        Public Sub New(ByVal oTable As CShopTbl)
            MyBase.New(oTable)
        End Sub

        ''' <summary>
        ''' A single shop is read by its ShopID whatever shops the table's user manages.
        ''' </summary>
        Public Overrides Function GetDetail() As Boolean
            Dim oTbl As CShopTbl = Table
            oTbl.m_bUserFilterOn = False
            Try
                Return MyBase.GetDetail()
            Finally
                oTbl.m_bUserFilterOn = True
            End Try
        End Function

        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            MyBase.SyncWithFields(bRecordToField)
            With Table.Fields
                If bRecordToField Then
                    .Item("CheckStoredValueAmount").Value = CheckStoredValueAmount
                    .Item("CheckStoredScoreQty").Value = CheckStoredScoreQty
                    .Item("CheckStoredMsgCount").Value = CheckStoredMsgCount
                Else
                    CheckStoredValueAmount = .Item("CheckStoredValueAmount").Value
                    CheckStoredScoreQty = .Item("CheckStoredScoreQty").Value
                    CheckStoredMsgCount = .Item("CheckStoredMsgCount").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
