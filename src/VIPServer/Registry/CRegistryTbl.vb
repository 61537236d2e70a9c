Imports lbDataAccessHelper.lbnDataAccess
Imports lbDataAccessHelper.lbnUtilities

Namespace VIPServer.Registry
Partial Public Class CRegistryCacheTbl
    Partial Public Class CRegistryCacheRecord
        ''' <summary>
        ''' The five flag bytes exist from the start, so SyncWithFields and the flags below can use
        ''' them before the first load.
        ''' </summary>
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(CType(oTable, TVIPCardTable))
            m_BitArray1 = New MyBitArray : m_BitArray2 = New MyBitArray : m_BitArray3 = New MyBitArray
            m_BitArray4 = New MyBitArray : m_BitArray5 = New MyBitArray
        End Sub

        ''' <summary>Bit 0 of BitArray1: shops of the union share their members' stored value.</summary>
        Public Property MustShareStoredValue() As Boolean
            Get
                Return m_BitArray1(0)
            End Get
            Set(ByVal Value As Boolean)
                m_BitArray1(0) = Value
            End Set
        End Property
        ''' <summary>Bit 1 of BitArray1: shops of the union share their members' points.</summary>
        Public Property MustShareStoredScore() As Boolean
            Get
                Return m_BitArray1(1)
            End Get
            Set(ByVal Value As Boolean)
                m_BitArray1(1) = Value
            End Set
        End Property
        ''' <summary>Bit 2 of BitArray1: a joining shop may not be of this merchant's trade.</summary>
        Public Property MustNotSameProfession() As Boolean
            Get
                Return m_BitArray1(2)
            End Get
            Set(ByVal Value As Boolean)
                m_BitArray1(2) = Value
            End Set
        End Property
        ''' <summary>Bit 3 of BitArray1: an order line's commission goes to several workers.</summary>
        Public Property MustMultiMention() As Boolean
            Get
                Return m_BitArray1(3)
            End Get
            Set(ByVal Value As Boolean)
                m_BitArray1(3) = Value
            End Set
        End Property

        ''' <summary>
        ''' True when the merchant's trade (ProfessionID in VIP_Profession) sells services, alone or
        ''' with goods. An unknown trade counts as goods only.
        ''' </summary>
        Public ReadOnly Property IsServiceProfession() As Boolean
            Get
                Dim oTbl As New CProfessionTbl(App)
                Dim oRecord As CProfessionTbl.CProfessionRecord = oTbl.NewRecord(lbeRecordState.Readonly)
                oRecord.ProfessionID = ProfessionID
                Return oRecord.GetDetail() AndAlso oRecord.ProfessionType <> lbeProfessionType.NormalProduct
            End Get
        End Property
    End Class
End Class

''' <summary>
''' The registry under the name the client side uses. It is VIP_Registry with CRegistryCacheTbl's
''' columns and record, so the two names are one table (CRegistryClientTbl narrows the columns).
''' </summary>
Public Class CRegistryTbl
    Inherits CRegistryCacheTbl

    Public Sub New(ByVal oApp As lbDataAccessHelper.TApplicationBase)
        MyBase.New(oApp)
    End Sub
    Protected Overrides Function OnNewRecord() As TRecordBase
        Return New CRegistryRecord(Me)
    End Function
    Public Overrides Function NewTable() As TTableBase
        Return New CRegistryTbl(App)
    End Function

    Public Class CRegistryRecord
        Inherits CRegistryCacheRecord
        Public Sub New(ByVal oTable As TTableBase)
            MyBase.New(oTable)
        End Sub
        ''' <summary>
        ''' CRegistryClientTbl keeps only the login columns of VIP_Registry: with that layout only those
        ''' are moved; with the whole registry layout, all of them.
        ''' </summary>
        Public Overrides Sub SyncWithFields(ByVal bRecordToField As Boolean)
            If Table.Fields.ContainsKey("ProfessionID") Then
                MyBase.SyncWithFields(bRecordToField)
                Return
            End If
            With Table.Fields
                If bRecordToField Then
                    .Item("RegisterID").Value = RegisterID
                    .Item("RegAccountID").Value = RegAccountID : .Item("RegWorkNo").Value = RegWorkNo
                    .Item("RegPassword").Value = RegPassword : .Item("CompanyName").Value = CompanyName
                    .Item("ContactPerson").Value = ContactPerson : .Item("RegDate").Value = RegDate
                    .Item("Cut_Off_Date").Value = Cut_Off_Date
                Else
                    RegAccountID = .Item("RegAccountID").Value : RegWorkNo = .Item("RegWorkNo").Value
                    RegPassword = .Item("RegPassword").Value : CompanyName = .Item("CompanyName").Value
                    ContactPerson = .Item("ContactPerson").Value : RegDate = .Item("RegDate").Value
                    Cut_Off_Date = .Item("Cut_Off_Date").Value
                End If
            End With
        End Sub
    End Class
End Class
End Namespace
