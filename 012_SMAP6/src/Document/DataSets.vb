Imports System.Data
Imports System.Reflection

Namespace Document
    ''' <summary>
    ''' Base of the typed tables of this folder: a table of rows of type R, built from name/type
    ''' pairs; the first column is the key unless the table says otherwise.
    ''' </summary>
    Public MustInherit Class TypedTable(Of R As DataRow)
        Inherits TypedTableBase(Of R)

        ''' <summary>
        ''' cols alternates column name and Type, e.g. {"A", GetType(Integer), "B", GetType(String)}
        ''' adds A then B; an odd count makes cols(c + 1) run past the end.
        ''' </summary>
        Protected Sub New(ByVal name As String, ByVal keys As Integer, ByVal ParamArray cols() As Object)
            TableName = name
            For c As Integer = 0 To cols.Length - 1 Step 2
                Columns.Add(CStr(cols(c)), CType(cols(c + 1), Type))
            Next
            ' keys counts leading columns forming the primary key: 2 makes Columns(0) and
            ' Columns(1) a composite key, as lng does with id_prop and id_lang; 0 leaves the table
            ' keyless.
            If keys > 0 Then PrimaryKey = Enumerable.Range(0, keys).Select(Function(k) Columns(k)).ToArray
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As R
            Get
                ' The cast holds because NewRowFromBuilder makes every row of this table an R.
                Return CType(Rows(index), R)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Protected Function NewTypedRow() As R
            Return CType(NewRow(), R)
        End Function

        Protected Function AddTypedRow(ByVal ParamArray values() As Object) As R
            ' Values fill columns in declared order; Nothing for an AutoIncrement column takes the
            ' next number, and a duplicate key throws ConstraintException.
            Return CType(Rows.Add(values), R)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' DataTable calls this for every new row; NonPublic lets Activator find the Friend
            ' constructor taking a DataRowBuilder that each row class declares, and a row class
            ' lacking one makes CreateInstance throw MissingMethodException.
            Return CType(Activator.CreateInstance(GetType(R), BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, New Object() {builder}, Nothing), DataRow)
        End Function

        Protected Overrides Function GetRowType() As Type
            ' Must agree with NewRowFromBuilder, since DataTable uses this type when it builds
            ' arrays of rows.
            Return GetType(R)
        End Function
    End Class

    ''' <summary>The row a document keeps its attributes in; column ordinals are the DOCATTRIB values.</summary>
    Public Class dsDoc
        Inherits DataSet
        ''' <summary>
        ''' One Doc table per dsDoc, added to Tables by the constructor.
        ''' </summary>
        Public ReadOnly Doc As New DocDataTable
        Public Sub New()
            Tables.Add(Doc)
        End Sub

        Public Class DocDataTable
            Inherits TypedTable(Of DocRow)
            Public Sub New()
                ' With 0 key columns Doc has no primary key, so identical rows are allowed;
                ' reordering these pairs shifts every column ordinal.
                MyBase.New("Doc", 0, "Filepath", GetType(String), "PartName", GetType(String), "id_doc", GetType(Integer),
                           "SourceFilepath", GetType(String), "Revision", GetType(Integer), "Version", GetType(Integer),
                           "Status", GetType(Integer), "Priority", GetType(Integer), "id_cat", GetType(Integer),
                           "aGUID", GetType(String), "VariantID", GetType(Integer), "DocPath", GetType(String),
                           "Format", GetType(String), "LinkFN", GetType(String))
                For Each c As DataColumn In Columns
                    ' Integer columns default to 0 so CInt reads in DocRow never see DBNull on a
                    ' new row.
                    If c.DataType Is GetType(Integer) Then c.DefaultValue = 0
                    ' Every string column except SourceFilepath defaults to ""; SourceFilepath
                    ' stays DBNull until set, which IsSourceFilepathNull tells apart from an empty
                    ' path.
                    If c.DataType Is GetType(String) AndAlso c.ColumnName <> "SourceFilepath" Then c.DefaultValue = ""
                Next
            End Sub
            Public Function NewDocRow() As DocRow
                Return NewTypedRow()
            End Function
        End Class

        Public Class DocRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public Property Filepath As String
                Get
                    ' CStr throws InvalidCastException on DBNull; the column defaults prevent that
                    ' unless DBNull is written explicitly.
                    Return CStr(Me("Filepath"))
                End Get
                Set(value As String)
                    Me("Filepath") = value
                End Set
            End Property
            Public Property PartName As String
                Get
                    Return CStr(Me("PartName"))
                End Get
                Set(value As String)
                    Me("PartName") = value
                End Set
            End Property
            Public Property id_doc As Integer
                Get
                    Return CInt(Me("id_doc"))
                End Get
                Set(value As Integer)
                    Me("id_doc") = value
                End Set
            End Property
            Public Property id_cat As Integer
                Get
                    Return CInt(Me("id_cat"))
                End Get
                Set(value As Integer)
                    Me("id_cat") = value
                End Set
            End Property
            Public Property aGUID As String
                Get
                    Return CStr(Me("aGUID"))
                End Get
                Set(value As String)
                    Me("aGUID") = value
                End Set
            End Property
            Public Property LinkFN As String
                Get
                    Return CStr(Me("LinkFN"))
                End Get
                Set(value As String)
                    Me("LinkFN") = value
                End Set
            End Property
            Public Function IsSourceFilepathNull() As Boolean
                ' SourceFilepath has no property here, so this is the only typed check on it.
                Return IsNull("SourceFilepath")
            End Function
        End Class
    End Class

    ''' <summary>Base of the property tables below: keyed by id_prop, with its name, class and value.</summary>
    Public MustInherit Class PropTable(Of R As PropRowBase)
        Inherits TypedTable(Of R)
        Protected Sub New(ByVal name As String, ByVal ParamArray cols() As Object)
            ' Base columns come first, then the subclass columns, and key count 1 makes id_prop
            ' the primary key; e.g. dsPropRep's PropVal ends up as id_prop, Name, Smap_type,
            ' StrVal, Label, Num_1, Num_2.
            MyBase.New(name, 1, New Object() {"id_prop", GetType(Integer), "Name", GetType(String), "Smap_type", GetType(Integer), "StrVal", GetType(String)}.Concat(cols).ToArray)
        End Sub
        Public ReadOnly Property id_propColumn As DataColumn
            Get
                Return Columns("id_prop")
            End Get
        End Property
        Public ReadOnly Property NameColumn As DataColumn
            Get
                Return Columns("Name")
            End Get
        End Property
        Public ReadOnly Property StrValColumn As DataColumn
            Get
                Return Columns("StrVal")
            End Get
        End Property
        Public ReadOnly Property Smap_typeColumn As DataColumn
            Get
                Return Columns("Smap_type")
            End Get
        End Property
        Public Function FindByid_prop(ByVal id_prop As Integer) As R
            ' Returns Nothing when no row has that id_prop.
            Return CType(Rows.Find(id_prop), R)
        End Function
        Protected Function Col(ByVal name As String) As DataColumn
            Return Columns(name)
        End Function
        Public Function NewPropValRow() As R
            ' The new row is detached until AddPropValRow; adding a second row with the same
            ' id_prop throws ConstraintException.
            Return NewTypedRow()
        End Function
        Public Sub AddPropValRow(ByVal row As R)
            Rows.Add(row)
        End Sub
    End Class

    Public Class PropRowBase
        Inherits DataRow
        Protected Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub
        Protected Function Cell(Of T)(ByVal name As String, ByVal none As T) As T
            ' DBNull yields the fallback, so an unset Smap_type reads 0 and an unset StrVal reads
            ' ""; any other value is converted to T with CType.
            Return If(IsNull(name), none, CType(Me(name), T))
        End Function
        Public Property id_prop As Integer
            Get
                ' Read without the Cell fallback, because a key column cannot hold DBNull in an
                ' added row.
                Return CInt(Me("id_prop"))
            End Get
            Set(value As Integer)
                Me("id_prop") = value
            End Set
        End Property
        Public Property Name As String
            Get
                Return Cell("Name", "")
            End Get
            Set(value As String)
                Me("Name") = value
            End Set
        End Property
        Public Property Smap_type As Integer
            Get
                ' The fallback 0 fixes T as Integer for this cell.
                Return Cell("Smap_type", 0)
            End Get
            Set(value As Integer)
                Me("Smap_type") = value
            End Set
        End Property
        Public Property StrVal As String
            Get
                Return Cell("StrVal", "")
            End Get
            Set(value As String)
                Me("StrVal") = value
            End Set
        End Property
    End Class

    ''' <summary>Report tables: property values of one document (PropVal) and property definitions (Prop).</summary>
    Public Class dsPropRep
        Inherits DataSet

        Public Class PropValDataTable
            Inherits PropTable(Of PropValRow)
            Public Sub New()
                ' Label, Num_1 and Num_2 become columns 4 to 6, after the four base columns.
                MyBase.New("PropVal", "Label", GetType(String), "Num_1", GetType(Double), "Num_2", GetType(Double))
            End Sub
            Public ReadOnly Property LabelColumn As DataColumn
                Get
                    Return Col("Label")
                End Get
            End Property
        End Class

        Public Class PropValRow
            Inherits PropRowBase
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public Property Label As String
                Get
                    Return Cell("Label", "")
                End Get
                Set(value As String)
                    Me("Label") = value
                End Set
            End Property
            Public ReadOnly Property Num_1 As Double
                Get
                    ' The literal 0.0 makes T Double, so DBNull reads as 0.0 and a stored number
                    ' is converted to Double.
                    Return Cell("Num_1", 0.0)
                End Get
            End Property
            Public ReadOnly Property Num_2 As Double
                Get
                    Return Cell("Num_2", 0.0)
                End Get
            End Property
        End Class

        Public Class PropDataTable
            Inherits PropTable(Of PropRow)
            Public Sub New()
                ' Selected is the only column added to the base four.
                MyBase.New("Prop", "Selected", GetType(Boolean))
            End Sub
            Public ReadOnly Property SelectedColumn As DataColumn
                Get
                    Return Col("Selected")
                End Get
            End Property
            Public Function NewPropRow() As PropRow
                Return NewTypedRow()
            End Function
            Public Sub AddPropRow(ByVal row As PropRow)
                Rows.Add(row)
            End Sub
        End Class

        Public Class PropRow
            Inherits PropRowBase
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public WriteOnly Property Selected As Boolean
                Set(value As Boolean)
                    ' Write-only; reading the flag goes through the row indexer or SelectedColumn.
                    Me("Selected") = value
                End Set
            End Property
        End Class
    End Class

    ''' <summary>Edit table of the property values of one document.</summary>
    Public Class dsPropEditRep
        Inherits DataSet

        Public Class PropValDataTable
            Inherits PropTable(Of PropValRow)
            Public Sub New()
                ' Adds bConst, UnitClass and Unit after the base columns; UnitClass is stored here
                ' as text.
                MyBase.New("PropVal", "bConst", GetType(Boolean), "UnitClass", GetType(String), "Unit", GetType(String))
            End Sub
            Public ReadOnly Property bConstColumn As DataColumn
                Get
                    Return Col("bConst")
                End Get
            End Property
            Public ReadOnly Property UnitClassColumn As DataColumn
                Get
                    Return Col("UnitClass")
                End Get
            End Property
            Public ReadOnly Property UnitColumn As DataColumn
                Get
                    Return Col("Unit")
                End Get
            End Property
        End Class

        Public Class PropValRow
            Inherits PropRowBase
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public WriteOnly Property bConst As Boolean
                Set(value As Boolean)
                    ' Write-only, like UnitClass and Unit; values are read back through the column
                    ' properties of the table.
                    Me("bConst") = value
                End Set
            End Property
            Public WriteOnly Property UnitClass As String
                Set(value As String)
                    Me("UnitClass") = value
                End Set
            End Property
            Public WriteOnly Property Unit As String
                Set(value As String)
                    Me("Unit") = value
                End Set
            End Property
        End Class
    End Class

    ''' <summary>Table of categories (TableReportCat), filled by CatDict.</summary>
    Public Class dsCatReo
        Inherits DataSet

        Public Class CatDataTable
            Inherits TypedTable(Of DataRow)
            Public Sub New()
                ' id_cat is the key, so adding the same id twice throws ConstraintException;
                ' CatDict.Fill clears the table first to avoid that.
                MyBase.New("Cat", 1, "id_cat", GetType(Integer), "Branch", GetType(String), "Spec", GetType(String),
                           "aGUID", GetType(String), "norm", GetType(Integer), "catalog", GetType(Integer), "version", GetType(String))
            End Sub
            Public ReadOnly Property id_catColumn As DataColumn
                Get
                    Return Columns("id_cat")
                End Get
            End Property
            Public ReadOnly Property BranchColumn As DataColumn
                Get
                    Return Columns("Branch")
                End Get
            End Property
            Public ReadOnly Property SpecColumn As DataColumn
                Get
                    Return Columns("Spec")
                End Get
            End Property
            Public ReadOnly Property aGUIDColumn As DataColumn
                Get
                    Return Columns("aGUID")
                End Get
            End Property
            Public ReadOnly Property normColumn As DataColumn
                Get
                    Return Columns("norm")
                End Get
            End Property
            Public ReadOnly Property catalogColumn As DataColumn
                Get
                    Return Columns("catalog")
                End Get
            End Property
            Public Sub AddCatRow(ByVal id_cat As Integer, ByVal Branch As String, ByVal Spec As String, ByVal aGUID As String, ByVal norm As Integer, ByVal catalog As Integer, ByVal version As String)
                ' Arguments land in declared column order, so the display version goes to the
                ' "version" column.
                AddTypedRow(id_cat, Branch, Spec, aGUID, norm, catalog, version)
            End Sub
        End Class
    End Class

    ''' <summary>Statuses offered in a filter (StatusResolver.GetStatusTable).</summary>
    Public Class DSstatus
        Inherits DataSet

        Public Class StatusDataTable
            Inherits TypedTable(Of DataRow)
            Public Sub New()
                ' id is a Long and the key; a repeated status id throws ConstraintException.
                MyBase.New("Status", 1, "id", GetType(Long), "name", GetType(String))
            End Sub
            Public Sub AddStatusRow(ByVal id As Long, ByVal name As String)
                AddTypedRow(id, name)
            End Sub
        End Class
    End Class

    ''' <summary>The default characteristics (merklng.xml): prp holds them, lng their names per language.</summary>
    Public Class MerkLng
        Inherits DataSet
        Public ReadOnly prp As New prpDataTable
        Public ReadOnly lng As New lngDataTable
        Public Sub New()
            DataSetName = "MerkLng"
            ' Both tables are created with the data set, so prp and lng are never Nothing.
            Tables.Add(prp)
            Tables.Add(lng)
        End Sub

        Public Class prpDataTable
            Inherits TypedTable(Of prpRow)
            Public Sub New()
                ' id_prop is the key, which FindByid_prop searches.
                MyBase.New("prp", 1, "id_prop", GetType(Integer), "aGUID", GetType(String), "shortcut", GetType(String), "smap_type", GetType(Integer), "unitclass", GetType(Integer))
            End Sub
            Public Function FindByid_prop(ByVal id_prop As Integer) As prpRow
                Return CType(Rows.Find(id_prop), prpRow)
            End Function
            Public Shadows Function [Select](ByVal filter As String) As prpRow()
                ' Shadows only hides DataTable.Select for callers holding a prpDataTable; through
                ' a DataTable reference the untyped base Select runs.
                Return MyBase.Select(filter).Cast(Of prpRow).ToArray
            End Function
        End Class

        Public Class prpRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public ReadOnly Property id_prop As Integer
                Get
                    Return CInt(Me("id_prop"))
                End Get
            End Property
            Public ReadOnly Property aGUID As String
                Get
                    Return CStr(Me("aGUID"))
                End Get
            End Property
            Public ReadOnly Property shortcut As String
                Get
                    ' shortcut is the only prpRow column with a DBNull fallback; the other getters
                    ' throw on DBNull.
                    Return If(IsNull("shortcut"), "", CStr(Me("shortcut")))
                End Get
            End Property
            Public ReadOnly Property smap_type As Integer
                Get
                    Return CInt(Me("smap_type"))
                End Get
            End Property
            Public ReadOnly Property unitclass As Integer
                Get
                    Return CInt(Me("unitclass"))
                End Get
            End Property
        End Class

        Public Class lngDataTable
            Inherits TypedTable(Of lngRow)
            Public Sub New()
                ' The key (id_prop, id_lang) allows one name per property and language; a second
                ' row for the same pair throws ConstraintException.
                MyBase.New("lng", 2, "id_prop", GetType(Integer), "id_lang", GetType(Integer), "name", GetType(String))
            End Sub
            Public Shadows Function [Select](ByVal filter As String) As lngRow()
                Return MyBase.Select(filter).Cast(Of lngRow).ToArray
            End Function
        End Class

        Public Class lngRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public ReadOnly Property id_prop As Integer
                Get
                    Return CInt(Me("id_prop"))
                End Get
            End Property
            Public ReadOnly Property id_lang As Integer
                Get
                    Return CInt(Me("id_lang"))
                End Get
            End Property
            Public ReadOnly Property name As String
                Get
                    Return CStr(Me("name"))
                End Get
            End Property
        End Class
    End Class
