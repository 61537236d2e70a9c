' Carries the shop record and the balance type an adjustment applies to. Both are fixed at
' construction, and only the operation direction stays writable.
Option Explicit On

Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Imports lbDataAccessHelper.lbnDataAccess
Namespace Formulas
Public Class CShopDataChangeArgs
    Private m_ShopDataRecord As CShopDataTbl.CShopDataRecord = Nothing
    Private m_ShopDataType As lbeShopDataType = lbeShopDataType.StoredValue
    ''' <summary>
    ''' Defaults to Increase; callers may switch it to Decrease after construction.
    ''' </summary>
    Public ShopDataOpType As lbeShopDataOpType = lbeShopDataOpType.Increase

    Public Sub New(ByVal oShopDataRecord As CShopDataTbl.CShopDataRecord, ByVal eShopDataType As lbeShopDataType)
        m_ShopDataRecord = oShopDataRecord
        m_ShopDataType = eShopDataType
    End Sub

    Public ReadOnly Property ShopDataRecord() As CShopDataTbl.CShopDataRecord
        Get
            Return m_ShopDataRecord
        End Get
    End Property
    Public ReadOnly Property ShopDataType() As lbeShopDataType
        Get
            Return m_ShopDataType
        End Get
    End Property

End Class
End Namespace
