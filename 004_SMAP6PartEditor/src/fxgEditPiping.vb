' Shows the piping data from er in a flex grid editor, giving the PIPING style to unstyled data
' rows and re-running the resize handler after each view update. The editor's item collection,
' item loading and item cloning all go to er's piping members or to PipingItem.
Imports System.Windows.Forms
Imports SMAP6.Base
Imports AlleVia.Common.Streams
Public Class fxgEditPiping
	Public Overrides Sub LoadData()
		Me.DataSource = er.data.Piping
		Me.SetGrid()
	End Sub
	Public Overrides Sub UpdateView()
		If Not Me.DataSource Is Nothing Then
			For Each r As C1.Win.C1FlexGrid.Row In Me.Rows
				If r.Index >= Rows.Fixed Then
					' Header rows are skipped, and rows that already have a style keep it.
					If r.Style Is Nothing Then r.Style = Me.Styles("PIPING")
				End If
			Next
		End If
		fxgEdit_Resize(Nothing, Nothing)
	End Sub
	Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub
	Protected Overrides ReadOnly Property colItems() As Microsoft.VisualBasic.Collection
		Get
			Return er.colPipingItems
		End Get
	End Property

	Protected Overrides Sub LoadItem(ByVal pi As AlleVia.Common.Streams.PropItem)
		er.LoadPipingItem(pi)
	End Sub

	Protected Overrides Function CloneItem(ByVal pi As AlleVia.Common.Streams.PropItem) As AlleVia.Common.Streams.PropItem
		' Any item that is not a PipingItem makes this cast throw.
		Dim p As PipingStream.PipingItem = pi
		Return p.Clone
	End Function
	Public Overrides Function Validate(ByVal val As PART_TYPE, ByVal lm As LogMan) As Boolean
		Return True
	End Function
End Class
