' Wraps one registry record and exposes some of its join settings as properties that read from and
' write to that record. The constructor takes the record, and every property then goes through it.
Imports VIPCardLibrary.Enums
Imports VIPCardLibrary.VIPServer.Registry
Namespace VIPServer.Registry
    Public Class CJoinedUnion

#Region " Private variables "
        ''' <summary>
        ''' Hold the registry record that were joined
        ''' </summary>

        Dim m_RegistryRecord As CRegistryTbl.CRegistryRecord

#End Region

#Region " Class constructor "
        ''' <summary>
        ''' The argument is stored as given with no check, and all later property calls depend on
        ''' it.
        ''' </summary>
        Public Sub New(ByVal oRegistryRecord As CRegistryTbl.CRegistryRecord)
            m_RegistryRecord = oRegistryRecord
        End Sub
#End Region

#Region " Properties "

        ''' <summary>
        ''' The characteristic used to split information introduced into the system. <br />
        ''' 1: allow. <br />
        ''' 0: do not allow.
        ''' </summary>
        Public Shadows Property AllowOtherJoinMe() As Byte
            Get
                ' CType turns whatever type the record stores into Byte, so callers always get a
                ' Byte.
                Return CType(m_RegistryRecord.AllowOtherJoinMe, Byte)
            End Get

            Set(ByVal Value As Byte)
                ' The write happens only when the value differs; for example, setting 1 when the
                ' record already holds 1 leaves the record untouched.
                If m_RegistryRecord.AllowOtherJoinMe <> Value Then
                    m_RegistryRecord.AllowOtherJoinMe = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Retrieve the Registry record associated with this instance/object
        ''' </summary>
        Public ReadOnly Property RegistryRecord() As CRegistryTbl.CRegistryRecord
            Get
                Return m_RegistryRecord
            End Get
        End Property

        ''' <summary>
        ''' This setter and the next two assign on every call, even when the value is unchanged,
        ''' unlike AllowOtherJoinMe and NoScoreOption.
        ''' </summary>
        Public Property MustShareStoredScore() As Boolean
            Get
                Return m_RegistryRecord.MustShareStoredScore
            End Get
            Set(ByVal Value As Boolean)
                m_RegistryRecord.MustShareStoredScore = Value
            End Set
        End Property

        Public Property MustShareStoredValue() As Boolean
            Get
                Return m_RegistryRecord.MustShareStoredValue
            End Get
            Set(ByVal Value As Boolean)
                m_RegistryRecord.MustShareStoredValue = Value
            End Set
        End Property

        Public Property MustNotSameProfession() As Boolean
            Get
                Return m_RegistryRecord.MustNotSameProfession
            End Get
            Set(ByVal Value As Boolean)
                m_RegistryRecord.MustNotSameProfession = Value
            End Set
        End Property

        Public Property NoScoreOption() As lbeNoScoreOption
            Get
                Return m_RegistryRecord.NoScoreOption
            End Get
            Set(ByVal Value As lbeNoScoreOption)
                ' As with AllowOtherJoinMe, the record is written only when the new value differs
                ' from the stored one.
                If m_RegistryRecord.NoScoreOption <> Value Then
                    m_RegistryRecord.NoScoreOption = Value
                End If
            End Set
        End Property
#End Region

    End Class
End Namespace
