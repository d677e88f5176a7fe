Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports Xunit

''' <summary>Errors the stream library traces reach the log manager the caller set (LogTrace).</summary>
Public Class LogTests
    ''' <summary>
    ''' A text file with a .par name makes the stream library's Read trace one error; the file is
    ''' deleted in Finally even when Read throws.
    ''' </summary>
    Private Shared Sub ReadBrokenPart()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "smap6-broken-" & Guid.NewGuid.ToString("N") & ".par")
        IO.File.WriteAllText(path, "not a part file")
        Try
            Dim si As New SMAPInfo
            si.Read(path, True)
        Finally
            IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub LoggedErrorReachesTheMemoryLog()
        Dim lm As New MemoryLogMan
        ' Errors are routed to lm only while the LogTrace is in scope.
        Using lt As New LogTrace(lm)
            ReadBrokenPart()
        End Using
        Assert.Equal(1, lm.Count)
        Assert.False(String.IsNullOrEmpty(lm.ToString))
    End Sub

    <Fact>
    Public Sub EmptyLogDropsTheError()
        Dim lm As New EmptyLogMan(False)
        Using lt As New LogTrace(lm)
            ReadBrokenPart()
        End Using
        ' EmptyLogMan drops every error and still answers Ok.
        Assert.Equal(MsgBoxResult.Ok, lm.Log(New Exception("dropped")))
    End Sub

    <Fact>
    Public Sub WithoutLogManagerTheErrorGoesToTheErrorLog()
        Dim marker As String = Guid.NewGuid.ToString("N")
        ' With no log manager set, SharedLogBase.Log writes to ErrorLog.LogFile; the GUID marker
        ' tells this entry apart from earlier ones in that file.
        SharedLogBase.lm = Nothing
        SharedLogBase.Log(New Exception(marker))
        Assert.Contains(marker, IO.File.ReadAllText(ErrorLog.LogFile))
    End Sub
End Class
