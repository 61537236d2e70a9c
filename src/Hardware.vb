' Wraps an application object and lazily builds one hardware setting record through it, loading it
' on first access and returning the cached instance on later calls.
Imports VIPCardLibrary.Sys.CHardwareSettingTbl

Public Class TObjectContainer
    Dim m_App As TCommonApplicationLib
    Sub New(ByVal oApp As TCommonApplicationLib)
        m_App = oApp
    End Sub
    Public ReadOnly Property App As TCommonApplicationLib
        Get
            Return m_App
        End Get
    End Property
End Class

Public Class THardwareContainer
    Inherits TObjectContainer
    Sub New(ByVal oApp As TCommonApplicationLib)
        MyBase.New(oApp)
    End Sub

    Dim m_HardwareSettingRecord As CHardwareSettingRecord

    Public ReadOnly Property HardwareSettingRecord As CHardwareSettingRecord
        Get
            ' The record is built once per container; later reads return the cached record without
            ' reloading.
            If m_HardwareSettingRecord Is Nothing Then
                Dim otb As New Sys.CHardwareSettingTbl(App)
                m_HardwareSettingRecord = otb.NewRecord(lbDataAccessHelper.lbnDataAccess.lbeRecordState.lbEmpty)
                ' With LineNumber fixed at 0 before GetDetail, only that row is looked up; a False
                ' result marks the record added rather than modified.
                m_HardwareSettingRecord.LineNumber = 0
                If m_HardwareSettingRecord.GetDetail Then
                    m_HardwareSettingRecord.SetModified()
                Else
                    m_HardwareSettingRecord.SetAdded()
                End If
            End If
            Return m_HardwareSettingRecord
        End Get
    End Property

End Class
