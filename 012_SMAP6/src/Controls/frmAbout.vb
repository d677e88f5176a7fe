Imports AlleVia.Common
Imports SMAP6.Base
Imports SMAP6.Base.Licensing

Namespace Controls
    ''' <summary>About box: the product, its version and the catalogue licences the licence server offers.</summary>
    Partial Public Class frmAbout
        ''' <param name="title">Caption; empty gives "About" and the product.</param>
        ''' <param name="product">Product name.</param>
        ''' <param name="version">Version text; empty gives the version of the calling program.</param>
        ''' <param name="lic">Licence client whose catalogue licences are listed; Nothing lists none.</param>
        Public Sub New(ByVal icon As Icon, ByVal title As String, ByVal product As String, ByVal version As String, ByVal lic As LicenseClient)
            InitializeComponent()
            If icon IsNot Nothing Then
                Me.Icon = icon
                pcbIcon.Image = icon.ToBitmap
            End If
            If String.IsNullOrEmpty(version) Then version = Reflection.Assembly.GetCallingAssembly.GetName.Version.ToString
            Text = If(String.IsNullOrEmpty(title), Singleton(Of LRS).Instance("strAbout", "About") & " " & product, title)
            lblProduct.Text = product
            lblVersion.Text = Singleton(Of LRS).Instance("strVersion", "Version") & " " & version
            If lic IsNot Nothing Then
                Try
                    txtLicenses.Lines = lic.CatLicInfo(False)
                Catch ex As Exception
                    txtLicenses.Text = ex.Message
                End Try
            End If
        End Sub
    End Class
End Namespace
