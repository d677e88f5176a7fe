' Sends log messages to a frmGenProgress window: each Log call replaces that window's tooltip with
' the message.
Imports SMAP6.Base

Namespace Document
Public Class GenLogMan
    Inherits SMAP6.Base.LogMan
    Protected m_fgen As frmGenProgress

    Public Sub New(ByVal fgen As frmGenProgress)
        m_fgen = fgen
    End Sub

    Public Overrides Function Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LOG_MODE = 15, Optional ByVal txtLong As String = Nothing) As MsgBoxResult

        ' Style, filter and long text are ignored, and no result is set.
        Me.m_fgen.strToolTip() = txt
    End Function

End Class
End Namespace
