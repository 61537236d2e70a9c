Imports lbDataAccessHelper.lbnDataAccess
Imports VIPCardExample
Imports VIPCardLibrary.VIPServer.Registry

''' <summary>The example's application on a fresh database file, as a host creates it.</summary>
Public Module TestApp

    Public Function NewApp() As TExampleApplication
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "vipcard-test-" & Guid.NewGuid().ToString("N") & ".db3")
        Dim oApp As New TExampleApplication(sFile)
        Assert.False(oApp.DB.HasError(), "database not created")
        oApp.Init()
        Return oApp
    End Function

    ''' <summary>Adds a merchant's registration (as new, the state a sign-up leaves) and opens it.</summary>
    Public Function OpenNewMerchant(ByVal oApp As TExampleApplication, ByVal sAccount As String, ByVal nRegisterID As Integer) As CRegistryTbl.CRegistryRecord
        Dim oTbl As New CRegistryTbl(oApp)
        oTbl.ChangeRegisterID(nRegisterID)
        Dim oRec As CRegistryTbl.CRegistryRecord = oTbl.NewRecord(lbeRecordState.NewAdd)
        oRec.RegAccountID = sAccount
        oRec.RegWorkNo = "0001"
        oRec.RegPassword = "pw-" & sAccount
        Assert.True(oRec.SubmitExtend(False), "registration not stored")
        Assert.True(oApp.OpenRegistry(sAccount))
        Return oRec
    End Function

    ''' <summary>
    ''' A fresh database with one merchant whose registrant user (CUserTbl.gCreateTopUser) is logged on,
    ''' as a host's first start does it.
    ''' </summary>
    Public Function NewLoggedOnApp(Optional ByVal sAccount As String = "shop-a", Optional ByVal nRegisterID As Integer = 11) As TExampleApplication
        Dim oApp = NewApp()
        Dim oReg = OpenNewMerchant(oApp, sAccount, nRegisterID)
        VIPCardLibrary.HumanResources.CUserTbl.gCreateTopUser(oApp, oReg)
        Assert.True(oApp.Logon(sAccount, oReg.RegWorkNo, oReg.RegPassword), "logon refused")
        Return oApp
    End Function

End Module
