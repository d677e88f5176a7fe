Imports AlleVia.Common

Namespace Document
    Public Module Utils
        ''' <summary>
        ''' Checks a part of a category path or a preview code: between minParts and maxParts
        ''' sections separated by "\", none of them empty or holding characters a file name cannot
        ''' hold. Throws ArgumentException when bThrow, else returns False.
        ''' </summary>
        Public Function ValidatePathPart(ByVal part As String, ByVal lang As Language, ByVal minParts As Integer, ByVal maxParts As Integer, ByVal bThrow As Boolean) As Boolean
            Dim parts() As String = part.Trim.Trim("\"c).Split("\"c)
            Dim err As String = ""
            If parts.Length < minParts Or parts.Length > maxParts Then
                err = Singleton(Of LRS).Instance("strInvalidPathDepth", "#<strInvalidPathDepth>", lang)
            Else
                For Each p As String In parts
                    If p.Trim = "" OrElse p.IndexOfAny(IO.Path.GetInvalidFileNameChars) >= 0 Then
                        err = Singleton(Of LRS).Instance("strInvalidPathPart", "#<strInvalidPathPart>", lang) & " '" & p & "'"
                        Exit For
                    End If
                Next
            End If
            If err = "" Then Return True
            If bThrow Then Throw New ArgumentException(err)
            Return False
        End Function
    End Module
End Namespace
