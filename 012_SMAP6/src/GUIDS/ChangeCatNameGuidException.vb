Namespace GUIDS
''' <summary>
''' This must be caught and handled before it reaches the MsgBox
''' Only in Archive Reorder can we legally change an existing GUID.
''' </summary>
Public Class ChangeCatNameGuidException
    Inherits AlleVia.Common.MultiLangException

    ''' <summary>
    ''' Thrown by GuidDBAuthority.AssignCatGUID when a category path exists in the database but its
    ''' property list differs.
    ''' </summary>
    Public Sub New(ByVal t As AlleVia.Common.Streams.GUID_TYPE, ByVal det As String)
        MyBase.New(t.ToString & ": " & det)
        Me.Severity = AlleVia.Common.Messaging.MSG.Type.INFO
    End Sub
End Class
End Namespace
