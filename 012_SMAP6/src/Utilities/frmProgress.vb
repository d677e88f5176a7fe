Imports AlleVia.Common
Imports SMAP6.Base

Namespace Utilities
    ''' <summary>
    ''' Progress of a long job (step text and bar, Cancel on demand) and, for an installation, the
    ''' result of each file, kept in a log file when bLog.
    ''' </summary>
    Partial Public Class frmProgress
        Private ReadOnly m_Log As Boolean
        Private ReadOnly m_LogFile As String

        Public Sub New(ByVal title As String, ByVal bLog As Boolean, ByVal logFile As String)
            MyBase.New()
            InitializeComponent()
            Me.Text = title
            lblTitle.Text = title
            btnCancel.Text = Singleton(Of LRS).Instance("btnCancel", "Cancel")
            m_Log = bLog AndAlso Not String.IsNullOrEmpty(logFile)
            m_LogFile = logFile
        End Sub

        ''' <summary>Starts a progress of nMax steps; bCancel offers a Cancel button (DialogResult Abort).</summary>
        Public Sub NumericProgress(ByVal title As String, ByVal nMax As Integer, ByVal bCancel As Boolean)
            lblTitle.Text = title
            lblStep.Text = String.Empty
            prb.Minimum = 0
            prb.Maximum = Math.Max(nMax, 1)
            prb.Value = 0
            btnCancel.Visible = bCancel
            UpdateLayout()
        End Sub

        ''' <summary>Shows the step's text as step nStep of the maximum.</summary>
        Public Sub ShowProgress(ByVal text As String, ByVal nStep As Integer)
            lblStep.Text = String.Format("{0}/{1}  {2}", nStep, prb.Maximum, text)
            prb.Value = Math.Max(prb.Minimum, Math.Min(nStep, prb.Maximum))
            If Visible Then Refresh()
            Application.DoEvents()
        End Sub

        ''' <summary>One line of the result list (shown, and written to the log file when logging).</summary>
        Protected Sub AddResult(ByVal line As String)
            If Not txtResult.Visible Then
                txtResult.Visible = True
                UpdateLayout()
            End If
            txtResult.AppendText(line & vbCrLf)
            If m_Log Then
                Try
                    IO.File.AppendAllText(FileServer.GetLocalPath(m_LogFile), String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}{2}", Now, line, Environment.NewLine))
                Catch ex As Exception
                    SharedLogBase.Log(ex, LogMan.LOG_MODE.ADD)
                End Try
            End If
        End Sub

        Private Sub UpdateLayout()
            Dim bottom As Integer = prb.Bottom
            If txtResult.Visible Then bottom = txtResult.Bottom
            If btnCancel.Visible Then
                btnCancel.Top = bottom + 8
                bottom = btnCancel.Bottom
            End If
            ClientSize = New Size(ClientSize.Width, bottom + 10)
        End Sub

        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
            DialogResult = DialogResult.Abort
        End Sub
    End Class
End Namespace
