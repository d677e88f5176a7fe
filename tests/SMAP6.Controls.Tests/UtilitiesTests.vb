Imports SMAP6.Base
Imports SMAP6.Base.Licensing
Imports SMAP6.Controls
Imports SMAP6.Utilities

Public Class UtilitiesTests
    <Fact>
    Public Sub GetRegEx_WholeWordMatchesOnlyTheWord()
        ' The flags are whole word, then case-sensitive. "m8-40" matches because the hyphen ends
        ' the word, while the x in "M8x40" and the 0 in "M80" continue it.
        Dim rx = FindManagerControl.GetRegEx("M8", True, False)
        Assert.True(rx.IsMatch("Hexagon bolt M8"))
        Assert.True(rx.IsMatch("m8-40"))
        Assert.False(rx.IsMatch("Bolt M8x40"))
        Assert.False(rx.IsMatch("Bolt M80"))
        Assert.True(FindManagerControl.GetRegEx("M8", False, False).IsMatch("Bolt m80"))
    End Sub

    <Fact>
    Public Sub GetRegEx_CaseSensitiveKeepsTheCaseAndTakesTheQueryAsText()
        ' The dot is taken literally, so "921" does not match "9.1", and the capitals must match
        ' too.
        Dim rx = FindManagerControl.GetRegEx("DIN 9.1", False, True)
        Assert.True(rx.IsMatch("Pin DIN 9.1 A"))
        Assert.False(rx.IsMatch("Pin din 9.1 A"))
        Assert.False(rx.IsMatch("Pin DIN 921 A"))
    End Sub

    <Fact>
    Public Sub StartCheck_RefusesWithoutLicenceAndSaysWhy()
        Dim old As LogMan = SharedLogBase.lm
        Dim mem As New MemoryLogMan
        SharedLogBase.lm = mem
        Try
            ' A fresh LicenseClient carries no licence, so the check refuses and logs exactly one
            ' message naming the program and the edition it needs.
            Assert.False(AppStarter.StartCheck(New LicenseClient, True, False, "DB Admin"))
        Finally
            SharedLogBase.lm = old
        End Try
        Assert.Equal(1, mem.Count)
        Assert.StartsWith("DB Admin: no licence.", mem.Messages(0))
        Assert.Contains("PROFESSIONAL", mem.Messages(0))
    End Sub
End Class
