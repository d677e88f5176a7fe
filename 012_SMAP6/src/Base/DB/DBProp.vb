Imports System.Data.SqlClient
Imports AlleVia.Common
Imports AlleVia.Common.Streams

Namespace Base.DB
    ''' <summary>Property definitions (Properties, lngProp, cats_prop) and values (prop_vals) in the database.</summary>
    Public NotInheritable Class DBProp
        ''' <summary>
        ''' Raised by Synchronize only when it inserted a new Properties row (SYNC_NEW); updating an
        ''' existing row raises nothing.
        ''' </summary>
        Public Shared Event PropertyAdded(ByVal p As I_Property)
        ''' <summary>
        ''' Raised right after PropertyAdded for the same new property, and only when that property
        ''' is also an I_SMAPProperty (a category characteristic).
        ''' </summary>
        Public Shared Event PropertySMAPAdded(ByVal p As I_SMAPProperty)
        Public Shared Event PropertyRemoved(ByVal id As Integer)
        Public Shared Event AfterCleanProperties()
        ''' <summary>Properties the database adds get ids above this one (below: standard and file properties).</summary>
        Public Const CUSTOM_PROP_START As Integer = 999

        ''' <summary>
        ''' The class has only shared members, so the private constructor keeps it from being
        ''' instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Properties.id_prop is a plain primary key, not an identity column, so the caller must
        ''' supply the id. Synchronize computes it, and an id already in use fails on the key.
        ''' </summary>
        Friend Shared Sub InsertProperty(ByVal conn As SqlConnection, ByVal id As Integer, ByVal p As I_Property)
            Administrative.Execute(conn, "INSERT INTO Properties (id_prop, name, smaptype, unitclass, aguid) VALUES (@id, @n, @t, @u, @g)",
                                   "@id", id, "@n", p.Name, "@t", CInt(p.SmapType), "@u", CInt(p.UnitClass), "@g", p.GUIDProp)
        End Sub

        ''' <summary>
        ''' Finds the property (by GUID, else by name and class) and gives p its id; one not stored
        ''' yet is added (SYNC_NEW). A characteristic is also tied to its category.
        ''' </summary>
        Public Shared Function Synchronize(ByVal p As I_Property) As SYNCHRONIZE_CMD
            ' Stays SYNC_UPDATE unless the lookup below finds no row; the caller and the events
            ' rely on this result.
            Dim res As SYNCHRONIZE_CMD = SYNCHRONIZE_CMD.SYNC_UPDATE
            ' Nothing for a plain property, so the cats_prop step and PropertySMAPAdded are
            ' skipped for it.
            Dim sp As I_SMAPProperty = TryCast(p, I_SMAPProperty)
            Using conn As SqlConnection = Administrative.Get_Connection()
                Dim id As Object
                ' The GUID decides whenever the property has one. A property whose GUID is not
                ' stored yet is inserted as new even if a row with the same name and class exists.
                If Not String.IsNullOrEmpty(p.GUIDProp) Then
                    id = Administrative.Scalar(conn, "SELECT id_prop FROM Properties WHERE aguid = @g", "@g", p.GUIDProp)
                Else
                    id = Administrative.Scalar(conn, "SELECT id_prop FROM Properties WHERE name = @n AND smaptype = @t", "@n", p.Name, "@t", CInt(p.SmapType))
                End If
                ' A lookup that yields Nothing counts as not found.
                If id Is Nothing Then
                    id = Administrative.Scalar(conn, "SELECT MAX(id_prop) FROM Properties")
                    ' The new id is one above both the highest stored id and CUSTOM_PROP_START.
                    ' With no result (taken as 0) the id is 1000, with a stored maximum of 50 it
                    ' is 1000, and with 1200 it is 1201.
                    id = Math.Max(If(id Is Nothing, 0, CInt(id)), CUSTOM_PROP_START) + 1
                    InsertProperty(conn, CInt(id), p)
                    res = SYNCHRONIZE_CMD.SYNC_NEW
                Else
                    ' For an existing row only name and unit class are refreshed; smaptype and
                    ' aguid, the lookup keys, stay as stored.
                    Administrative.Execute(conn, "UPDATE Properties SET name = @n, unitclass = @u WHERE id_prop = @id", "@n", p.Name, "@u", CInt(p.UnitClass), "@id", CInt(id))
                End If
                ' The id is written back before the cats_prop statements, which use p.ID.
                p.ID = CInt(id)
                If sp IsNot Nothing Then
                    ' Deleting before inserting leaves one cats_prop row for this category and
                    ' property from this method, with every column replaced.
                    Administrative.Execute(conn, "DELETE FROM cats_prop WHERE id_cat = @c AND id_prop = @p", "@c", sp.id_cat, "@p", p.ID)
                    Administrative.Execute(conn, "INSERT INTO cats_prop (id_cat, id_prop, flags, smaptype, unitclass, unit, customunit, variable, label) VALUES (@c, @p, @f, @t, @u, @un, @cu, @v, @l)",
                                           "@c", sp.id_cat, "@p", p.ID, "@f", CInt(sp.Flags), "@t", CInt(p.SmapType), "@u", CInt(p.UnitClass),
                                           "@un", CInt(sp.Unit), "@cu", sp.CustomUnit, "@v", sp.Variable, "@l", sp.Label)
                End If
            End Using
            ' The events fire after the Using block, so handlers run once the connection is
            ' disposed.
            If res = SYNCHRONIZE_CMD.SYNC_NEW Then
                RaiseEvent PropertyAdded(p)
                If sp IsNot Nothing Then RaiseEvent PropertySMAPAdded(sp)
            End If
            Return res
        End Function

        ''' <summary>Reads every property definition with its names into pa.</summary>
        Public Shared Sub ReadAllProperties(ByVal pa As Object)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' All language names are read once and filtered per property in memory, instead of
                ' one query per property.
                Dim names As DataTable = Administrative.Fill(conn, "SELECT id_prop, id_lang, propname FROM lngProp")
                For Each r As DataRow In Administrative.Fill(conn, "SELECT id_prop, name, smaptype, unitclass, aguid FROM Properties").Rows
                    ' pa is typed Object, so getNew and Add are late-bound calls; the object
                    ' passed must expose both at run time.
                    Dim p As I_Property = pa.getNew()
                    LoadProperty(p, r)
                    Dim pl As I_PropertyLang = TryCast(p, I_PropertyLang)
                    If pl IsNot Nothing Then
                        ' The filter expression is built from the integer id just loaded, so it is
                        ' a plain numeric comparison.
                        For Each n As DataRow In names.Select("id_prop = " & p.ID)
                            pl.AddLangName(CStr(n("propname")), CType(CInt(n("id_lang")), Language))
                        Next
                    End If
                    ' The property is added only after its language names, so the collection
                    ' receives it complete.
                    pa.Add(p)
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Used by ReadAllProperties and ReadCatsProp; the row must carry id_prop, name, smaptype,
        ''' unitclass and aguid, which the cats_prop join selects from Properties.
        ''' </summary>
        Private Shared Sub LoadProperty(ByVal p As I_Property, ByVal r As DataRow)
            p.ID = CInt(r("id_prop"))
            p.Name = Str(r("name"))
            ' smaptype and unitclass are converted without a DBNull check, so a NULL in either
            ' column throws InvalidCastException.
            p.SmapType = CType(CInt(r("smaptype")), PROP_CLASS)
            p.UnitClass = CType(CInt(r("unitclass")), UNIT_CLASS)
            p.GUIDProp = Str(r("aguid"))
        End Sub

        ''' <summary>Reads the characteristics of every category into cpa.</summary>
        Public Shared Sub ReadAllCatsProp(ByVal cpa As I_SMAPPropArray)
            ' Passing Nothing as the category means no category filter.
            ReadCatsProp(cpa, Nothing)
        End Sub

        Friend Shared Sub ReadCatsProp(ByVal cpa As I_SMAPPropArray, ByVal id_cat As Integer?)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' This is an inner join, so cats_prop rows whose property is missing from
                ' Properties are not read. Class and unit class come from Properties, not from the
                ' copies stored in cats_prop.
                Dim sql As String = "SELECT c.id_cat, c.flags, c.unit, c.customunit, c.variable, c.label, p.id_prop, p.name, p.smaptype, p.unitclass, p.aguid FROM cats_prop c, Properties p WHERE c.id_prop = p.id_prop"
                Dim dt As DataTable
                If id_cat.HasValue Then
                    ' One category is ordered by property id; all categories are ordered by
                    ' category and then by property.
                    dt = Administrative.Fill(conn, sql & " AND c.id_cat = @c ORDER BY c.id_prop", "@c", id_cat.Value)
                Else
                    dt = Administrative.Fill(conn, sql & " ORDER BY c.id_cat, c.id_prop")
                End If
                For Each r As DataRow In dt.Rows
                    Dim sp As I_SMAPProperty = cpa.getNew()
                    LoadProperty(sp, r)
                    sp.id_cat = CInt(r("id_cat"))
                    ' A NULL flags or unit keeps whatever value getNew gave the object.
                    If r("flags") IsNot DBNull.Value Then sp.Flags = CType(CInt(r("flags")), PROP_FLAG)
                    If r("unit") IsNot DBNull.Value Then sp.Unit = CType(CInt(r("unit")), UNIT)
                    ' NULL text columns become "" through Str.
                    sp.CustomUnit = Str(r("customunit"))
                    sp.Variable = Str(r("variable"))
                    sp.Label = Str(r("label"))
                    cpa.Add(sp)
                Next
            End Using
        End Sub

        ''' <summary>Reads the property values of a document into vd; False when it has none.</summary>
        Public Shared Function ReadDocProps(ByVal id_doc As Integer, ByVal vd As I_ValArray) As Boolean
            Using conn As SqlConnection = Administrative.Get_Connection()
                Dim dt As DataTable = Administrative.Fill(conn, "SELECT id_prop, numval, strval, prop_format FROM prop_vals WHERE id_doc = @d", "@d", id_doc)
                For Each r As DataRow In dt.Rows
                    Dim v As I_Value = vd.getNew()
                    v.ID_Doc = id_doc
                    v.ID_Prop = CInt(r("id_prop"))
                    LoadValue(v, r)
                    ' vd is not cleared first. A value already held for the same property is
                    ' replaced, so among duplicate rows the last one wins, and values for other
                    ' properties stay.
                    If vd.Contains(v.ID_Prop) Then vd.Delete(v.ID_Prop)
                    vd.Add(v)
                Next
                ' True when at least one row was read.
                Return dt.Rows.Count > 0
            End Using
        End Function

        Friend Shared Sub LoadValue(ByVal v As I_Value, ByVal r As DataRow)
            ' A NULL numval or prop_format leaves the value's default; strval becomes "" when
            ' NULL.
            If r("numval") IsNot DBNull.Value Then v.NumVal = CDbl(r("numval"))
            v.StrVal = Str(r("strval"))
            If r("prop_format") IsNot DBNull.Value Then v.ValFormat = CType(CInt(r("prop_format")), VAL_FORMAT)
        End Sub

        ''' <summary>Stores a property value of a document (one value per document and property).</summary>
        Public Shared Sub WriteVal(ByVal id_doc As Integer, ByVal p As PropValTwin)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' Deleting before inserting keeps at most one row per document and property.
                Administrative.Execute(conn, "DELETE FROM prop_vals WHERE id_doc = @d AND id_prop = @p", "@d", id_doc, "@p", p.Id_prop)
                ' Only numVal(0) is stored; numVal(1) is not written.
                Administrative.Execute(conn, "INSERT INTO prop_vals (id_doc, id_prop, numval, strval, prop_format) VALUES (@d, @p, @n, @s, @f)",
                                       "@d", id_doc, "@p", p.Id_prop, "@n", p.numVal(0), "@s", p.strVal, "@f", CInt(p.ValFormat))
            End Using
        End Sub

        ''' <summary>Changes a stored value; a value not stored yet is written.</summary>
        Public Shared Sub UpdateVal(ByVal id_doc As Integer, ByVal p As PropValTwin)
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' When the update touches at least one row the method returns. Otherwise the
                ' connection is disposed and the value is inserted through WriteVal.
                If Administrative.Execute(conn, "UPDATE prop_vals SET numval = @n, strval = @s, prop_format = @f WHERE id_doc = @d AND id_prop = @p",
                                          "@n", p.numVal(0), "@s", p.strVal, "@f", CInt(p.ValFormat), "@d", id_doc, "@p", p.Id_prop) > 0 Then Return
            End Using
            ' WriteVal opens its own connection and deletes before inserting, so a concurrent
            ' insert does not leave two rows.
            WriteVal(id_doc, p)
        End Sub

        ''' <summary>Part name of a document in the default language, "" when it has none.</summary>
        Public Shared Function GetDefLngPArtname(ByVal id_doc As Integer) As String
            Using conn As SqlConnection = Administrative.Get_Connection()
                ' Str turns both a missing row and a NULL partname into "".
                Return Str(Administrative.Scalar(conn, "SELECT partname FROM lngDoc WHERE id_doc = @d AND id_lang = @l", "@d", id_doc, "@l", CInt(Settings.DefaultLanguage)))
            End Using
        End Function

        ''' <summary>
        ''' Maps Nothing and DBNull to "" and converts anything else with CStr, so it never returns
        ''' Nothing.
        ''' </summary>
        Friend Shared Function Str(ByVal o As Object) As String
            If o Is Nothing OrElse o Is DBNull.Value Then Return ""
            Return CStr(o)
        End Function
    End Class
End Namespace
