Imports AlleVia.Common
Imports SMAP6.Base

''' <summary>A document record as the database layer sees it (I_DocDisplay).</summary>
Friend Class TestDoc
    Implements I_DocDisplay
    ''' <summary>
    ''' Values are keyed by attribute; reading an attribute that was never set gives Nothing through
    ''' TryGetValue.
    ''' </summary>
    Private ReadOnly m_Vals As New Dictionary(Of DOCATTRIB, Object)
    ''' <summary>
    ''' -1 until a test sets it; the document test sets 2 and expects it back from the database.
    ''' </summary>
    Public Property VariantID As Integer = -1

    ''' <summary>
    ''' ID_Doc starts at -1, so WriteDoc creates a new record and fills in its id; id_cat defaults
    ''' to -1 for a document without a category.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal guid As String, ByVal version As Integer, ByVal partname As String, Optional ByVal id_cat As Integer = -1)
        Val(DOCATTRIB.ID_Doc) = -1
        Val(DOCATTRIB.ID_KATEG) = id_cat
        Val(DOCATTRIB.FILEPATH) = path
        Val(DOCATTRIB.SourceFilepath) = "#"
        Val(DOCATTRIB.DOCC_PARTNAME) = partname
        Val(DOCATTRIB.DOCC_STATUS) = CInt(STATUS.GENERATED)
        GUIDVer = New GUIDVer(guid, version)
    End Sub

    Public Property Val(ByVal attrib As DOCATTRIB) As Object Implements I_DocDisplay.Val
        Get
            Dim v As Object = Nothing
            m_Vals.TryGetValue(attrib, v)
            Return v
        End Get
        Set(ByVal value As Object)
            m_Vals(attrib) = value
        End Set
    End Property

    Public Property GUIDVer As GUIDVer Implements I_DocDisplay.GUIDVer
        Get
            ' GUIDVer isn't stored as an object: each read builds a new one from the GUID and VERS
            ' values, and CInt of Nothing gives 0 for a document whose version was never set.
            Return New GUIDVer(CStr(Val(DOCATTRIB.GUID)), CInt(Val(DOCATTRIB.VERS)))
        End Get
        Set(ByVal value As GUIDVer)
            ' The setter splits the value into those two attributes, so Val and GUIDVer always
            ' agree.
            Val(DOCATTRIB.GUID) = value.GUID
            Val(DOCATTRIB.VERS) = value.Version.ToInteger
        End Set
    End Property

    Public Function DisplayPath() As String Implements I_DocDisplay.DisplayPath
        Return CStr(Val(DOCATTRIB.FILEPATH))
    End Function
End Class

''' <summary>A category record (I_Category).</summary>
Friend Class TestCat
    Implements I_Category
    Public Property Branch As String Implements I_Category.Branch
    Public Property Catalog As Integer Implements I_Category.Catalog
    Public Property GUIDCat As String Implements I_Category.GUIDCat
    ''' <summary>
    ''' -1 until WriteCat stores the category and assigns its id, which the category test then looks
    ''' up.
    ''' </summary>
    Public Property ID As Integer = -1 Implements I_Category.ID
    Public Property Norma As Integer Implements I_Category.Norma
    Public Property Specification As String Implements I_Category.Specification
    Public Property Version As Integer Implements I_Category.Version
    Public Property GUIDVer As GUIDVer Implements I_Category.GUIDVer
    Public Property Navigation As String Implements I_Category.Navigation
    Public ReadOnly Property Defaults As New ValueList Implements I_Category.Defaults
    Public ReadOnly Property CSData As New CSSet Implements I_Category.CSData

    ''' <summary>
    ''' Reports no language for any id_lang.
    ''' </summary>
    Public Function HasLang(ByVal id_lang As Language) As Boolean Implements I_Category.HasLang
        Return False
    End Function

    Public Function DisplayVersion() As String Implements I_Category.DisplayVersion
        Return Version.ToString
    End Function
End Class
