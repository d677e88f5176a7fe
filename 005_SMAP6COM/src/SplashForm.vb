''' <summary>A small window shown while the PartFinder application starts.</summary>
Public Class SplashForm
    Inherits Form

    Private lblStarting As New Label

    Public Sub New()
        ' The form is borderless, centred, left out of the taskbar and kept above other windows.
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        TopMost = True
        Size = New Drawing.Size(320, 80)
        lblStarting.Dock = DockStyle.Fill
        lblStarting.TextAlign = Drawing.ContentAlignment.MiddleCenter
        ' The label fills the form and shows the finder's caption followed by " ...".
        lblStarting.Text = SMAP6.PartFinderLib.PFForm.PF_CAPTION & " ..."
        Controls.Add(lblStarting)
    End Sub
End Class
