' Shows a progress window while something is generated. Start resets the caption, label and bar,
' Advance moves the bar one step per call, and Finish hides the window. Each new form replaces the
' shared glm logger, so log text goes to the tooltip of the form made last. Closing is cancelled
' and turned into a hide, so the same form can be used again.
Imports SMAP6.Base
Imports AlleVia.Common

Namespace Document
Public Class frmGenProgress
    Inherits System.Windows.Forms.Form

    Public Shared glm As GenLogMan
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        glm = New GenLogMan(Me)

        FormSet.GetSet(Me)
    End Sub


#Region "Windows Form Designer generated code"
#End Region

    Public Sub Start(Optional ByVal strPartName As String = "", Optional ByVal nMaximum As Integer = 8, Optional ByVal bVisible As Boolean = True)
        Me.Text = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("strGenerating", "#<strGenerating>")
        Me.lblPartName.Text = strPartName
        Me.prb.Maximum = nMaximum
        Me.prb.Value = 0
        Me.ttp.RemoveAll()
        Me.Visible = bVisible
        Me.TopLevel = True
        Me.Refresh()
        Me.BringToFront()
        Me.Activate()
    End Sub

    Public WriteOnly Property strPartName() As String
        Set(ByVal Value As String)
            Me.lblPartName.Text = Value
        End Set
    End Property

    Public WriteOnly Property strToolTip() As String
        Set(ByVal Value As String)
            Me.ttp.SetToolTip(Me, Value)
        End Set
    End Property

    Public Sub Advance(Optional ByVal strAction As String = "")

        ' The value is not limited here, so callers must not call Advance more than Maximum times
        ' after Start, because ProgressBar rejects a Value above Maximum.
        Me.prb.Value += 1
        Me.Refresh()
        ' DoEvents handles waiting window messages, so the bar repaints while long work runs on
        ' this thread.
        Application.DoEvents()
    End Sub

    Public Sub Finish()
        Me.Visible = False
        Application.DoEvents()
    End Sub

    Private Sub frmGenProgress_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CenterToScreen()

    End Sub

    Private Sub frmGenProgress_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        e.Cancel = True
        Me.Hide()

    End Sub

    Private Sub lblPartName_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblPartName.SizeChanged
        ' The label's right edge plus the bar's right margin. For example, 520 plus 12 gives 532,
        ' which is then kept between 400 and 800.
        Dim nWidth As Integer = Me.lblPartName.Left + Me.lblPartName.Width + (Me.Width - Me.prb.Left - Me.prb.Width)
        Me.Width = Math.Min(Math.Max(nWidth, 400), 800)
        Me.Height = CInt(120 * Base.Core.GetScreenRatioY)

        Me.prb.Top = Me.lblPartName.Top + Me.lblPartName.Height + CInt(20 * Base.Core.GetScreenRatioY)
        Me.prb.Width = Me.Width - Me.prb.Left * 2 - 5

        Me.CenterToScreen()
    End Sub
End Class
End Namespace
