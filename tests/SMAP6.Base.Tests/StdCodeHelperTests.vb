Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports Xunit

''' <summary>The standard part-type codes built into SMAP6.</summary>
Public Class StdCodeHelperTests

    <Fact>
    Public Sub ValveCodeTakesCatalogueAndCharacteristicsOfItsTopNode()
        ' The result maps node text to code: valve node "7.1" is listed, its top node "7" isn't.
        Dim pt = StdCodeHelper.GetPartTypesByCatalog(CATALOG_ID.PLANT, True, Core.DbLanguage)
        Assert.Equal("7.1", pt(StdCodeHelper.GetNodeText("7.1", True)))
        Assert.False(pt.Contains(StdCodeHelper.GetNodeText("7", True)))
        Assert.Equal(CATALOG_ID.PLANT, StdCodeHelper.GetCatalogFromPartType("7.1.2.3.1"))
        ' A deep code takes the characteristics of its top node "7", and there is at least one.
        Assert.Equal(StdCodeHelper.GetChars("7"), StdCodeHelper.GetChars("7.1.2.3.1"))
        Assert.NotEmpty(StdCodeHelper.GetChars("7.1.2.3.1"))
    End Sub

    <Fact>
    Public Sub AxisListStartsWithItsHeader()
        ' The "T" list begins with the header "T" itself, then "T.1"; GetNodeEnd returns the last
        ' segment, "1".
        Dim pt = StdCodeHelper.GetPartTypesByTopCode("T", False, Language.English)
        Assert.Equal("T", pt(0))
        Assert.Equal("T.1", pt(1))
        Assert.Equal("1", StdCodeHelper.GetNodeEnd(pt(1)))
    End Sub
End Class
