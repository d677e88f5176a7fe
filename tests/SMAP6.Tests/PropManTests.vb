Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Base.Cad
Imports SMAP6.Document

''' <summary>File properties of a part through PropMan and the CAD stand-in.</summary>
Public Class PropManTests
    Implements IDisposable

    ''' <summary>
    ''' A unique temporary .par path per test instance, removed in Dispose if it exists.
    ''' </summary>
    Private ReadOnly part As String = IO.Path.Combine(IO.Path.GetTempPath(), "smap6-pm-" & Guid.NewGuid.ToString("N") & ".par")

    Public Sub New()
        ' These tests create no database, so the cache is switched off before the part file is
        ' made.
        DBCache.UseDB = False
        Parts.NewPartFile(part)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If IO.File.Exists(part) Then IO.File.Delete(part)
    End Sub

    <Fact>
    Public Sub WritesAndReadsBackStdCadAndCustomProperties()
        Dim pm As New PropMan
        pm.Std(FILE_ID.strTitle) = "Hexagon nut M10"
        pm.Cad(CAD_ID.strDocumentNumber) = "ISO 4032"
        pm.Custom("Finish") = "zinc"
        ' All three kinds of property are written in one call and read back through a new PropMan,
        ' so the values must come from the file.
        pm.WriteFile(part, True)

        Dim back As New PropMan
        back.ReadFile(part)
        Assert.Equal("Hexagon nut M10", back.Std(FILE_ID.strTitle))
        Assert.Equal("ISO 4032", back.Cad(CAD_ID.strDocumentNumber))
        Assert.Equal("zinc", back.Custom("Finish"))
        ' The document number is registered in StdProperties as a CAD-class property.
        Assert.Equal(PROP_CLASS.CAD, Cache.StdProperties(Cache.StdProperties.CadID(CAD_ID.strDocumentNumber)).SmapType)
    End Sub

    <Fact>
    Public Sub CheckCustomNameRejectsAReservedName()
        Dim log As New MemoryLogMan
        ' "Organizer" is refused and logged with exactly one message, while "Finish" is accepted.
        Assert.False(PropMan.CheckCustomName("Organizer", log))
        Assert.Equal(1, log.Count)
        Assert.True(PropMan.CheckCustomName("Finish", log))
    End Sub
End Class
