Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Document

''' <summary>The default characteristics of merklng.xml, which DefCharSet reads next to the program (here the test host).</summary>
Public Class DefCharSetTests
    Implements IDisposable

    ''' <summary>
    ''' The field initializer copies merklng.xml before any test runs; Dispose removes it only if
    ''' this instance copied it.
    ''' </summary>
    Private ReadOnly copied As Boolean = Parts.DeployMerkLng()

    Public Sub Dispose() Implements IDisposable.Dispose
        If copied Then Parts.RemoveMerkLng()
    End Sub

    <Fact>
    Public Sub LoadsDefaultCharacteristicsFromMerklng()
        ' The characteristic stored under this GUID key has ID 1, is of class SMAP and has unit
        ' class length.
        Dim p As I_SMAPProperty = DefCharSet.GetProp("5f1c2d0a9b8e4c7d8a6b3e2f1a0c9d8e")
        Assert.Equal(1, p.ID)
        Assert.Equal(PROP_CLASS.SMAP, p.SmapType)
        Assert.Equal(UNIT_CLASS.LENGTH, p.UnitClass)
        Assert.Equal("Nenndurchmesser", CType(p, SMAPPropDef).GetLangName(Language.German))
        Assert.Equal(2, DefCharSet.GetPropID("Material", Language.English))
        ' An unknown name returns -1.
        Assert.Equal(-1, DefCharSet.GetPropID("0000"))
        ' The %DN% token and one of its surrounding spaces are removed, leaving a single space
        ' before M10.
        Assert.Equal("Hexagon nut M10", DefCharSet.RemoveShortcuts("Hexagon nut %DN% M10"))

        Dim all As New PropsDict
        DefCharSet.ReadAllDefChars(all)
        ' The file defines two characteristics, so looking up ID 3 returns Nothing.
        Assert.Equal(2, all.Count)
        Assert.Null(all(3))
    End Sub
End Class
