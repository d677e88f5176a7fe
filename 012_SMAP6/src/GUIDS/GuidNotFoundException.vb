' An exception whose message is the GUID kind, optionally followed by a colon and the GUID or
' detail text.
Namespace GUIDS
Public Class GuidNotFoundException
    Inherits AlleVia.Common.MultiLangException

    Public Sub New(ByVal t As AlleVia.Common.Streams.GUID_TYPE)
        MyBase.New(t.ToString)
    End Sub

    Public Sub New(ByVal t As AlleVia.Common.Streams.GUID_TYPE, ByVal g As String)
        MyBase.New(t.ToString() & ": " & g)
    End Sub
End Class
End Namespace