End Namespace

Namespace Document
    ''' <summary>The properties a result list shows and their order (PropertyStorage, kept in Result.str).</summary>
    Public Class PropertyStorageSet
        Inherits DataSet
        Public ReadOnly prop As New PropDataTable
        Public Sub New()
            DataSetName = "PropertyStorageSet"
            Tables.Add(prop)
        End Sub

        Public Class PropDataTable
            Inherits TypedTable(Of PropRow)
            Public Sub New()
                MyBase.New("prop", 0, "GUID", GetType(String), "id_prop", GetType(Integer), "SMAPType", GetType(Integer),
                           "Visible", GetType(Boolean), "DisplayName", GetType(String), "Order", GetType(Integer))
                ' The key is set after construction because GUID is the first column here, but
                ' id_prop may repeat while GUID may not.
                PrimaryKey = {Columns("GUID")}
                ' AutoIncrement numbers new rows 0, 1, 2, … in insertion order, because AddPropRow
                ' never sets Order.
                Columns("Order").AutoIncrement = True
            End Sub
            Public ReadOnly Property SMAPTypeColumn As DataColumn
                Get
                    Return Columns("SMAPType")
                End Get
            End Property
            Public ReadOnly Property DisplayNameColumn As DataColumn
                Get
                    Return Columns("DisplayName")
                End Get
            End Property
            Public ReadOnly Property OrderColumn As DataColumn
                Get
                    Return Columns("Order")
                End Get
            End Property
            Public Sub AddPropRow(ByVal id_prop As Integer, ByVal SMAPType As Integer, ByVal GUID As String, ByVal Visible As Boolean, ByVal DisplayName As String)
                Dim r As PropRow = NewTypedRow()
                ' A GUID already in the table makes Rows.Add throw ConstraintException.
                r("GUID") = GUID : r("id_prop") = id_prop : r("SMAPType") = SMAPType : r("Visible") = Visible : r("DisplayName") = DisplayName
                Rows.Add(r)
            End Sub
            Public Sub RemovePropRow(ByVal row As PropRow)
                ' Rows.Remove drops the row at once, and the Order values of the remaining rows
                ' are left as they are, gaps included.
                Rows.Remove(row)
            End Sub
            Public Function FindByGUID(ByVal GUID As String) As PropRow
                Return CType(Rows.Find(GUID), PropRow)
            End Function
        End Class

        Public Class PropRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public Property id_prop As Integer
                Get
                    Return CInt(Me("id_prop"))
                End Get
                Set(value As Integer)
                    Me("id_prop") = value
                End Set
            End Property
            Public ReadOnly Property SMAPType As Integer
                Get
                    Return CInt(Me("SMAPType"))
                End Get
            End Property
            Public Property Visible As Boolean
                Get
                    Return CBool(Me("Visible"))
                End Get
                Set(value As Boolean)
                    Me("Visible") = value
                End Set
            End Property
            Public Property DisplayName As String
                Get
                    Return CStr(Me("DisplayName"))
                End Get
                Set(value As String)
                    Me("DisplayName") = value
                End Set
            End Property
            Public Property Order As Integer
                Get
                    Return CInt(Me("Order"))
                End Get
                Set(value As Integer)
                    Me("Order") = value
                End Set
            End Property
        End Class
    End Class
End Namespace

Namespace Document
    ''' <summary>The visual navigation tree (VisNavReport): nodes by navigation code and version, and the norms shown.</summary>
    Public Class VisNavSet
        Inherits DataSet
        Public ReadOnly VisualNode As New VisualNodeDataTable
        Public ReadOnly Norm As New NormDataTable
        Public Sub New()
            DataSetName = "VisNavSet"
            Tables.Add(VisualNode)
            Tables.Add(Norm)
            ' The self relation links ID to ParentID; with createConstraints False, a ParentID
            ' need not match any existing ID and nothing cascades.
            Relations.Add("VisualNode_VisualNode", VisualNode.Columns("ID"), VisualNode.Columns("ParentID"), False)
        End Sub

        Public Class VisualNodeDataTable
            Inherits TypedTable(Of VisualNodeRow)
            Public Sub New()
                MyBase.New("VisualNode", 0, "ID", GetType(Integer), "ID_cat", GetType(Integer), "VNC", GetType(String), "LangDesc", GetType(String),
                           "Version", GetType(Integer), "ParentID", GetType(Integer), "NormID", GetType(Integer))
                ' ID is auto-numbered but is not the key; rows are found by (VNC, Version).
                Columns("ID").AutoIncrement = True
                Columns("ID_cat").DefaultValue = -1
                Columns("VNC").DefaultValue = ""
                ' A row added without a version gets the integer form of the empty GUIDVer's
                ' version.
                Columns("Version").DefaultValue = Base.GUIDVer.EMPTY.Version.ToInteger
                ' Nodes with the same VNC but different Version coexist; repeating a (VNC,
                ' Version) pair throws ConstraintException.
                PrimaryKey = {Columns("VNC"), Columns("Version")}
            End Sub
            Public Function NewVisualNodeRow() As VisualNodeRow
                Return NewTypedRow()
            End Function
            Public Sub AddVisualNodeRow(ByVal row As VisualNodeRow)
                Rows.Add(row)
            End Sub
            Public Function AddVisualNodeRow(ByVal ID_cat As Integer, ByVal VNC As String, ByVal LangDesc As String, ByVal Version As Integer, ByVal parent As VisualNodeRow, ByVal norm As NormRow) As VisualNodeRow
                ' Nothing for ID takes the next auto number; a Nothing parent or norm leaves
                ' ParentID or NormID DBNull, so the node is a root or has no norm.
                Return AddTypedRow(Nothing, ID_cat, VNC, LangDesc, Version, If(parent Is Nothing, Nothing, parent("ID")), If(norm Is Nothing, Nothing, norm("ID")))
            End Function
            Public Function FindByVNCVersion(ByVal VNC As String, ByVal Version As Integer) As VisualNodeRow
                ' The key array must follow the key column order, VNC first and Version second.
                Return CType(Rows.Find(New Object() {VNC, Version}), VisualNodeRow)
            End Function
        End Class

        Public Class VisualNodeRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public ReadOnly Property ID_cat As Integer
                Get
                    Return CInt(Me("ID_cat"))
                End Get
            End Property
            Public ReadOnly Property VNC As String
                Get
                    Return CStr(Me("VNC"))
                End Get
            End Property
            Public Property LangDesc As String
                Get
                    Return CStr(Me("LangDesc"))
                End Get
                Set(value As String)
                    Me("LangDesc") = value
                End Set
            End Property
            Public ReadOnly Property Version As Integer
                Get
                    Return CInt(Me("Version"))
                End Get
            End Property
            Public Function GetVisualNodeRows() As VisualNodeRow()
                ' Returns the nodes whose ParentID equals this row's ID; a leaf gives an empty
                ' array.
                Return GetChildRows("VisualNode_VisualNode").Cast(Of VisualNodeRow).ToArray
            End Function
        End Class

        Public Class NormDataTable
            Inherits TypedTable(Of NormRow)
            Public Sub New()
                ' ID is the key and is supplied by the caller, unlike VisualNode's auto-numbered
                ' ID.
                MyBase.New("Norm", 1, "ID", GetType(Integer), "Name", GetType(String), "IsSelected", GetType(Boolean), "IsValid", GetType(Boolean))
            End Sub
            Public Function FindByID(ByVal ID As Integer) As NormRow
                Return CType(Rows.Find(ID), NormRow)
            End Function
            Public Function AddNormRow(ByVal ID As Integer, ByVal Name As String, ByVal IsSelected As Boolean, ByVal IsValid As Boolean) As NormRow
                Return AddTypedRow(ID, Name, IsSelected, IsValid)
            End Function
        End Class

        Public Class NormRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public Property Name As String
                Get
                    Return CStr(Me("Name"))
                End Get
                Set(value As String)
                    Me("Name") = value
                End Set
            End Property
            Public Property IsSelected As Boolean
                Get
                    Return CBool(Me("IsSelected"))
                End Get
                Set(value As Boolean)
                    Me("IsSelected") = value
                End Set
            End Property
            Public Property IsValid As Boolean
                Get
                    Return CBool(Me("IsValid"))
                End Get
                Set(value As Boolean)
                    Me("IsValid") = value
                End Set
            End Property
        End Class
    End Class
