Imports AlleVia.Common
Imports AlleVia.Common.Streams

Namespace Base
    ''' <summary>Document status. The names of older versions stand beside the current ones.</summary>
    Public Enum STATUS
        NOT_GENERATED = 0 'a variant whose file is not made yet (Category registers multi-part variants so)
        GENERATED = 1
        docstat_missing = 2
        docstat_edit = 3
        InWork = 4 'reviews 4 to 59 are numbered from here (Settings.ReviewAliases)
        ''' <summary>
        ''' Unknown lies just past the review range 4 to 59, so a review number never reaches it.
        ''' </summary>
        Unknown = 60
        Obsolete = 100
        New_document = 101
        ADDED_TO_LIBRARY = 102
        NotExists = 255
        'names of other versions; StatusResolver names the distinct values above in this order
        Status_unknown = Unknown
        ''' <summary>
        ''' These names share values with the members above. For a value with several names,
        ''' Enum.ToString may return any of them, so compare values rather than names.
        ''' </summary>
        Doc_unkwown = Unknown
        docstat_generated = GENERATED
        Approved = GENERATED
        Reviewed = InWork
        Implicitly_under_change = docstat_edit
        SD_NEW = New_document
        ADDED_TO_CATALOG = ADDED_TO_LIBRARY
        MANAGED = ADDED_TO_LIBRARY
        NOT_MANAGED = New_document
    End Enum

    ''' <summary>The attributes of a document row (not its properties).</summary>
    Public Enum DOCATTRIB
        ''' <summary>
        ''' The numbering skips 10; keep the numbers as they are, since they are plain integers.
        ''' </summary>
        FILEPATH = 0
        DOCC_PARTNAME = 1
        ID_Doc = 2
        SourceFilepath = 3
        DOCC_REVISION = 4
        VERS = 5
        DOCC_STATUS = 6
        DOCC_PRIORITY = 7
        ID_KATEG = 8
        GUID = 9
        DOCPATH = 11
        DOCC_FORMAT = 12
        LinkFN = 13
        ''' <summary>
        ''' Aliases: DOCC_FILEPATH equals FILEPATH (0) and DOCC_VER equals VERS (5).
        ''' </summary>
        DOCC_FILEPATH = FILEPATH
        DOCC_VER = VERS
    End Enum

    ''' <summary>Properties computed from the file; their ids follow Core.PropVirtualStart.</summary>
    Public Enum VIRTUAL_ID
        filename = 1
        fileext = 2
        file_created = 3
        file_modified = 4
        file_accessed = 5
        DT_REVISION = 6
        ''' <summary>
        ''' Aliases of filename, file_created and file_modified; DT_REVISION (6) has no second name.
        ''' </summary>
        DOCUMENT_FILENAME = filename
        DT_CREATION = file_created
        DT_MODIFY = file_modified
    End Enum

    ''' <summary>Standard property ids (Core.PropCadStart: file properties, then CAD properties).</summary>
    Public Enum ePropID
        ''' <summary>
        ''' Numbered 1 to 24 with no gaps.
        ''' </summary>
        Author = 1
        Comments = 2
        Keywords = 3
        Subject = 4
        Name = 5
        Category = 6
        Company = 7
        Manager = 8
        Material = 9
        Document_Number = 10
        Revision_Number = 11
        Project_ID = 12
        Stock_Number = 13
        Description = 14
        Designer = 15
        Engineer = 16
        Auth_ID = 17
        Cost_Center = 18
        Estimated_Cost = 19
        Vendor = 20
        Web = 21
        User_def1 = 22
        User_def2 = 23
        User_def3 = 24
    End Enum

    ''' <summary>
    ''' EMPTY equals NONE and GUID_DB equals DB. The member GUID_AUTHORITY.GUID_DB is not the enum
    ''' GUID_DB declared below.
    ''' </summary>
    Public Enum GUID_AUTHORITY
        NONE = 0
        MY = 1
        DB = 2
        DBFILE = 3
        SMAP_DOC = 4
        SMAP_DB = 5
        EMPTY = NONE
        GUID_DB = DB
    End Enum

    Public Enum GUID_DB
        MsSQL = 0
        Oracle = 1
    End Enum

    Public Enum FILE_SYSTEM
        FILESYSTEM = 0
        SERVER = 1
        DATABASE = 2
        URL = 3
    End Enum

    Public Enum SMAPTYPES
        Str = 0
        OpStr = 1
        Integer0 = 2
        TSpan = 3
    End Enum

    ''' <summary>
    ''' The values are taken from PROP_CLASS, so casting between the two enums keeps the meaning.
    ''' SMAPInternal maps to SMAPVAR and SmapHidden maps to SMAPINT.
    ''' </summary>
    Public Enum SmapPropTypes
        SMAPAttribute = PROP_CLASS.SMAP
        SMAPInternal = PROP_CLASS.SMAPVAR
        SmapHidden = PROP_CLASS.SMAPINT
        Custom = PROP_CLASS.CUSTOM
    End Enum

    Public Enum LinkType
        NormalLink = 0
        AMMPLink = 1
    End Enum

    ''' <summary>
    ''' Result of DBProp.Synchronize: SYNC_NEW when a Properties row was inserted, SYNC_UPDATE when
    ''' an existing row was updated.
    ''' </summary>
    Public Enum SYNCHRONIZE_CMD
        SYNC_UPDATE = 0
        SYNC_NEW = 1
    End Enum

    Public Enum Comparation
        Equal = 0
        NotEqual = 1
        Less = 2
        LessOrEqual = 3
        Greater = 4
        GreaterOrEqual = 5
        [like] = 6
    End Enum

    Public NotInheritable Class ComparationClass
        Private Sub New()
        End Sub

        ''' <summary>"=", "&lt;&gt;", "&lt;", "&lt;=", "&gt;", "&gt;=", "like" (any case).</summary>
        Public Shared Function FromString(ByVal s As String) As Comparation
            ' Trimming and lower-casing make " LIKE " match. "!=" is also accepted as NotEqual. A
            ' Nothing argument throws at Trim, and unknown text throws ArgumentException naming
            ' the text.
            Select Case s.Trim.ToLower
                Case "=" : Return Comparation.Equal
                Case "<>", "!=" : Return Comparation.NotEqual
                Case "<" : Return Comparation.Less
                Case "<=" : Return Comparation.LessOrEqual
                Case ">" : Return Comparation.Greater
                Case ">=" : Return Comparation.GreaterOrEqual
                Case "like" : Return Comparation.like
                Case Else : Throw New ArgumentException("unknown comparison " & s)
            End Select
        End Function
    End Class

    ''' <summary>A GUID with its version: identifies a category or part across databases.</summary>
    Public Class GUIDVer
        ''' <summary>
        ''' Shared instance built from Guids.EMPTY_GUID and a default SmapVersion. GUIDVer does not
        ''' override Equals, so two separate instances with the same GUID and version are not Equal.
        ''' </summary>
        Public Shared ReadOnly EMPTY As New GUIDVer(AlleVia.Common.Streams.Guids.EMPTY_GUID, New SmapVersion)
        Public ReadOnly GUID As String
        Public ReadOnly Version As SmapVersion

        Public Sub New(ByVal guid As String, ByVal version As SmapVersion)
            Me.GUID = guid
            Me.Version = version
        End Sub

        ''' <summary>
        ''' The version text is turned into a SmapVersion by that type's own constructor.
        ''' </summary>
        Public Sub New(ByVal guid As String, ByVal version As String)
            Me.New(guid, New SmapVersion(version))
        End Sub

        Public Sub New(ByVal guid As String, ByVal version As Integer)
            Me.New(guid, New SmapVersion(version))
        End Sub

        ''' <summary>
        ''' Gives the GUID and the version separated by one space.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return GUID & " " & Version.ToString
        End Function
    End Class

    ''' <summary>A property value with its definition, as a document's property list enumerates it.</summary>
    Public Class PropValTwin
        Public Id_prop As Integer
        Public Name As String
        Public SmapTyp As PROP_CLASS
        Public GUIDprop As String
        Public unitclass As UNIT_CLASS
        Public strVal As String
        Public strValForm As String
        ''' <summary>
        ''' Declares two elements, indices 0 and 1; DBProp reads and writes only numVal(0).
        ''' </summary>
        Public numVal(1) As Double
        Public ValFormat As VAL_FORMAT
    End Class

    ''' <summary>A list that reports each change (ListChange).</summary>
    Public Class ChangeList(Of T)
        Inherits ObjectModel.Collection(Of T)
        Public Delegate Sub ListChangeEventHandler()
        Public Event ListChange As ListChangeEventHandler

        ''' <summary>
        ''' Each item goes through Add and so through InsertItem, so ListChange fires once per item,
        ''' and an empty source fires nothing.
        ''' </summary>
        Public Sub AddFrom(ByVal other As IEnumerable(Of T))
            For Each x As T In other
                Add(x)
            Next
        End Sub

        Public Sub Sort()
            ' The default Collection(Of T) constructor wraps a List(Of T), so the cast succeeds.
            ' Sorting Items directly bypasses SetItem, so the whole sort raises a single
            ' ListChange. A T without a default comparer throws InvalidOperationException.
            CType(Items, List(Of T)).Sort()
            RaiseEvent ListChange()
        End Sub

        ''' <summary>
        ''' Add, Insert, Remove, the indexer setter and Clear of Collection(Of T) all go through
        ''' these four overrides, so each change raises ListChange after it is made.
        ''' </summary>
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            RaiseEvent ListChange()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent ListChange()
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            MyBase.SetItem(index, item)
            RaiseEvent ListChange()
        End Sub

        Protected Overrides Sub ClearItems()
            ' Clear raises ListChange even when the list was already empty.
            MyBase.ClearItems()
            RaiseEvent ListChange()
        End Sub
    End Class

    ''' <summary>Property ids a report shows.</summary>
    Public Class PropertyIDList
        Inherits ChangeList(Of Integer)
    End Class

    ''' <summary>Document attributes a report shows.</summary>
    Public Class DocAttribList
        Inherits ChangeList(Of DOCATTRIB)
    End Class

    ''' <summary>Values of a category (its defaults).</summary>
    Public Class ValueList
        Inherits List(Of I_Value)
    End Class

    ''' <summary>The coordinate systems (piping connection points) of a category, by name.</summary>
    Public Class CSSet
        Inherits Dictionary(Of Integer, String)
    End Class

    ''' <summary>A property a pager sorts by.</summary>
    Public Class PagerSortIDInfo
        Public ID_Prop As Integer
        Public SmapType As PROP_CLASS

        Public Sub New(ByVal id_prop As Integer, ByVal smapType As PROP_CLASS)
            Me.ID_Prop = id_prop
            Me.SmapType = smapType
        End Sub
    End Class

