Namespace Base
    ''' <summary>
    ''' A path of a managed (web) store. On the file-system platform the path is the file itself.
    ''' </summary>
    Public Class UriPath
        Public ReadOnly Path As String

        Public Sub New(ByVal path As String)
            Me.Path = path
        End Sub

        Public Overrides Function ToString() As String
            Return Path
        End Function
    End Class

    ''' <summary>
    ''' The file manager of the managed platform. The file-system platform has no server, no
    ''' server identities and no server errors, so the calls have nothing to do there.
    ''' </summary>
    Public Class ConnectWebFileMan
        ''' <summary>Forgets the server identity kept for the file (and below it when bRecursive).</summary>
        Public Sub ClearUID(ByVal path As UriPath, ByVal bRecursive As Boolean)
        End Sub

        ''' <summary>The errors the server reported, one a line.</summary>
        Public Function GetErrorMessages() As String
            Return String.Empty
        End Function

        ''' <summary>Drops what the file manager holds; called once when a program ends.</summary>
        Public Shared Sub DestoryResources()
        End Sub
    End Class
End Namespace
