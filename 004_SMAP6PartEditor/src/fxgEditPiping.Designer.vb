Partial Class fxgEditPiping
	Inherits fxgEditBC
	Private components As System.ComponentModel.IContainer
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not Me.components Is Nothing Then
				Me.components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
	End Sub
End Class
