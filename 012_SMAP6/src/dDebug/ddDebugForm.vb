Imports SMAP6
Namespace Global.dDebug
''' <summary>
''' We need this form so we don't get a recursive call-stack on each NEW, Dispose, and Finalize.
''' </summary>
Friend Class ddDebugForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'Populate initial rows.
        Me.flex.Rows.Count = 1
        ' One row per ClassType name after the header row, so a class's row index is its enum
        ' value plus one.
        Dim sNames() As String = [Enum].GetNames(GetType(ClassType))
        For i As Integer = 0 To sNames.Length - 1
            Dim r As C1.Win.C1FlexGrid.Row = Me.flex.Rows.Add
            r.Item(0) = sNames(i)
            r.Item(1) = 0
            r.Item(2) = 0
        Next
    End Sub

End Class
End Namespace
