Imports AlleVia.Common
Imports SMAP6.Base

Namespace Utilities
    ''' <summary>
    ''' The suite's help pages: one .htm file per topic in the Help folder of the SMAP folder
    ''' (Settings.SMAPFolder), else in the Help folder next to the program.
    ''' </summary>
    Public Class Help
        Public Const HELP_FOLDER As String = "Help"

        ''' <summary>Where the topic's page is looked for first, then second.</summary>
        Public Shared Function TopicPaths(ByVal topic As String) As String()
            Dim folders As New List(Of String)
            If Not String.IsNullOrEmpty(Settings.SMAPFolder) Then folders.Add(Settings.SMAPFolder)
            folders.Add(Application.StartupPath)
            Return folders.Select(Function(f) FileServer.BuildPath(FileServer.BuildPath(f, HELP_FOLDER), topic)).ToArray
        End Function

        ''' <summary>
        ''' Opens the topic's page in the program that shows .htm files. A missing page is reported
        ''' with the folders it was looked for in.
        ''' </summary>
        Public Sub ShowHelp(ByVal owner As IWin32Window, ByVal topic As String)
            Dim paths As String() = TopicPaths(topic)
            For Each path As String In paths
                If FileServer.FileExists(path) Then
                    Try
                        Process.Start(FileServer.GetLocalPath(path))
                    Catch ex As Exception
                        SharedLogBase.Log(ex)
                    End Try
                    Return
                End If
            Next
            SharedLogBase.Log(Singleton(Of LRS).Instance("strHelpNotFound", "The help page was not found:") & " " & topic & vbCrLf & String.Join(vbCrLf, paths), MsgBoxStyle.Exclamation)
        End Sub
    End Class
End Namespace
