Imports SMAP6.Base
Imports SMAP6.Document

''' <summary>The names a table report's status column shows (Document.DisplayStatus).</summary>
Public Class StatusResolverTests
    <Fact>
    Public Sub EachShownStatusHasItsOwnName()
        ' Covers the four statuses a report's status column shows.
        Dim shown As STATUS() = {STATUS.NOT_GENERATED, STATUS.GENERATED, STATUS.Unknown, STATUS.NotExists}
        Dim names As List(Of String) = shown.Select(Function(s) StatusResolver.GetStatus(s)).ToList
        Assert.DoesNotContain(Nothing, names)
        ' A distinct count equal to the array length means no two statuses share a name.
        Assert.Equal(shown.Length, names.Distinct.Count)
    End Sub
End Class
