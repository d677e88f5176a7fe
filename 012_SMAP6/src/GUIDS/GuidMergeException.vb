' An exception whose message joins the GUID kind with the conflicting GUIDs text.
Namespace GUIDS
Public Class GuidMergeException
    Inherits AlleVia.Common.MultiLangException

    Public Sub New(ByVal t As AlleVia.Common.Streams.GUID_TYPE, ByVal g As String)
        MyBase.New(t.ToString() & ": " & g)
    End Sub
End Class
End Namespace
