Imports AlleVia.Common

Namespace Controls
    ''' <summary>Dialog around DbSelect: OK leaves the choice pending in DbSelect1 for the caller.</summary>
    Partial Public Class frmDB
        Public Sub New()
            InitializeComponent()
            Text = Singleton(Of LRS).Instance("strDatabase", "Database")
            btnCancel.Text = Singleton(Of LRS).Instance("btnCancel", "Cancel")
        End Sub
    End Class
End Namespace
