''' <summary>The rules in the shared classes that the jobs rest on.</summary>
Public Class CommonTests

    ''' <summary>
    ''' At 8%, 1007 gives 1087.56, which is 1088 when rounded or raised and 1087 when cut. Going
    ''' back, 1088 gives 1007.407 (1007 or 1008), and 1087 gives 1006.48, cut to 1006.
    ''' </summary>
    <Theory>
    <InlineData(1, 1007, 1088, 1007)>
    <InlineData(2, 1007, 1088, 1008)>
    <InlineData(3, 1007, 1087, 1006)>
    Public Sub TaxBothWaysForEachRounding(ByVal intType As Integer, ByVal decOut As Decimal, ByVal decIn As Decimal, ByVal decBack As Decimal)
        Dim objTax As New cls共通.mclsTAX With {.mintTAX = 8, .mintInType = intType, .mintInKeta = 0, .mdecTAXOutData = decOut}
        objTax.subTAXIN()
        Assert.Equal(decIn, objTax.mdecTAXInData)
        objTax.subTAXOut()
        Assert.Equal(decBack, objTax.mdecTAXOutData)
    End Sub

    <Fact>
    Public Sub JanCheckDigit()
        ' With weights 1 and 3 the digit sum is 126, so the check digit is 4; a 13-digit input is
        ' refused.
        Dim objJAN As New cls共通.mClsＪＡＮ管理 With {.mlngInJAN = 490123456789}
        Assert.True(objJAN.fncＪＡＮ_Chk_Add())
        Assert.Equal(4901234567894L, objJAN.mlngOutJAN)
        objJAN.mlngInJAN = 1000000000000
        Assert.False(objJAN.fncＪＡＮ_Chk_Add())
    End Sub

    <Fact>
    Public Sub ProductLookupFoundAndNotFound()
        ' Expects one code that the lookup finds and one that it does not find.
        subResetData()
        With gobjSYOHN
            .sub商品_Clear_All()
            .mudtSYOHN(0).mintKAISYA = 1
            .mudtSYOHN(0).mintTENPO = 1
            .mudtSYOHN(0).mlngCD = 4901234567894
            Assert.True(.fnc商品_get())
            Assert.Equal("石鹸", .mudtSYOHN(0).mstrNM)
            Assert.Equal(216D, .mudtSYOHN(0).mdecUKINS)
            .mudtSYOHN(0).mlngCD = 4900000009999
            Assert.False(.fnc商品_get())
        End With
    End Sub

End Class
