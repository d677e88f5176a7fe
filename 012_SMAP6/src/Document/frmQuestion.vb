' Dialog that shows a file path in a text box and repeats it as a tooltip. The second constructor
' also sets the icon and caption.
Namespace Document
Public Class frmQuestion

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal pIcon As Icon, ByVal sCaption As String)
        Me.New()
        Me.Icon = pIcon
        Me.Text = sCaption
    End Sub



    Public Sub _SetValues(ByVal file As String)
        Me.txtFile.Text = file
        Me.ToolTip1.SetToolTip(Me.txtFile, file)
    End Sub

End Class
End Namespace
