Namespace GUIDS
''' <summary>
''' Archive GUID repair -- Create CSR.
''' </summary>
Public Class GuidMismatchException
    Inherits AlleVia.Common.MultiLangException

    ''' <summary>
    ''' Message is the type name, a colon and the detail, e.g. "Category: x"; severity Error.
    ''' </summary>
    Public Sub New(ByVal t As AlleVia.Common.Streams.GUID_TYPE, ByVal det As String)
        MyBase.New(t.ToString & ": " & det)
        Me.Severity = AlleVia.Common.Messaging.MSG.Type.Error 'Rebuilds the CSR anyways
    End Sub
End Class
End Namespace
