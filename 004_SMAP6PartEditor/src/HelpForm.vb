' Shows an annotation picture for a part type in a window that is reused rather than recreated.
' LoadPicture looks for a PNG in the standard folder's Annotations directory, falls back to a
' named embedded resource, or shows no image, then sets the window title. Closing only hides the
' form, so the same instance can be loaded again later, and the window sizes itself to follow the
' picture box.
Imports System.ComponentModel
Imports SMAP6.Base
Imports AlleVia.Common

Public Class HelpForm
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub

    Public Sub LoadPicture(partType As String, defaultResourceName As String, desc As String)

        ' The file name is "T" plus the part type, so partType "12" looks for T12.png under the
        ' Annotations folder.
        Dim sFullName As String = FileServer.BuildPath(Settings.StandardFolder, "Annotations", "T" & partType & ".png")
        ' The previous image is kept so it can be disposed after the new one is shown, which
        ' releases the file that Image.FromFile holds open.
        Dim oldImage As Image = pbox.Image
        If FileServer.FileExists(sFullName) Then
            pbox.Image = Image.FromFile(sFullName)
            pbox.BackColor = Color.White
        Else
            If Len(defaultResourceName) > 0 Then
                If Len(defaultResourceName) = 0 Then
                    pbox.Image = Nothing
                Else
                    pbox.Image = CType(My.Resources.ResourceManager.GetObject(defaultResourceName), Image)
                End If
                ' A light yellow background marks a fallback picture; a real annotation file gets
                ' white.
                pbox.BackColor = Color.LightYellow
            Else
                pbox.Image = Nothing
                pbox.BackColor = Color.LightYellow
                pbox_SizeChanged(Me, New EventArgs)
            End If
        End If

        ' The old image is disposed only when it was actually replaced, so the picture being shown
        ' is never disposed.
        If oldImage IsNot Nothing AndAlso oldImage IsNot pbox.Image Then
            oldImage.Dispose()
        End If

        If Len(partType) = 0 Then
            Text = desc
        Else
            ' For example, desc "Frame" with partType "12" gives the title "Frame (12)".
            Text = desc & " (" & partType & ")"
        End If
    End Sub

    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        ' Cancelling the close and hiding keeps the form and its image alive for the next
        ' LoadPicture call.
        e.Cancel = True
        Hide()
    End Sub

    Private Sub pbox_SizeChanged(sender As Object, e As EventArgs) Handles pbox.SizeChanged
        ' The padding allows for the window border and title bar, and is scaled by the screen
        ' ratio.
        Me.Width = pbox.Width + CInt(5 * Core.GetScreenRatioX())
        Me.Height = pbox.Height + CInt(40 * Core.GetScreenRatioY())
    End Sub
End Class
