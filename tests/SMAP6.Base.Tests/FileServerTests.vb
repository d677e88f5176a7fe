Imports AlleVia.Common
Imports SMAP6.Base
Imports Xunit

Public Class FileServerTests
    <Fact>
    Public Sub TooLongPathIsRejectedWithItsMessage()
        Dim err As String = Nothing
        ' "C:\" plus 300 characters is 303 characters, beyond the 260 the message names.
        Dim p As String = "C:\" & New String("a"c, 300)
        Assert.False(FileServer.IsValidPath(p, Language.English, err, 0, 0))
        Assert.Contains("260", err)
    End Sub

    <Fact>
    Public Sub BadCharacterIsRejectedWithItsMessage()
        Dim err As String = Nothing
        Assert.False(FileServer.IsValidPath("C:\SMAP\parts|old", Language.English, err, 0, 0))
        ' The message quotes the rejected character.
        Assert.Contains("'|'", err)
    End Sub

    <Fact>
    Public Sub GoodPathIsAccepted()
        ' err starts as "x" to show that a valid path sets it to an empty string.
        Dim err As String = "x"
        Assert.True(FileServer.IsValidPath("\\server\share\SMAP\Standard parts", Language.English, err, 0, 0))
        Assert.Equal(String.Empty, err)
    End Sub

    <Fact>
    Public Sub RepairedPathWrittenWithSlashesKeepsItsRoot()
        ' The path arrives with mixed separators; after repair it keeps its leading "/" root and
        ' uses "/" throughout.
        Assert.Equal("/tmp/x/gen/std/cat/f.par", FileServer.GetLocalPath(FileServer.RepairPath("/tmp/x/gen\std\cat\f.par")))
    End Sub
End Class
