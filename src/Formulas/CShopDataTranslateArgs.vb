' Extends the change arguments with a second shop record, so a single object names two shops for
' the given balance type.
Option Explicit On
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.Sales
Namespace Formulas
Public Class CShopDataTranslateArgs
    Inherits CShopDataChangeArgs
    ''' <summary>
    ''' Held alongside the base record and exposed read-only; set only by the constructor.
    ''' </summary>
    Private m_PShopDataRecord As CShopDataTbl.CShopDataRecord = Nothing
 
    Public Sub New(ByVal oShopDataRecord As CShopDataTbl.CShopDataRecord, ByVal oPShopDataRecord As CShopDataTbl.CShopDataRecord, ByVal eShopDataType As lbeShopDataType)
        MyBase.New(oShopDataRecord, eShopDataType)
        m_PShopDataRecord = oPShopDataRecord
    End Sub
    
    Public ReadOnly Property PShopDataRecord() As CShopDataTbl.CShopDataRecord
        Get
            Return m_PShopDataRecord
        End Get
    End Property

End Class 
End Namespace
