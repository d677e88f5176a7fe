Imports AlleVia.Common.Streams
Imports ProductId = AlleVia.Licensing.ProductId

Namespace Base.Licensing
    ''' <summary>The licensed products of the suite; the ML_* and CATIA_PLT ones license a catalogue.</summary>
    Public Enum LIC_PRODUCTS
        PF = 0
        STANDARD = 1
        PROFESSIONAL = 2
        SMAP_Update_Doc = 3
        BC = 4
        ML_FASTENERS = 10
        ML_BEARINGS = 11
        ML_PINS = 12
        ML_PROFILES = 13
        CATIA_PLT = 19
    End Enum

    ''' <summary>
    ''' The suite's licences, taken from the licence server through AlleVia.Licensing's client,
    ''' and the SMAP folder the installation keeps with them (machine key, value SMAPFolder).
    ''' </summary>
    Public Class LicenseClient
        Private Shared ReadOnly PRODUCT_VERSION As New Version(6, 0)
        Private Shared ReadOnly CATALOG_PRODUCTS As LIC_PRODUCTS() = {LIC_PRODUCTS.ML_FASTENERS, LIC_PRODUCTS.ML_BEARINGS, LIC_PRODUCTS.ML_PINS, LIC_PRODUCTS.ML_PROFILES, LIC_PRODUCTS.CATIA_PLT}
        Private ReadOnly m_Taken As New List(Of LIC_PRODUCTS)
        Private m_SMAPFolder As String

        Private Shared ReadOnly Property Client As AlleVia.Licensing.Client
            Get
                Return AlleVia.Licensing.LicenseClient.Instance
            End Get
        End Property

        Private Shared Function ToProductId(ByVal lp As LIC_PRODUCTS) As ProductId
            Return New ProductId("SMAP6." & lp.ToString, PRODUCT_VERSION)
        End Function

        ''' <summary>
        ''' Takes a licence of the products: of any one of them with bAnyOf, else of all (taken
        ''' ones are given back when one is refused).
        ''' </summary>
        Public Function GetLicense(ByVal products As LIC_PRODUCTS(), ByVal bAnyOf As Boolean) As Boolean
            Dim got As New List(Of LIC_PRODUCTS)
            For Each lp As LIC_PRODUCTS In products
                If m_Taken.Contains(lp) OrElse Client.GetLicense(ToProductId(lp)) Then
                    If Not m_Taken.Contains(lp) Then got.Add(lp) : m_Taken.Add(lp)
                    If bAnyOf Then Return True
                ElseIf Not bAnyOf Then
                    For Each g As LIC_PRODUCTS In got
                        Client.ReleaseLicense(ToProductId(g))
                        m_Taken.Remove(g)
                    Next
                    Return False
                End If
            Next
            Return Not bAnyOf AndAlso products.Length > 0
        End Function

        Public Function GetLicense(ByVal product As LIC_PRODUCTS, ByVal bAnyOf As Boolean) As Boolean
            Return GetLicense(New LIC_PRODUCTS() {product}, bAnyOf)
        End Function

        ''' <summary>Gives back every licence this client took.</summary>
        Public Sub ReleaseLicense()
            For Each lp As LIC_PRODUCTS In m_Taken
                Client.ReleaseLicense(ToProductId(lp))
            Next
            m_Taken.Clear()
        End Sub

        ''' <summary>
        ''' One line per catalogue licence the server offers; without bOnlyOffered also the catalogues
        ''' it does not offer, each marked.
        ''' </summary>
        Public Function CatLicInfo(ByVal bOnlyOffered As Boolean) As String()
            Dim l As New List(Of String)
            For Each lp As LIC_PRODUCTS In CATALOG_PRODUCTS
                Dim offered As Boolean = Client.IsLicenseOffered(ToProductId(lp))
                If offered Then
                    l.Add(lp.ToString)
                ElseIf Not bOnlyOffered Then
                    l.Add(lp.ToString & ": " & AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("strLicNotOffered", "not licensed"))
                End If
            Next
            Return l.ToArray
        End Function

        Public Shared Function TranslateCatalogID2Product(ByVal catalog As Integer) As LIC_PRODUCTS
            Select Case CType(catalog, CATALOG_ID)
                Case CATALOG_ID.FASTENERS : Return LIC_PRODUCTS.ML_FASTENERS
                Case CATALOG_ID.BEARINGS : Return LIC_PRODUCTS.ML_BEARINGS
                Case CATALOG_ID.PINS : Return LIC_PRODUCTS.ML_PINS
                Case CATALOG_ID.PROFILES : Return LIC_PRODUCTS.ML_PROFILES
                Case CATALOG_ID.PLANT : Return LIC_PRODUCTS.CATIA_PLT
                Case Else : Return LIC_PRODUCTS.PF
            End Select
        End Function

        ''' <summary>The SMAP folder: the one set here, else the one the installation saved.</summary>
        Public Property SMAPFolder As String
            Get
                If String.IsNullOrEmpty(m_SMAPFolder) Then m_SMAPFolder = CStr(RegServer.GetMachineTopSetting("SMAPFolder", String.Empty))
                Return m_SMAPFolder
            End Get
            Set(value As String)
                m_SMAPFolder = value
            End Set
        End Property

        Public Sub SaveSMAPFolder()
            RegServer.SaveMachineTopSetting("SMAPFolder", SMAPFolder)
        End Sub
    End Class
End Namespace
