Namespace Base.DB
    ''' <summary>The database server named in the settings can't be reached or refuses the login.</summary>
    Public Class DBCannotConnectException
        Inherits ApplicationException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    ''' <summary>The database holds no configuration row of the version this code writes.</summary>
    Public Class DBWrongVersionException
        Inherits ApplicationException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
