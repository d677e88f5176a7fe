' Counts object creations, disposals and finalizations for each ClassType in a shared grid,
' showing the form on first use.
Imports SMAP6
Namespace Global.dDebug
Public Class DebugDisplay
    Private Shared bInit As Boolean = False
    Private Shared F As New ddDebugForm

    Public Sub New()
        'use shared methods only
    End Sub

    Public Shared Sub InitForm()
        F.Show()
        bInit = True
    End Sub

    Public Shared Sub dd_NEW(ByVal typ As ClassType)
        If Not bInit Then InitForm()
        ' The row is the enum value plus one because row 0 is the header; column 1 counts NEW and
        ' column 2 counts Dispose.
        F.flex.Item(typ + 1, 1) = CInt(F.flex.Item(typ + 1, 1)) + 1
        F.Refresh()
    End Sub

    Public Shared Sub dd_Dispose(ByVal typ As ClassType)
        If Not bInit Then InitForm()
        F.flex.Item(typ + 1, 2) = CInt(F.flex.Item(typ + 1, 2)) + 1
        F.Refresh()
    End Sub

    Public Shared Sub dd_Finalize(ByVal typ As ClassType)
        If Not bInit Then InitForm()
        ' Finalize takes one off both counts.
        F.flex.Item(typ + 1, 1) = CInt(F.flex.Item(typ + 1, 1)) - 1
        F.flex.Item(typ + 1, 2) = CInt(F.flex.Item(typ + 1, 2)) - 1
        F.Refresh()
    End Sub
End Class
End Namespace
