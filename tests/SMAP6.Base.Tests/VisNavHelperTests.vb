Imports AlleVia.Common
Imports SMAP6.Base
Imports Xunit

''' <summary>User nodes of the visual navigation, kept in the Navigation folder of the standard parts folder.</summary>
<Collection("Settings")>
Public Class VisNavHelperTests
    Implements IDisposable

    Private ReadOnly folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "smap6-visnav-" & Guid.NewGuid.ToString("N"))

    Public Sub Dispose() Implements IDisposable.Dispose
        If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub AcceptedUserNodeIsReadBackAndNumbersGoOn()
        Settings.StandardFolder = folder
        ' NewEndUserNode returns the next free number under "S1", so the first user node becomes
        ' "S1.1".
        Dim vnc As String = "S1." & VisNavHelper.NewEndUserNode("S1")
        Assert.Equal("S1.1", vnc)
        Assert.True(VisNavHelper.IsUserNode(vnc))
        VisNavHelper.SaveUserNode(vnc, Language.English, "Clamps")
        VisNavHelper.AcceptChanges()

        ' User nodes are kept per standard folder, so another folder doesn't know the text.
        Settings.StandardFolder = folder & "-other"
        Assert.Equal(String.Empty, VisNavHelper.GetNodeText(vnc, Language.English))
        Settings.StandardFolder = folder
        Assert.Equal("Clamps", VisNavHelper.GetNodeText(vnc, Language.English))
        ' Numbering goes on after the accepted node: the next one is "2".
        Assert.Equal("2", VisNavHelper.NewEndUserNode("S1"))
    End Sub

    <Fact>
    Public Sub RejectedTextIsDropped()
        Settings.StandardFolder = folder
        VisNavHelper.SaveUserNode("S2.1", Language.English, "Hooks")
        ' Rejecting the pending changes drops the saved text, so the node no longer exists.
        VisNavHelper.RejectChanges()
        Assert.False(VisNavHelper.NodeExists("S2.1"))
    End Sub
End Class
