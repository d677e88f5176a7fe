Imports AlleVia.Common
Imports AlleVia.Common.Streams

Namespace Base
    ''' <summary>A document as its file and record know it.</summary>
    Public Interface I_Document
        ReadOnly Property Properties As I_PropMan
        Property Extension() As String
        Property FileName() As String
        Property FileNameWE() As String
        Property FilePath() As String
        Property GUIDDoc() As String
        Property GUIDVer As GUIDVer
        Property ID() As Integer
        Property ID_Cat() As Integer
        Property Revision() As SmapVersion
        Property StatusID() As STATUS
        Property Version() As SmapVersion
    End Interface

    ''' <summary>
    ''' Val is indexed by DOCATTRIB, so one property reads and writes every attribute of a displayed
    ''' document.
    ''' </summary>
    Public Interface I_DocDisplay
        Property Val(attrib As DOCATTRIB) As Object
        Property GUIDVer As GUIDVer
        Function DisplayPath() As String
    End Interface

    ''' <summary>
    ''' Documents are reached either by integer ID or by file path; Item, Delete and Contains each
    ''' come in both forms.
    ''' </summary>
    Public Interface I_DocArray
        Inherits IEnumerable
        Sub Add(ByVal value As I_Document)
        Sub Clear()
        Function getNew() As I_Document
        ReadOnly Property Item(ByVal id As Integer) As I_Document
        ReadOnly Property Item(ByVal Filepath As String) As I_Document
        Sub Delete(ByVal id As Integer)
        Sub Delete(ByVal Filepath As String)
        Function Contains(ByVal ID As Integer) As Boolean
        Function Contains(ByVal FilePath As String) As Boolean
        ReadOnly Property Count() As Integer
    End Interface

    ''' <summary>
    ''' A read-only view with the same two Item lookups as I_DocArray and none of its members that
    ''' change the array.
    ''' </summary>
    Public Interface I_DocEnumerable
        Inherits IEnumerable
        ReadOnly Property Item(ByVal id As Integer) As I_Document
        ReadOnly Property Item(ByVal Filepath As String) As I_Document
    End Interface

    ''' <summary>A document that has a record in the database.</summary>
    Public Interface I_SMAPDocument
        ''' <summary>
        ''' The event carries the ID the document had before, which lets handlers that hold
        ''' documents by ID find the old entry.
        ''' </summary>
        Event ID_Changed(ByVal oldID As Integer)
        Property ID As Integer
        Property Lang As Language
        Property PriorityID As Integer
        ReadOnly Property PartName As String
        Function IsInDB() As Boolean
        Sub DB_Read(ByVal ID_Doc As Integer)
        Sub DB_Read()
        Sub Synchronize()
        Function DB_Delete() As Boolean
        ''' <summary>
        ''' Each link and reference reader comes in two forms, with and without an I_SMAPDocArray,
        ''' and bForceRead defaults to False. The Main readers return an Integer and the All readers
        ''' a Boolean.
        ''' </summary>
        Function DB_ReadMainLinks(Optional bForceRead As Boolean = False) As Integer
        Function DB_ReadMainLinks(DA As I_SMAPDocArray, Optional bForceRead As Boolean = False) As Integer
        Function DB_ReadAllLinks(Optional bForceRead As Boolean = False) As Boolean
        Function DB_ReadAllLinks(DA As I_SMAPDocArray, Optional bForceRead As Boolean = False) As Boolean
        Function DB_ReadMainReferences(Optional bForceRead As Boolean = False) As Integer
        Function DB_ReadMainReferences(DA As I_SMAPDocArray, Optional bForceRead As Boolean = False) As Integer
        Function DB_ReadAllReferences(Optional bForceRead As Boolean = False) As Boolean
        Function DB_ReadAllReferences(DA As I_SMAPDocArray, Optional bForceRead As Boolean = False) As Boolean
        Sub DB_UpdateMainLinks()
        Sub DB_UpdateAllLinks()
    End Interface

    ''' <summary>
    ''' Inheriting I_Reportable lets a document array serve as the DataSource of an I_Report.
    ''' </summary>
    Public Interface I_SMAPDocArray
        Inherits I_DocArray, I_Reportable
        ''' <summary>
        ''' getNew is declared again here, so an implementing class supplies it for I_DocArray as
        ''' well, either with one method that implements both or with two methods.
        ''' </summary>
        Function getNew() As I_Document
        Function getNew(ByVal id_cat As Integer) As I_SMAPDocument
        Function GetISmapDoc(ByVal ID As Integer) As I_SMAPDocument
        Function GetISmapDoc(ByVal Filepath As String) As I_SMAPDocument
        Sub Synchronize()
        ''' <summary>
        ''' ABORT is ByRef, so the implementation can read a value the caller changes and set one
        ''' the caller reads afterwards.
        ''' </summary>
        Sub Synchronize(ByRef ABORT As Boolean)
        Sub EventRememberStart()
        Sub EventRememberEnd()
    End Interface

    ''' <summary>
    ''' Items are reached by Integer index through the default Item property, and Count is a method
    ''' here rather than a property as in I_DocArray.
    ''' </summary>
    Public Interface I_LinkArray
        Sub Add(ByVal value As I_Document)
        Function getNew() As I_Document
        Default Property Item(ByVal index As Integer) As I_Document
        Function Count() As Integer
        Sub Clear()
    End Interface

    Public Interface I_SmapLinkArray
        Inherits I_LinkArray
        ''' <summary>
        ''' Reads the entry at an index as I_SMAPDocument, which I_LinkArray's Item does not give.
        ''' </summary>
        Function GetISmapDoc(ByVal index As Integer) As I_SMAPDocument
    End Interface

    Public Interface I_LinkHolder
        ReadOnly Property Links() As I_LinkArray
        ReadOnly Property InterPLinks() As I_LinkArray
    End Interface

    Public Interface I_ReferenceHolder
        ''' <summary>
        ''' References use I_SmapLinkArray, unlike the I_LinkArray links of I_LinkHolder, so each
        ''' reference can be read as an I_SMAPDocument.
        ''' </summary>
        ReadOnly Property References As I_SmapLinkArray
        ReadOnly Property InterPReferences As I_SmapLinkArray
        Property ID As Integer
    End Interface

    ''' <summary>A property definition.</summary>
    Public Interface I_Property
        Inherits I_PropertyLang
        ''' <summary>
        ''' I_Property also carries the members of I_PropertyLang and I_MultiLang through
        ''' inheritance.
        ''' </summary>
        Function getNew() As I_Property
        Property GUIDProp As String
        Property ID As Integer
        Property Name As String
        Property SmapType As PROP_CLASS
        Property UnitClass As UNIT_CLASS
    End Interface

    Public Interface I_PropertyLang
        Inherits I_MultiLang
        Function HasLang(ByVal id_lang As Language) As Boolean
        Sub AddLangName(ByVal cName As String, ByVal id_lang As Language)
        Function GetLangName(ByVal id_lang As Language) As String
    End Interface

    Public Interface I_MultiLang
        Property Lang As Language
    End Interface

    ''' <summary>A characteristic of a category.</summary>
    Public Interface I_SMAPProperty
        Inherits I_Property
        ''' <summary>
        ''' getNew is redeclared with the narrower type, so an implementer supplies both this member
        ''' and I_Property.getNew.
        ''' </summary>
        Function getNew() As I_SMAPProperty
        Property Unit As UNIT
        Property CustomUnit As String
        Property Variable As String
        Property id_cat As Integer
        Property Flags As PROP_FLAG
        Property Label As String
    End Interface

    Public Interface I_SMAPPropArray
        ''' <summary>
        ''' Every entry is addressed by the pair of category ID and property ID, for lookup and
        ''' delete alike.
        ''' </summary>
        Default ReadOnly Property Item(ByVal ID_cat As Integer, ByVal ID_prop As Integer) As I_SMAPProperty
        Function getNew() As I_SMAPProperty
        Sub Add(ByVal value As I_SMAPProperty)
        Sub Delete(ByVal ID_cat As Integer, ByVal ID_prop As Integer)
        Sub Clear()
    End Interface

    ''' <summary>A property value of a document.</summary>
    Public Interface I_Value
        Function getNew() As I_Value
        Property ID_Doc As Integer
        Property ID_Prop As Integer
        Property NumVal As Double
        Property NumVal(ByVal index As Integer) As Double
        Property ValFormat As VAL_FORMAT
        Property StrVal As String
        Property [Default] As Boolean
    End Interface

    Public Interface I_ValArray
        ''' <summary>
        ''' Lookups, tests and deletes all take a property ID, so entries are addressed by property
        ''' rather than position. Keys and Values expose both sides as untyped collections.
        ''' </summary>
        Default ReadOnly Property Item(id_prop As Integer) As I_Value
        ReadOnly Property Keys As ICollection
        ReadOnly Property Values As ICollection
        Sub Add(value As I_Value)
        Function Contains(id_prop As Integer) As Boolean
        Sub Delete(id_prop As Integer)
        Function getNew() As I_Value
        ''' <summary>
        ''' Declaring ToString here makes it part of the contract, so an implementer must mark its
        ''' ToString as implementing this member.
        ''' </summary>
        Function ToString() As String
        Sub Clear()
    End Interface

    ''' <summary>The property values of one document, read from and written to its file.</summary>
    Public Interface I_PropMan
        Sub Add(ByVal val As I_Value)
        ''' <summary>
        ''' Besides a ready I_Value, a value can be built from its parts. One overload takes a
        ''' single number with its VAL_FORMAT; the other takes two numbers and no format.
        ''' </summary>
        Sub Add(ByVal id_doc As Integer, ByVal id_prop As Integer, ByVal numval As Double, ByVal strval As String, ByVal valfor As VAL_FORMAT)
        Sub Add(ByVal id_doc As Integer, ByVal id_prop As Integer, ByVal minVal As Double, ByVal maxVal As Double, ByVal strval As String)
        Function GetValue(id_prop As Integer) As I_Value
        Property Format() As String
        Sub ReadFile(ByVal strPath As String)
        ''' <summary>
        ''' bOverWrite defaults to False.
        ''' </summary>
        Sub WriteFile(ByVal strPath As String, Optional ByVal bOverWrite As Boolean = False)
        Function IsClassSupported(pc As PROP_CLASS) As Boolean
        Function ToDataset() As DataSet
    End Interface

    Public Interface I_Category
        Function HasLang(id_lang As Language) As Boolean
        ReadOnly Property Defaults As ValueList
        Function DisplayVersion() As String
        Property Version As Integer
        Property Branch As String
        Property Catalog As Integer
        Property GUIDCat As String
        Property ID As Integer
        Property Norma As Integer
        Property Specification As String
        ReadOnly Property CSData As CSSet
        Property GUIDVer As GUIDVer
        Property Navigation As String
    End Interface

