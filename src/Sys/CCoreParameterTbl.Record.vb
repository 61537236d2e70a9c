Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace Sys
    Partial Public Class CCoreParameterTbl
        Partial Public Class CCoreParameterRecord
            ''' <summary>
            ''' The flag bytes exist from the start, so the flag properties and SyncWithFields can
            ''' read and write them before the first load.
            ''' </summary>
            Public Sub New(ByVal oTable As TTableBase)
                MyBase.New(CType(oTable, TVIPCardTable))
                m_BitArray1 = New MyBitArray : m_BitArray2 = New MyBitArray : m_BitArray3 = New MyBitArray
                m_BitArray4 = New MyBitArray : m_BitArray5 = New MyBitArray
            End Sub
        End Class
    End Class
End Namespace
