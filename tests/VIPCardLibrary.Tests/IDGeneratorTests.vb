' Checks that CIDGeneratorTbl.gGenerateID keeps a separate counter for each merchant, table and
' field, and that a merchant's counter resumes where it stopped after the registry is switched.
Imports VIPCardLibrary

Public Class IDGeneratorTests

    <Fact>
    Public Sub IDsCountPerMerchantTableAndField()
        Dim oApp = NewApp()
        OpenNewMerchant(oApp, "shop-a", 11)
        Assert.Equal(New Long() {1, 2, 3}, {CIDGeneratorTbl.gGenerateID(oApp, "Prod_Unit", "UnitID"),
                                            CIDGeneratorTbl.gGenerateID(oApp, "Prod_Unit", "UnitID"),
                                            CIDGeneratorTbl.gGenerateID(oApp, "Prod_Unit", "UnitID")})
        Assert.Equal(1L, CIDGeneratorTbl.gGenerateID(oApp, "Prod_Unit", "OtherID"))
        OpenNewMerchant(oApp, "shop-b", 12)
        Assert.Equal(1L, CIDGeneratorTbl.gGenerateID(oApp, "Prod_Unit", "UnitID"))
        ' Back on shop-a, UnitID must continue at 4, untouched by shop-b's numbering.
        Assert.True(oApp.OpenRegistry("shop-a"))
        Assert.Equal(4L, CIDGeneratorTbl.gGenerateID(oApp, "Prod_Unit", "UnitID"))
    End Sub

End Class
