' Dialog that lets the user choose the code for a new user node under a given parent code. Setting
' ParentVNC fills the parent box and proposes the next free end number from the report, and VNC
' joins the two boxes with a dot. The OK button and Enter in the end box both run the validation
' and close with DialogResult.OK only when it passes. The form's settings are restored on load and
' saved on close under the "PartEditor" key.
Imports SMAP6.Base

Public Class frmAssignVNC
    ''' <summary>
    ''' Report used to propose and check codes; only the constructor that takes a report sets it,
    ''' and the ParentVNC setter depends on it.
    ''' </summary>
    Protected repVisNav As EditVisNavReport

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal rep As EditVisNavReport)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        repVisNav = rep

    End Sub

    '
    ' Properties
    '
    Public Property ParentVNC() As String
        Get
            Return txtParent.Text
        End Get
        Set(ByVal Value As String)
            txtParent.Text = Value
            txtEnd.Text = repVisNav.NewUserNode(Value, True)
        End Set
    End Property

    Public ReadOnly Property VNC() As String
        Get
            Dim vncText As String = txtParent.Text
            If Len(vncText) > 0 Then
                vncText &= "."
            End If
            vncText &= txtEnd.Text
            Return vncText
        End Get
    End Property


#Region "Events"

    Private Function CheckEnd(ByVal evc As String) As Boolean
        ' Validity and user-node checks run on the end text alone, while the existence check below
        ' uses the full parent-plus-end code.
        If Not VisNavHelper.IsValidVNC(evc) OrElse Not VisNavHelper.IsUserNode(evc) Then
            MsgBox(AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("peInvalidUserNode", "#<peInvalidUserNode>"), MsgBoxStyle.Exclamation, LogMan.strApp)
            Return False
        End If
        ' An existing code is not rejected outright: the user may confirm with OK and close
        ' anyway.
        If repVisNav.UserNodeExists(Me.VNC) Then
            If MsgBox(AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("peUserNodeAlreadyExist", "#<peUserNodeAlreadyExist>"), MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation, LogMan.strApp) <> MsgBoxResult.Ok Then
                Return False
            End If
        End If
        Return True
    End Function

    Protected Sub OnClose()
        If CheckEnd(txtEnd.Text) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub


    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        OnClose()
    End Sub

    Private Sub frmAssignVNC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Base.FormSet.GetSet(Me, "PartEditor")
    End Sub

    Private Sub frmAssignVNC_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Base.FormSet.SaveSet(Me, "PartEditor")
    End Sub

    Private Sub txtEnd_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtEnd.KeyDown
        If e.KeyCode = Keys.Enter Then
            OnClose()
        End If
    End Sub

#End Region
End Class
