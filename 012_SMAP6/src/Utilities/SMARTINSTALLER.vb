Namespace Utilities.SMARTINSTALLER
    ''' <summary>
    ''' A multi-part file of a delivery (its path, or its file name in the delivery folder) and the
    ''' GUIDs of the parts in it that are to be registered, each GUID its own key.
    ''' </summary>
    Public Class Multipar
        Public Name As String
        Public ReadOnly GUIDs As New Collection
    End Class
End Namespace