#Region "reports"
    ''' <summary>Something a report can show: it fills a table and tells when its data changed.</summary>
    Public Interface I_Reportable
        Event DataChange()
        ''' <summary>
        ''' T is ByRef, so the implementation may fill the caller's table or hand back another one.
        ''' The filters, FilterChanged, units, RemoveC and SortCOl are passed through as given.
        ''' </summary>
        Sub Fill(ByRef T As DataTable, ByVal Pfilter As PropertyIDList, ByVal Dfilter As DocAttribList, ByVal FilterChanged As Boolean, ByVal units As Boolean, ByVal RemoveC As Boolean, ByVal SortCOl As Integer)
    End Interface

    Public Interface I_ReportableUpdate
        Inherits I_Reportable
        ''' <summary>
        ''' Adds Upload, which takes a DataTable, next to I_Reportable's Fill; I_DynamicReport
        ''' requires this type as its source.
        ''' </summary>
        Sub Upload(DT As DataTable)
    End Interface

    Public Interface I_Report
        Event BeginLoadData()
        Event EndLoadData()
        Event ReportDataChanged(ByVal Sender As Object)
        ReadOnly Property DAfilter() As DocAttribList
        ReadOnly Property Pfilter() As PropertyIDList
        Property DataSource() As I_Reportable
        Sub Rebind()
    End Interface

    Public Interface I_DynamicReport
        Property Datasource() As I_ReportableUpdate
        Sub UpdateSource()
    End Interface

    Public Interface I_Filtrable
        Property Filter() As DBFilter
        Sub DB_LoadWithFilter()
    End Interface

    Public Interface I_Pager
        ''' <summary>
        ''' The enum is nested in the interface. PagerType holds one of its two values, matching the
        ''' two sort keys SortBYDOC and SortByID_Prop.
        ''' </summary>
        Enum PagerSortType
            ByDocAttrib = 0
            ByProperty = 1
        End Enum
        Event OnFirstPage()
        Event OnLastPage()
        Event PageChanged()
        Property PagerType() As PagerSortType
        ''' <summary>
        ''' The pager's documents are exposed as an I_SMAPDocArray, so they carry the database and
        ''' report members of that interface.
        ''' </summary>
        ReadOnly Property Data() As I_SMAPDocArray
        Property Count() As Integer
        Property DocPerPage() As Integer
        Sub FirstPage()
        Sub LastPage()
        Sub NextPage()
        Sub PrevPage()
        Property Page() As Integer
        Sub LoadAllPages()
        Property SortOrderASC() As Boolean
        Property SortBYDOC() As DOCATTRIB
        Property SortByID_Prop() As PagerSortIDInfo
        Sub clear()
        Property StartPage() As Integer
    End Interface

    Public Interface I_SupportUpdate
        Sub BeginUpdate()
        Sub EndUpdate()
    End Interface
#End Region
End Namespace
