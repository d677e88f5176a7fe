' FormSet restores the form's settings when it is built and saves them when it closes. The caption
' is also kept in Title.
Imports System.ComponentModel
Imports SMAP6.Base

Namespace Document
Public Class frmSmartImp

    Public Title As String
    Public Sub New(ByVal pIcon As Icon, ByVal sCaption As String)
        MyBase.New()
        InitializeComponent()

        FormSet.GetSet(Me)

        Me.Icon = pIcon
        Me.Text = sCaption
        Me.Title = sCaption

    End Sub

    Private Sub frmSmartImp_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        FormSet.SaveSet(Me)
    End Sub

End Class
End Namespace