#Region "filters"
    ''' <summary>One condition on a property: id, class, comparison and value.</summary>
    Public Class FilterClause
        ''' <summary>
        ''' Value is an Object that is not checked here; its type must suit the property and the
        ''' comparison.
        ''' </summary>
        Public ID_Prop As Integer
        Public SmapType As PROP_CLASS
        Public Comp As Comparation
        Public Value As Object

        Public Sub New(ByVal id_prop As Integer, ByVal smapType As PROP_CLASS, ByVal comp As Comparation, ByVal value As Object)
            Me.ID_Prop = id_prop
            Me.SmapType = smapType
            Me.Comp = comp
            Me.Value = value
        End Sub
    End Class

    ''' <summary>
    ''' Adds no members to FilterClause, so only the type itself tells the two kinds apart.
    ''' </summary>
    Public Class FilterClauseID
        Inherits FilterClause

        Public Sub New(ByVal id_prop As Integer, ByVal smapType As PROP_CLASS, ByVal comp As Comparation, ByVal value As Object)
            MyBase.New(id_prop, smapType, comp, value)
        End Sub
    End Class

    ''' <summary>Conditions that must all hold.</summary>
    Public Class FilterTerm
        Inherits List(Of FilterClause)
    End Class

    ''' <summary>One condition on a document attribute.</summary>
    Public Class DocClause
        Public Attrib As DOCATTRIB
        Public Comp As Comparation
        Public Value As Object

        Public Sub New(ByVal attrib As DOCATTRIB, ByVal comp As Comparation, ByVal value As Object)
            Me.Attrib = attrib
            Me.Comp = comp
            Me.Value = value
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim c As DocClause = TryCast(obj, DocClause)
            ' Object.Equals treats two Nothing values as equal and compares boxed numbers by
            ' value.
            Return c IsNot Nothing AndAlso c.Attrib = Attrib AndAlso c.Comp = Comp AndAlso Object.Equals(c.Value, Value)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Equal clauses give equal hashes, as Equals requires. XOR can cancel, e.g.
            ' DOCC_REVISION (4) with Greater (4) and a Nothing value gives 0.
            Return Attrib.GetHashCode Xor Comp.GetHashCode Xor If(Value Is Nothing, 0, Value.GetHashCode)
        End Function
    End Class

    ''' <summary>Document conditions of which one must hold (a disjunction).</summary>
    Public Class DocDNFTerm
        Inherits List(Of DocClause)
    End Class

    ''' <summary>A search: property terms (any one of them must hold) and document terms; AfterUpdate on change.</summary>
    Public Class DBFilter
        ''' <summary>
        ''' The reference is ReadOnly but the list is not. Calling Terms.Add directly skips
        ''' AfterUpdate, so Add and Clear are the ways to change it that notify.
        ''' </summary>
        Public ReadOnly Terms As New List(Of FilterTerm)
        ''' <summary>
        ''' Assigning DocTerm raises no AfterUpdate.
        ''' </summary>
        Public DocTerm As DocDNFTerm
        Public Event AfterUpdate()

        Public Sub Add(ByVal t As FilterTerm)
            Terms.Add(t)
            RaiseEvent AfterUpdate()
        End Sub

        ''' <summary>
        ''' Resets both the terms and DocTerm, then raises AfterUpdate once.
        ''' </summary>
        Public Sub Clear()
            Terms.Clear()
            DocTerm = Nothing
            RaiseEvent AfterUpdate()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                ' Counts property terms only; DocTerm is not included.
                Return Terms.Count
            End Get
        End Property
    End Class
