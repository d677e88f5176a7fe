Imports SMAP6.Base
Imports AlleVia.Common

Namespace Document
    ' The fields and small members the classes of this folder use and their files do not hold.
    Partial Public Class Document
        Protected m_Props As PropMan
        Protected m_DuringUpdate As Boolean = False
    End Class

    Partial Public Class FileDocument
        Protected m_NCF As Boolean = False
        Protected m_NCFdisplayPath As String = ""
        ''' <summary>Links read from the file (see Links).</summary>
        Protected m_Links As I_LinkArray
        Protected m_InterPLinks As I_LinkArray
        Protected m_LinksLoadedAll As Boolean = False
        Protected m_LinksLoadedMain As Boolean = False
        ''' <summary>Set while a generated variant is registered.</summary>
        Protected m_AfterGener As Boolean = False
    End Class

    Partial Public Class DBDocument
        Friend m_LangStr As Dictionary(Of String, String)
        Protected m_References As I_SmapLinkArray
        Protected m_IntRef As I_SmapLinkArray
        Protected m_RefLoaded As Boolean = False

        ''' <summary>The variant index in its mother file; the part editor's name for VariantID.</summary>
        Public Property iVariant As Integer
            Get
                Return VariantID
            End Get
            Set(value As Integer)
                VariantID = value
            End Set
        End Property
    End Class

    Partial Public Class StdDocument
        Protected Shared m_genf As frmGenProgress
    End Class

    Partial Public Class PropMan
        Friend vd As ValsDict
    End Class

    Partial Public Class DBDocArray
        Protected SmapProps As CatPropLT
        Protected m_FLoaded As Boolean = False
    End Class

    Partial Public Class Category
        Protected m_Branch As String = ""
        Protected m_Catalog As Integer
        Protected m_DXFcode As String = "#"
        Protected m_GuidCat As String = AlleVia.Common.Streams.Guids.EMPTY_GUID
        Protected m_Id As Integer = -1
        Protected m_Navigation As String = "#"
        Protected m_Norma As Integer
        Protected m_Spec As String = ""
        Protected m_Version As Integer
        Protected m_LangStr As Dictionary(Of String, String)
        Protected m_lang As Language = Core.DbLanguage
        ''' <summary>The language the category and part names are read in from a stream.</summary>
        Protected DefLang As Language = Core.DbLanguage

        ''' <summary>Without a version check a registration is never cancelled: the record is written.</summary>
        Private Function NoCheckVer(ByRef sender As DBDocument) As Boolean
            Return False
        End Function
    End Class

    Public Class NoSmapStreamException
        Inherits MultiLangException
        Public Sub New(ByVal path As String, ByVal details As String)
            MyBase.New(path & " : " & details)
        End Sub
    End Class

    Public Class BadStreamPropertiesException
        Inherits MultiLangException
        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace

Namespace Document
    Partial Public Class FileDisplayArray
        Private Function GetDocEnumerator() As IEnumerator Implements I_DocArray.GetEnumerator
            Return MyBase.GetEnumerator()
        End Function
    End Class
End Namespace

Namespace Document
    Partial Public Class BookmarkArray
        Public Const DOC_SRC_NAME As String = "document.bmk"
    End Class
End Namespace
