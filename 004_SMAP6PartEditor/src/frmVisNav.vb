' Lets the user place the edited report in a visual navigation tree by choosing a parent node, an
' end segment and an image, then writes the combined code into the report's header. Report must be
' set before SelectCat, since LoadData and the event handlers read er.ss and er.cats. SelectCat
' loads the data, preselects the current parent and shows the form modally, and OK validates,
' stores the code, applies the image and saves the user nodes. Choosing a node fills the parent
' box, whose TextChanged handler fills the end box, and VNC joins the two boxes.
Imports SMAP6.Base

Public Class frmVisNav
    Implements I_EditControl

    Private m_parent As Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Copies the owner's TopMost so the dialog is not hidden behind an always-on-top owner, and
    ''' creates the report before saved form settings are applied.
    ''' </summary>
    Public Sub New(ByVal parent As Form)
        Me.New()

        m_parent = parent

        If (Not parent Is Nothing) Then
            Me.TopMost = parent.TopMost
        End If

        repVisNav = New EditVisNavReport()

        SMAP6.Base.FormSet.GetSet(Me, "PartEditor")
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog closes with OK. Errors while preselecting are swallowed so
    ''' the dialog still opens.
    ''' </summary>
    Public Function SelectCat() As Boolean
        Try
            LoadData()
            Dim strCurrentParent As String = VisNavHelper.GetNodeParent(er.ss.SH.strVisNavCat)
            Dim nr As SMAP6.Document.VisNavSet.VisualNodeRow = repVisNav.GetNodeRowByVNC(strCurrentParent)
            If nr Is Nothing Then
                ' Len is used as a Boolean here, so an empty parent (a top-level code) skips
                ' rebinding and leaves the view unchanged.
                If Len(strCurrentParent) Then
                    ' When the parent has no row in the report, the view moves up to that parent's
                    ' own parent level.
                    ctrVisNav.CurrentLevelVNC = Base.VisNavHelper.GetNodeParent(strCurrentParent)
                    ctrVisNav.Rebind()
                End If
            Else
                ctrVisNav.SelectedVisualNode = nr
            End If
        Catch ex As Exception

        End Try
        Try
            ' If ShowDialog throws, the error is logged and the function falls through, returning
            ' the default False.
            Return Me.ShowDialog(m_parent) = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Function

    Private repVisNav As EditVisNavReport

    ''' <summary>
    ''' Data sources are assigned only when still empty, so repeated calls keep the existing
    ''' binding. With no stored image for the current code, a preview extracted from the report file
    ''' is offered instead.
    ''' </summary>
    Sub LoadData() Implements SMAP6.PartEditor.I_EditControl.LoadData
        If repVisNav.DataSource Is Nothing Then repVisNav.DataSource = er.cats
        If ctrVisNav.DataSource Is Nothing Then ctrVisNav.DataSource = repVisNav
        If Not er.ss Is Nothing Then
            With er.ss
                txtCatSpec.Text = .LH.strEndCat
                txtVisNavCatParent.Text = VisNavHelper.GetNodeParent(.SH.strVisNavCat)
                txtVisNavCatEnd.Text = VisNavHelper.GetNodeEnd(.SH.strVisNavCat)
                Dim strPath As String = VisNavHelper.FindNodeImagePath(.SH.strVisNavCat, False)
                If strPath Is Nothing Then
                    txtEndImage.Text = GetExtractPreview()
                Else
                    txtEndImage.Text = strPath
                End If
                LoadImage()
            End With
        End If
    End Sub

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Report() As SMAP6.PartEditor.EditReport Implements SMAP6.PartEditor.I_EditControl.Report
        Get
            Return er
        End Get
        Set(ByVal Value As SMAP6.PartEditor.EditReport)
            er = Value
        End Set
    End Property

    Protected er As EditReport
    ''' <summary>
    ''' Only the mode is stored; the part type is ignored.
    ''' </summary>
    Sub SetMode(ByVal em As SMAP6.PartEditor.EDIT_MODE, ByVal pt As SMAP6.PartEditor.PART_TYPE) Implements SMAP6.PartEditor.I_EditControl.SetMode
        Me.em = em
    End Sub

    Sub SaveData() Implements SMAP6.PartEditor.I_EditControl.SaveData

    End Sub

    Public em As EDIT_MODE = EDIT_MODE.EDIT_SMAP_NOCHAR

    Sub UpdateView() Implements SMAP6.PartEditor.I_EditControl.UpdateView

    End Sub

    Public Function Validate(ByVal val As SMAP6.PartEditor.PART_TYPE, ByVal lm As Base.LogMan) As Boolean Implements SMAP6.PartEditor.I_EditControl.Validate
        Return True

    End Function

    Public ReadOnly Property WantSwitchReload() As Boolean Implements SMAP6.PartEditor.I_EditControl.WantSwitchReload
        Get
            Return False
        End Get
    End Property


    Private Sub OnChangeImage()
        Dim strImage As String = VisNavHelper.BrowseForVisNavImage(txtEndImage.Text, Me)
        If Len(strImage) Then
            txtEndImage.Text = strImage
            LoadImage()
        End If
    End Sub

    ''' <summary>
    ''' Validity and the user-node check use the end text passed in, while the existence test uses
    ''' the full code from VNC. An existing node is accepted only if the user confirms with OK.
    ''' </summary>
    Private Function CheckEnd(ByVal evc As String) As Boolean
        If Not VisNavHelper.IsValidVNC(evc) OrElse Not VisNavHelper.IsUserNode(evc) Then
            MsgBox(AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("peInvalidUserNode", "#<peInvalidUserNode>"), MsgBoxStyle.Exclamation, Base.LogMan.strApp)
            Return False
        End If
        If repVisNav.UserNodeExists(VNC) Then
            If MsgBox(AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("peUserNodeAlreadyExist", "#<peUserNodeAlreadyExist>"), MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, Base.LogMan.strApp) = MsgBoxResult.Ok Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Validation runs only when the code has changed. The old code is kept so it can be restored
    ''' if applying the image fails, which leaves the header as it was.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        With er.ss
            Dim strOldVNC As String = .SH.strVisNavCat
            If .SH.strVisNavCat <> VNC Then
                If Not CheckEnd(txtVisNavCatEnd.Text) Then Return
                .SH.strVisNavCat = VNC
            End If
            If VisNavHelper.ChangeImage(txtEndImage.Text, .SH.strVisNavCat, False) Then
                ' User nodes are saved, the dialog is hidden and only then is the header change
                ' raised, once the new code and image are in place.
                repVisNav.SaveAllUserNodes()
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Hide()
                er.OnHeaderChanged()
            Else
                .SH.strVisNavCat = strOldVNC
            End If
        End With
    End Sub


    ''' <summary>
    ''' Hide rather than Close keeps the form and its data alive, so SelectCat can show it again.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub frmCategory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SMAP6.Base.FormSet.GetFormLocation(Me, "PartEditor")
        ctrVisNav.Focus()
    End Sub

    Private Sub frmCategory_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        FormSet.SaveSet(Me, "PartEditor")
    End Sub

    Private Sub btnEndImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEndImage.Click
        OnChangeImage()
    End Sub

    ''' <summary>
    ''' Writing the parent box fires its TextChanged handler, which recomputes the end segment. OK
    ''' is enabled only while a node is selected.
    ''' </summary>
    Private Sub ctrVisNav_SelectedVisualNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctrVisNav.SelectedVisualNodeChanged
        txtVisNavCatParent.Text = ctrVisNav.SelectedNodeVNC
        btnOK.Enabled = Not ctrVisNav.SelectedVisualNode Is Nothing
    End Sub

    ''' <summary>
    ''' Under the current code's own parent the existing end segment is kept; under any other parent
    ''' a new user node end is proposed.
    ''' </summary>
    Private Sub txtVisNavCatParent_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVisNavCatParent.TextChanged
        If VisNavHelper.GetNodeParent(er.ss.SH.strVisNavCat) = txtVisNavCatParent.Text Then
            txtVisNavCatEnd.Text = VisNavHelper.GetNodeEnd(er.ss.SH.strVisNavCat)
        Else
            txtVisNavCatEnd.Text = VisNavHelper.NewEndUserNode(txtVisNavCatParent.Text)
        End If
    End Sub


    ''' <summary>
    ''' The old bitmap is disposed before replacement to release its resources; any error during
    ''' disposal is ignored.
    ''' </summary>
    Private Sub DisposeImage()
        If Not (pbxEndCat.Image Is Nothing) Then
            Try
                pbxEndCat.Image.Dispose()
                pbxEndCat.Image = Nothing
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub LoadImage()
        DisposeImage()
        ' A missing file falls back to the template image, so the picture box always gets a
        ' bitmap.
        If Base.FileServer.FileExists(txtEndImage.Text) Then
            pbxEndCat.Image = Base.FileServer.ReadBitmap(txtEndImage.Text)
        Else
            pbxEndCat.Image = Base.FileServer.ReadBitmap(VisNavHelper.ImageTemplatePath)
        End If
    End Sub

    ''' <summary>
    ''' The preview goes to a fixed file name in the temp directory and is overwritten each time.
    ''' Any failure returns the template path instead.
    ''' </summary>
    Protected Overridable Function GetExtractPreview() As String
        Try
            Dim bmp As System.Drawing.Bitmap = Base.Core.ExtractPreview(er.strFilePath, 0, 0)
            Dim strPath As String = Base.FileServer.BuildPath(Base.FileServer.GetTempDirectory(), "VisNavPreview.png")
            Base.FileServer.WriteBitmap(bmp, strPath, System.Drawing.Imaging.ImageFormat.Png)
            bmp.Dispose()
            Return strPath
        Catch ex As Exception
            Return VisNavHelper.ImageTemplatePath
        End Try
    End Function

    ''' <summary>
    ''' Double-clicking replaces any chosen image with a fresh preview of the report file.
    ''' </summary>
    Private Sub pbxEndCat_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbxEndCat.DoubleClick
        Try
            txtEndImage.Text = GetExtractPreview()
            LoadImage()
        Catch ex As Exception
            SharedLogBase.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Joins parent and end with a dot, e.g. parent "A.B" and end "C" give "A.B.C"; an empty parent
    ''' gives just "C", with no leading dot.
    ''' </summary>
    Public ReadOnly Property VNC() As String

        Get
            Dim strVNC As String = txtVisNavCatParent.Text
            If Len(strVNC) > 0 Then strVNC += "."
            strVNC += txtVisNavCatEnd.Text
            Return strVNC
        End Get
    End Property

End Class
