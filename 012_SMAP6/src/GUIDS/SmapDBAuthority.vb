' A GUID database authority reporting itself as DBFILE, always built with search mode off, so
' unknown GUIDs get created.
Namespace GUIDS
Public Class SmapDBAuthority
    Inherits GuidDBAuthority

    Public Overrides ReadOnly Property Type() As Base.GUID_AUTHORITY
        Get
            Return Base.GUID_AUTHORITY.DBFILE
        End Get
    End Property

    Public Sub New(ByVal gdbc As GuidDBClient)
        MyBase.New(gdbc, False)
    End Sub

End Class
End Namespace
