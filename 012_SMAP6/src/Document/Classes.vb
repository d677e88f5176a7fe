' Defines the in-memory records for a property definition, a category-bound property and a
' property value in a document. PropDef reconciles itself with the property cache or the database
' in Synchronize and raises ID_Changed when that changes its ID. SMAPPropDef's OnBasePropIDChanged
' can handle that event so a category-bound copy follows the new ID. Per-language names live in
' LangStr under "NAME@" plus the language, and the Lang setter swaps Name between them. ValueDef
' keeps one string and two numbers per value, and derives formatted text for virtual date
' properties.
Imports System.ComponentModel
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Namespace Document
Public Class PropDef
    Implements I_Property
    Protected m_GUID As String
    Protected m_IDprop As Integer
    Protected m_Name As String
    Protected m_UnitClass As UNIT_CLASS
    Protected m_SmapType As PROP_CLASS
    ''' <summary>
    ''' Set to True by the ID setter and by LoadMe, so it can be True even if the definition never
    ''' came from the database.
    ''' </summary>
    Protected m_bLoaded As Boolean
    ''' <summary>
    ''' Set only by Synchronize, once cached data has been copied in or the database reports a new
    ''' record; it stops later synchronizations from overwriting fields again.
    ''' </summary>
    Protected m_bDBLoaded As Boolean
    Protected m_Visible As Boolean
    Public Event ID_Changed(ByVal old_id As Integer, ByVal newID As Integer)
    ''' <summary>
    ''' An ID of -1 and a SmapType of -1 mark a definition that has not yet been assigned. GUIDProp
    ''' starts from Guid.Empty in "N" format, so it is never Nothing.
    ''' </summary>
    Sub New()
        m_IDprop = -1
        m_Name = Nothing
        m_SmapType = -1
        m_bLoaded = False
        m_bDBLoaded = False
        Dim a As System.Guid = System.Guid.Empty
        GUIDProp = a.ToString("N")
    End Sub
    ''' <summary>
    ''' Copies through LoadMe, so UnitClass, the language names and the flags keep their defaults.
    ''' SMAPPropDef shadows LoadMe rather than overriding it, so this constructor always runs the
    ''' base copy.
    ''' </summary>
    Sub New(ByVal ip As Base.I_Property)
        LoadMe(ip)
    End Sub
    Public Function getNew() As Base.I_Property Implements Base.I_Property.getNew
        Return New PropDef
    End Function
    Public Property GUIDProp As String Implements Base.I_Property.GUIDProp
        Get
            Return m_GUID
        End Get
        Set(ByVal Value As String)
            m_GUID = Value
        End Set
    End Property
    Public Property ID As Integer Implements Base.I_Property.ID
        Get
            Return m_IDprop
        End Get
        Set(ByVal Value As Integer)
            m_IDprop = Value
            m_bLoaded = True
        End Set
    End Property
    Public Property Name As String Implements Base.I_Property.Name
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property
    Public Property SmapType As PROP_CLASS Implements Base.I_Property.SmapType
        Get
            Return m_SmapType
        End Get
        Set(ByVal Value As PROP_CLASS)
            m_SmapType = Value
        End Set
    End Property
    Public Function DBLoaded() As Boolean
        Return m_bDBLoaded
    End Function
    Public Function Loaded() As Boolean
        Return m_bLoaded
    End Function
    Public Property UnitClass As AlleVia.Common.Streams.UNIT_CLASS Implements Base.I_Property.UnitClass
        Get
            Return m_UnitClass
        End Get
        Set(ByVal Value As AlleVia.Common.Streams.UNIT_CLASS)
            m_UnitClass = Value
        End Set
    End Property
    ''' <summary>
    ''' Looks up a quick-search alias by the current ID and falls back to Name when none is
    ''' registered.
    ''' </summary>
    Public ReadOnly Property AliasName As String
        Get
            Dim qp As Base.QSearchProp = Base.Settings.QuickSearchInfo.Aliases.GetByID(ID)
            If qp Is Nothing Then
                Return Name
            Else
                Return qp.AliasName
            End If
        End Get
    End Property
    Public Overrides Function ToString() As String
        Dim str As String
        str = m_Name & " ( "
        str = str & m_IDprop.ToString
        str = str & ", SmapType= " & m_SmapType.ToString
        str = str & ") " & vbCrLf
        Return str
    End Function
    ''' <summary>
    ''' The cache index is tested with If idx, so only a non-zero index counts as a hit. A hit
    ''' copies the cached definition once. A miss first gives CUSTOM properties a GUID derived from
    ''' the name, then writes through DBProp, and an SYNC_NEW result marks the object as
    ''' database-loaded. The ID is compared with its value on entry, so ID_Changed fires whichever
    ''' path altered it.
    ''' </summary>
    Public Overridable Sub Synchronize()
        Dim oldID As Integer = ID
        Dim idx As Integer = DBCache.Properties.Find(Me)
        If idx Then
            If Not m_bDBLoaded Then
                LoadMe(DBCache.Properties(idx))
                m_bDBLoaded = True
            End If
        Else
            If SmapType = PROP_CLASS.CUSTOM Then
                GUIDS.DataGuide.dg.AssignCustomGUID(Name, GUIDProp)
            End If
            If DB.DBProp.Synchronize(Me) = SYNCHRONIZE_CMD.SYNC_NEW Then
                m_bDBLoaded = True
            End If
        End If
        If ID <> oldID Then RaiseEvent ID_Changed(oldID, ID)
    End Sub
    ''' <summary>
    ''' Copies only Name, ID, GUID and SmapType, and sets m_bLoaded; UnitClass and the language
    ''' names are left untouched.
    ''' </summary>
    Protected Overridable Sub LoadMe(ByVal p As Base.I_Property)
        m_Name = p.Name
        m_IDprop = p.ID
        m_GUID = p.GUIDProp
        m_SmapType = p.SmapType
        m_bLoaded = True
    End Sub
    ''' <summary>
    ''' Identifies a definition by name and numeric type. For example, Name "Width" with a type
    ''' whose value is 3 gives "NWidth S3". The two-argument overload builds the same key from loose
    ''' values.
    ''' </summary>
    Public Overridable Function getKey() As String
        Return String.Format("N{0} S{1}", Name, CInt(SmapType))
    End Function
    Public Function getKey(ByVal aName As String, ByVal aSmapType As PROP_CLASS) As String
        Return String.Format("N{0} S{1}", aName, CInt(aSmapType))
    End Function
    Friend m_LangStr As Dictionary(Of String, String)
    ''' <summary>
    ''' Created on first access. Keys are "NAME@" followed by the language value, and values are the
    ''' name in that language.
    ''' </summary>
    Friend ReadOnly Property LangStr As Dictionary(Of String, String)
        Get
            If m_LangStr Is Nothing Then
                m_LangStr = New Dictionary(Of String, String)
            End If
            Return m_LangStr
        End Get
    End Property
    Public Function HasLang(ByVal id_lang As Language) As Boolean Implements Base.I_PropertyLang.HasLang
        Return LangStr.ContainsKey("NAME@" & id_lang)
    End Function
    Friend m_lang As Language = Base.DbLanguage
    ''' <summary>
    ''' A language with a stored name replaces Name and becomes current; setting the current
    ''' language again changes nothing. Otherwise the default language is used if it has a stored
    ''' name, and if neither has one, both Name and Lang stay as they were.
    ''' </summary>
    Property Lang As Language Implements Base.I_PropertyLang.Lang
        Get
            Return m_lang
        End Get
        Set(ByVal Value As Language)

            If Me.HasLang(Value) Then
                If Value <> m_lang Then
                    Name = LangStr("NAME@" & Value)
                    m_lang = Value
                End If
            ElseIf Me.HasLang(SMAP6.Base.Settings.DefaultLanguage) Then
                Name = LangStr("NAME@" & SMAP6.Base.Settings.DefaultLanguage)
                m_lang = SMAP6.Base.Settings.DefaultLanguage
            End If

        End Set
    End Property
    ''' <summary>
    ''' The first name stored for a language is kept. A later call for the current language still
    ''' overwrites Name: adding "A" and then "B" for the current language leaves LangStr holding "A"
    ''' while Name is "B".
    ''' </summary>
    Public Sub AddLangName(ByVal cName As String, ByVal id_lang As Language) Implements Base.I_PropertyLang.AddLangName
        If Not HasLang(id_lang) Then LangStr.Add("NAME@" & id_lang, cName)
        If id_lang = m_lang Then Name = cName
    End Sub
    ''' <summary>
    ''' Throws InvalidEnumArgumentException when no name exists for the language, so callers check
    ''' HasLang first.
    ''' </summary>
    Public Function GetLangName(ByVal id_lang As Language) As String Implements Base.I_PropertyLang.GetLangName
        If Not Me.HasLang(id_lang) Then
            Throw New System.ComponentModel.InvalidEnumArgumentException(id_lang.ToString)
        End If
        Return LangStr("NAME@" & id_lang)
    End Function
End Class

''' <summary>
''' Binds a property definition to a category (id_cat) and adds unit, variable, flags and label. Its
''' key and synchronization go by category rather than by name.
''' </summary>
Public Class SMAPPropDef
    Inherits PropDef
    Implements I_SMAPProperty

    Protected m_iD_cat As Integer
    Protected m_Unit As UNIT
    Protected m_Variable As String
    Protected m_CustomUnit As String

    Protected m_Flags As PROP_FLAG = 0
    Protected m_Label As String
    ''' <summary>
    ''' The base constructor runs first; "#" and an id_cat of -2 are the starting values before any
    ''' category is assigned.
    ''' </summary>
    Sub New()
        m_Unit = 0
        m_UnitClass = 0
        Variable = "#"
        id_cat = -2
    End Sub
    Public Shadows Function getNew() As Base.I_SMAPProperty Implements Base.I_SMAPProperty.getNew
        Return New SMAPPropDef
    End Function
    ''' <summary>It must be StdUnit or cUnits(idx). You can use UnitMan functions to find an UNIT from strings</summary>
    Public Property Unit As UNIT Implements Base.I_SMAPProperty.Unit
        Get
            Return m_Unit
        End Get
        Set(ByVal Value As UNIT)
            m_Unit = Value
        End Set
    End Property
    Public Property [CustomUnit] As String Implements Base.I_SMAPProperty.CustomUnit
        Get
            Return m_CustomUnit
        End Get
        Set(ByVal Value As String)
            m_CustomUnit = Value
        End Set
    End Property
    Public Property Variable As String Implements Base.I_SMAPProperty.Variable
        Get
            Return m_Variable
        End Get
        Set(ByVal Value As String)
            m_Variable = Value
        End Set
    End Property
    Public Property id_cat As Integer Implements Base.I_SMAPProperty.id_cat
        Get
            Return m_iD_cat
        End Get
        Set(ByVal Value As Integer)
            m_iD_cat = Value
        End Set
    End Property
    ''' <summary>Returns the name of the unit (etc. meters)</summary>
    Public Overloads Function GetStrUnit() As String
        If Me.UnitClass = UNIT_CLASS.CUSTOM Then Return Me.CustomUnit
        Return UnitMan.UnitToString(Me.UnitClass, Me.Unit)
    End Function
    ''' <summary>
    ''' For example, Name "Length" with unit text "m" gives "Length [m]". VB's = treats Nothing as
    ''' equal to "", so a missing unit also returns the plain name.
    ''' </summary>
    Public ReadOnly Property NameWithUnit As String
        Get
            Dim s As String = GetStrUnit()
            If s = "" Then Return Name
            Return String.Format("{0} [{1}]", Name, s)
        End Get
    End Property
    Overrides Function ToString() As String
        Dim str As String
        str = m_Name & " (" & m_IDprop & ", SmapType= " & m_SmapType.ToString
        str = str & ", iD_cat= " & m_iD_cat
        str = str & ", UnitClass= " & m_UnitClass
        str = str & ", Unit= " & m_Unit
        str = str & ", Variable= " & "'" & m_Variable & "'"
        str = str & ") " & vbCrLf
        Return str
    End Function
    ''' <summary>
    ''' Looks up by category, GUID and name instead of the base cache index. Unlike the base
    ''' version, it neither assigns a custom GUID nor raises ID_Changed.
    ''' </summary>
    Overrides Sub Synchronize()
        Dim p As Base.I_SMAPProperty = DBCache.CatProp.findByID_Cat_PGuidName(id_cat, GUIDProp, Name)
        If Not p Is Nothing Then
            If Not m_bDBLoaded Then
                LoadMe(p)
                m_bDBLoaded = True
            End If
        Else
            If DB.DBProp.Synchronize(Me) = SYNCHRONIZE_CMD.SYNC_NEW Then
                m_bDBLoaded = True
            End If

        End If
    End Sub
    ''' <summary>
    ''' Shadows the base method, so it runs only when the argument is typed as I_SMAPProperty.
    ''' Flags, Label and CustomUnit are not copied.
    ''' </summary>
    Protected Shadows Sub LoadMe(ByVal p As Base.I_SMAPProperty)
        MyBase.LoadMe(p)
        m_iD_cat = p.id_cat
        m_Unit = p.Unit
        m_UnitClass = p.UnitClass
        m_Variable = p.Variable
    End Sub
    ''' <summary>
    ''' Matches the ID_Changed signature so it can handle a base definition's event. Assigning
    ''' through ID also sets m_bLoaded.
    ''' </summary>
    Public Sub OnBasePropIDChanged(ByVal old As Integer, ByVal newid As Integer)
        ID = newid
    End Sub
    ''' <summary>
    ''' Keyed by category and property ID, for example id_cat 4 and ID 12 give "C4 P12". The
    ''' overload takes the property ID first but still writes the category first.
    ''' </summary>
    Public Overrides Function getKey() As String
        Return String.Format("C{0} P{1}", id_cat, ID)
    End Function
    Public Overloads Function getKey(ByVal aid_prop As Integer, ByVal aid_cat As Integer) As String
        Return String.Format("C{0} P{1}", aid_cat, aid_prop)
    End Function
    Public Property Flags As PROP_FLAG Implements Base.I_SMAPProperty.Flags
        Get
            Return m_Flags
        End Get
        Set(ByVal Value As PROP_FLAG)
            m_Flags = Value
        End Set
    End Property
    Public Property Label As String Implements Base.I_SMAPProperty.Label
        Get
            Return m_Label
        End Get
        Set(ByVal Value As String)
            m_Label = Value
        End Set
    End Property
End Class
''' <summary>Value as physical presence in a Document</summary>
Public Class ValueDef
    Implements I_Value
    Protected m_idProp As Integer
    Protected m_Id_doc As Integer
    Protected m_Strval As String
    ''' <summary>
    ''' Two slots, index 0 and 1; the parameterless NumVal reads and writes slot 0.
    ''' </summary>
    Protected m_Numval(1) As Double
    Protected m_ValFormat As VAL_FORMAT
    Protected m_default As Boolean
    ''' <summary>
    ''' Leaves ValFormat and Default at their type defaults. The string constructors set COMMON and
    ''' False explicitly.
    ''' </summary>
    Sub New()
    End Sub
    Sub New(ByVal str As String)
        StrVal = str
        m_ValFormat = VAL_FORMAT.COMMON
        m_default = False
    End Sub
    Sub New(ByVal str As String, ByVal id As Integer)
        m_idProp = id
        StrVal = str
        m_ValFormat = VAL_FORMAT.COMMON
        m_default = False
    End Sub
    Function getNew() As Base.I_Value Implements Base.I_Value.getNew
        Return New ValueDef
    End Function
    Public Property ID_Doc As Integer Implements Base.I_Value.ID_Doc
        Get
            Return m_Id_doc
        End Get
        Set(ByVal Value As Integer)
            m_Id_doc = Value
        End Set
    End Property
    Public Property ID_Prop As Integer Implements Base.I_Value.ID_Prop
        Get
            Return m_idProp
        End Get
        Set(ByVal Value As Integer)
            m_idProp = Value
        End Set
    End Property
    ''' <summary>Return the first number. If Me has only a string value please use the StrVal property instead</summary>
    Public Overloads Property NumVal As Double Implements Base.I_Value.NumVal
        Get
            Return m_Numval(0)
        End Get
        Set(ByVal Value As Double)
            m_Numval(0) = Value
        End Set
    End Property
    ''' <summary>Return the index-value number</summary>
    ''' <param name="index">index must be in 0..1 interval</param>
    Public Overloads Property NumVal(ByVal index As Integer) As Double Implements Base.I_Value.NumVal
        Get
            If index > 1 Then
                Throw New System.ArgumentException("index cannot be greater than 1")
            Else
                Return m_Numval(index)
            End If
        End Get
        Set(ByVal Value As Double)
            If index > 1 Then
                Throw New System.ArgumentException("index cannot be greater than 1")
            Else
                m_Numval(index) = Value
            End If

        End Set
    End Property
    Public Property ValFormat As VAL_FORMAT Implements Base.I_Value.ValFormat
        Get
            Return m_ValFormat
        End Get
        Set(ByVal Value As VAL_FORMAT)
            m_ValFormat = Value
        End Set
    End Property
    Public Property StrVal As String Implements Base.I_Value.StrVal
        Get
            Return m_Strval
        End Get
        Set(ByVal Value As String)
            m_Strval = Value
        End Set
    End Property
    Public ReadOnly Property StrVal(ByVal Formated As Boolean) As String
        Get
            If Formated Then Return FormatStrVal()
            Return m_Strval
        End Get
    End Property
    ''' <summary>
    ''' IDs strictly above VirtualStartPos are virtual, and their offset is read as a VIRTUAL_ID.
    ''' For example, with a start of 1000, ID_Prop 1003 gives offset 3. For the three date IDs,
    ''' StrVal is converted to a file time and shown as a long date; a conversion failure returns
    ''' the raw string.
    ''' </summary>
    Private Function FormatStrVal() As String
        Dim vp As VIRTUAL_ID
        Dim enumf As Integer = ID_Prop - Cache.StdProperties.VirtualStartPos
        If ID_Prop > Cache.StdProperties.VirtualStartPos Then
            vp = enumf
            Select Case vp
                Case VIRTUAL_ID.DT_CREATION, VIRTUAL_ID.DT_MODIFY, VIRTUAL_ID.DT_REVISION
                    Try
                        Return Date.FromFileTimeUtc(StrVal).ToLongDateString
                    Catch ex As Exception
                        Return StrVal
                    End Try
                Case Else
                    Return StrVal
            End Select
        Else
            Return StrVal
        End If
    End Function
    ''' <summary>
    ''' Reading is allowed only in COMMON format and throws NotSupportedException otherwise; writing
    ''' always resets the format to COMMON.
    ''' </summary>
    Public Property Value() As String
        Get
            If ValFormat <> VAL_FORMAT.COMMON Then Throw New System.NotSupportedException
            Return m_Strval
        End Get
        Set(ByVal Value As String)
            m_Strval = Value
            ValFormat = VAL_FORMAT.COMMON
        End Set
    End Property
    ''' <summary>
    ''' Combines property and document IDs, for example 12 and 7 give "12@7".
    ''' </summary>
    Shared Function getKey(ByVal id_prop As Integer, ByVal id_Doc As Long) As String
        Return id_prop.ToString & "@" & id_Doc.ToString
    End Function
    Public Property [Default] As Boolean Implements Base.I_Value.Default
        Get
            Return m_default
        End Get
        Set(ByVal Value As Boolean)
            m_default = Value
        End Set
    End Property
    Overrides Function ToString() As String
        Dim s As String
        s &= "{ iValue : " & vbCrLf
        s &= "iD_Prop= " & m_idProp
        s &= ", StrVal= " & "'" & m_Strval & "'"
        s &= ", NumVal= {" & m_Numval(0) & ", " & m_Numval(1) & "}"
        s &= ", ValFormat= " & m_ValFormat
        s &= "} " & vbCrLf
        Return s
    End Function
End Class

End Namespace