End Namespace

Namespace Document
    ''' <summary>Bookmarked documents by path (BookmarkArray, kept in document.bmk).</summary>
    Public Class BookMarkSet
        Inherits DataSet
        Public ReadOnly Bookmark As New BookmarkDataTable
        Public Sub New()
            DataSetName = "BookMarkSet"
            Tables.Add(Bookmark)
        End Sub

        Public Class BookmarkDataTable
            Inherits TypedTable(Of BookmarkRow)
            Public Sub New()
                ' FilePath is the key, so each path is held at most once; Find and the key honour
                ' DataTable.CaseSensitive, false by default, so paths differing only in case count
                ' as one.
                MyBase.New("Bookmark", 1, "FilePath", GetType(String))
            End Sub
            Public Function FindByFilePath(ByVal FilePath As String) As BookmarkRow
                Return CType(Rows.Find(FilePath), BookmarkRow)
            End Function
            Public Sub AddBookmarkRow(ByVal FilePath As String)
                ' Adding a path that is already present throws ConstraintException; FindByFilePath
                ' tells first whether it is present.
                AddTypedRow(FilePath)
            End Sub
            Public Sub RemoveBookmarkRow(ByVal row As BookmarkRow)
                Rows.Remove(row)
            End Sub
        End Class

        Public Class BookmarkRow
            Inherits DataRow
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub
            Public Property FilePath As String
                Get
                    Return CStr(Me("FilePath"))
                End Get
                Set(value As String)
                    Me("FilePath") = value
                End Set
            End Property
        End Class
    End Class
End Namespace