#End Region

#Region "quick search"
    ''' <summary>A property the quick search offers, with the name shown for it.</summary>
    Public Class QSearchProp
        Public ID As Integer
        Public AliasName As String

        Public Sub New(ByVal id As Integer, ByVal aliasName As String)
            Me.ID = id
            Me.AliasName = aliasName
        End Sub
    End Class

    Public Class QSearchCollection
        Inherits List(Of QSearchProp)

        Public Function GetByID(ByVal id As Integer) As QSearchProp
            ' Returns the first match, or Nothing when no entry has the id.
            Return Find(Function(q) q.ID = id)
        End Function
    End Class

    ''' <summary>The quick search: names shown for properties, result and view columns.</summary>
    Public Class QSearchInfo
        Public ReadOnly Aliases As New QSearchCollection
        Public ReadOnly Result As New QSearchCollection
        Public ReadOnly View As New QSearchCollection
    End Class
#End Region

    ''' <summary>The document's file can't be written (read-only or held by another program).</summary>
    Public Class AccessDeniedException
        Inherits MultiLangException

        Public Sub New(ByVal path As String)
            MyBase.New(path)
        End Sub
    End Class

    ''' <summary>Priority names per language (table Priority: id, id_lang, priority).</summary>
    Public Class dsPrior
        Inherits DataSet
        ''' <summary>
        ''' Created together with the DataSet and added to Tables in the constructor.
        ''' </summary>
        Public ReadOnly Priority As New PriorityDataTable

        Public Sub New()
            DataSetName = "dsPrior"
            Tables.Add(Priority)
        End Sub

        Public Class PriorityDataTable
            Inherits TypedTableBase(Of PriorityRow)

            Public Sub New()
                TableName = "Priority"
                Columns.Add("id", GetType(Integer))
                Columns.Add("id_lang", GetType(Integer))
                Columns.Add("priority", GetType(String))
                ' The composite key (id, id_lang) allows one name per priority and language.
                ' Adding a duplicate pair throws ConstraintException, and the key is what makes
                ' Rows.Find possible.
                PrimaryKey = {Columns("id"), Columns("id_lang")}
            End Sub

            Public Function FindByidid_lang(ByVal id As Integer, ByVal id_lang As Integer) As PriorityRow
                ' Key values must follow the PrimaryKey order, id then id_lang; the result is
                ' Nothing when no row matches.
                Return CType(Rows.Find(New Object() {id, id_lang}), PriorityRow)
            End Function

            Public Function AddPriorityRow(ByVal id As Integer, ByVal id_lang As Integer, ByVal priority As String) As PriorityRow
                ' NewRow creates its row through NewRowFromBuilder, so this cast to PriorityRow
                ' succeeds.
                Dim r As PriorityRow = CType(NewRow(), PriorityRow)
                r.id = id
                r.id_lang = id_lang
                r.priority = priority
                Rows.Add(r)
                Return r
            End Function

            Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
                ' Makes every row this table creates a PriorityRow.
                Return New PriorityRow(builder)
            End Function

            Protected Overrides Function GetRowType() As Type
                Return GetType(PriorityRow)
            End Function
        End Class

        Public Class PriorityRow
            Inherits DataRow

            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub

            Public Property id As Integer
                Get
                    ' CInt of a DBNull column throws InvalidCastException, so these getters expect
                    ' filled columns; the same holds for CStr in priority.
                    Return CInt(Me("id"))
                End Get
                Set(value As Integer)
                    Me("id") = value
                End Set
            End Property

            Public Property id_lang As Integer
                Get
                    Return CInt(Me("id_lang"))
                End Get
                Set(value As Integer)
                    Me("id_lang") = value
                End Set
            End Property

            Public Property priority As String
                Get
                    Return CStr(Me("priority"))
                End Get
                Set(value As String)
                    Me("priority") = value
                End Set
            End Property
        End Class
    End Class
End Namespace
