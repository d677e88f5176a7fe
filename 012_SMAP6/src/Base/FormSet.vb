Imports Microsoft.Win32

Namespace Base
    ''' <summary>Keeps a form's place, size and state per user (HKCU\Software\AlleVia\SMAP6\Forms).</summary>
    Public NotInheritable Class FormSet
        ''' <summary>
        ''' Per-user root under HKEY_CURRENT_USER; each form gets a subkey named after its
        ''' Form.Name.
        ''' </summary>
        Private Const FORMS_KEY As String = "Software\AlleVia\SMAP6\Forms"

        Private Sub New()
        End Sub

        Private Shared Function KeyName(ByVal frm As Form, ByVal section As String) As String
            ' A section adds one key level: section "Report" and form "frmMain" give
            ' FORMS_KEY\Report\frmMain. Forms with the same Name and section share one key.
            If String.IsNullOrEmpty(section) Then Return FORMS_KEY & "\" & frm.Name
            Return FORMS_KEY & "\" & section & "\" & frm.Name
        End Function

        ''' <summary>Puts the form where it was saved, with its size and state.</summary>
        Public Shared Sub GetSet(ByVal frm As Form, Optional ByVal section As String = "")
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyName(frm, section), False)
                ' With no saved key the form keeps its designed place and size.
                If key Is Nothing Then Return
                Dim b As Rectangle = ReadBounds(key, frm.Bounds)
                ' Size is applied only to sizable borders, so a fixed dialog keeps its designed
                ' size.
                If frm.FormBorderStyle = FormBorderStyle.Sizable OrElse frm.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
                    frm.Size = b.Size
                End If
                Place(frm, b.Location)
                ' Only Maximized is restored, because SaveSet never stores Minimized.
                If CInt(key.GetValue("State", FormWindowState.Normal)) = FormWindowState.Maximized Then frm.WindowState = FormWindowState.Maximized
            End Using
        End Sub

        ''' <summary>Puts the form where it was saved, keeping its size.</summary>
        Public Shared Sub GetFormLocation(ByVal frm As Form, Optional ByVal section As String = "")
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyName(frm, section), False)
                If key Is Nothing Then Return
                Place(frm, ReadBounds(key, frm.Bounds).Location)
            End Using
        End Sub

        Public Shared Sub SaveSet(ByVal frm As Form, Optional ByVal section As String = "")
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(KeyName(frm, section))
                ' RestoreBounds holds the normal bounds while the form is maximized or minimized,
                ' so the stored size is the one to restore to.
                Dim b As Rectangle = If(frm.WindowState = FormWindowState.Normal, frm.Bounds, frm.RestoreBounds)
                key.SetValue("Left", b.Left)
                key.SetValue("Top", b.Top)
                key.SetValue("Width", b.Width)
                key.SetValue("Height", b.Height)
                key.SetValue("State", CInt(If(frm.WindowState = FormWindowState.Minimized, FormWindowState.Normal, frm.WindowState)))
            End Using
        End Sub

        Private Shared Function ReadBounds(ByVal key As RegistryKey, ByVal def As Rectangle) As Rectangle
            ' Each missing value falls back to the matching part of the form's current bounds.
            Return New Rectangle(CInt(key.GetValue("Left", def.Left)), CInt(key.GetValue("Top", def.Top)), CInt(key.GetValue("Width", def.Width)), CInt(key.GetValue("Height", def.Height)))
        End Function

        ''' <summary>A place off every screen leaves the form where it is.</summary>
        Private Shared Sub Place(ByVal frm As Form, ByVal p As Point)
            ' Only the top-left corner is tested against each screen's working area.
            For Each s As Screen In Screen.AllScreens
                If s.WorkingArea.Contains(p) Then
                    ' A form that has not been shown yet takes its Location only when
                    ' StartPosition is Manual.
                    frm.StartPosition = FormStartPosition.Manual
                    frm.Location = p
                    Return
                End If
            Next
        End Sub
    End Class
End Namespace
