' An exception whose message is the GUID kind plus detail text, marked with informational severity
' rather than error.
Namespace GUIDS
''' <summary>
''' No match for GUID
''' </summary>
Public Class NewGuidException
    Inherits AlleVia.Common.MultiLangException

    Public Sub New(ByVal t As AlleVia.Common.Streams.GUID_TYPE, ByVal det As String)
        MyBase.New(t.ToString & ": " & det)
        Me.Severity = AlleVia.Common.Messaging.MSG.Type.INFO
    End Sub
End Class
End Namespace
