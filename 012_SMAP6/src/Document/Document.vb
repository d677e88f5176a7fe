' Represents one document as a detached row made by the cached dsDoc document table, plus a set of
' property values, and exposes it for display and for property reports. Most properties read and
' write row columns directly, by index for path, revision, version and status. The row is the
' stored state, and the setters keep m_Rev, m_Ver, mGUIDVer and the name parts in step with it.
' Property values live in a PropMan that is created on demand and whose value changes are raised
' again as DataChange. The Fill overloads copy those values into a report DataTable of one of two
' typed shapes, and Upload writes edited text and numbers back.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Data

Imports SMAP6.Base
Imports SMAP6.Base.DBO
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.DBO

Namespace Document
Partial Public Class Document
    Implements I_Document, I_DocDisplay, IDisposable, I_ReportableUpdate

#Region "Members"
    ''' <summary>
    ''' Looked up once, when the class is first used, from the shared LRS instance under the key
    ''' strNone.
    ''' </summary>
    Public Shared DISPLAY_NONE As String = AlleVia.Common.Singleton(Of LRS).Instance("strNone", "#<strNone>")

    ''' <summary>
    ''' Holds the stored fields: column 0 is the file path, 4 the revision, 5 the version and 6 the
    ''' status. Val uses DOCATTRIB values as column indexes into this row.
    ''' </summary>
    Protected m_Row As dsDoc.DocRow
    ''' <summary>
    ''' Set True only when FilePath is given the exact marker string compared in its setter.
    ''' </summary>
    Protected m_CadActDoc As Boolean
    Protected m_FilenameWE As String ' Csak a kiterjesztés nélküli fájlmév.
    Protected m_Ext As String
    Protected m_Rev As SmapVersion
    Protected m_Ver As SmapVersion

    ''' <summary>
    ''' Any value change of any property is passed on as one DataChange with no property id.
    ''' </summary>
    Protected Sub onPropManValChange(id_prop As Integer)
        RaiseEvent DataChange()
    End Sub

#End Region

#Region "Public I_Document implementation"
    ''' <summary>
    ''' Interface view of Properties. Both create the same PropMan lazily and hook its change event
    ''' only at that moment.
    ''' </summary>
    Private ReadOnly Property _Props As I_PropMan Implements I_Document.Properties
        Get
            If m_Props Is Nothing Then
                m_Props = New PropMan
                AddHandler m_Props.PropValChange, AddressOf onPropManValChange
            End If
            Return m_Props
        End Get
    End Property
    Public ReadOnly Property Properties As PropMan
        Get
            If m_Props Is Nothing Then
                m_Props = New PropMan
                AddHandler m_Props.PropValChange, AddressOf onPropManValChange
            End If
            Return m_Props
        End Get
    End Property
    ''' <summary>
    ''' The constructors chain to the protected one, which builds the row and defaults before the
    ''' path or the property definitions are applied.
    ''' </summary>
    Sub New(ByVal aFilePath As String, ByVal PropDef As I_PropArray)
        Me.New(PropDef)
        FilePath = aFilePath
    End Sub

    Sub New(ByVal aFilePath As String)
        Me.New()
        FilePath = aFilePath
    End Sub

    ''' <summary>
    ''' PropDef must really be a PropsDict, or CType throws.
    ''' </summary>
    Sub New(ByRef PropDef As I_PropArray)
        Me.New()
        m_Props = New PropMan(CType(PropDef, PropsDict))
    End Sub

    ''' <summary>
    ''' Field initializers have already run at this point, so mGUIDVer is GUIDVer.EMPTY when the
    ''' Version setter reads its GUID. ID, category and status start at -1, and LinkFN starts at
    ''' "#".
    ''' </summary>
    Protected Sub New()
        m_Row = Cache.dsDocR.NewDocRow
        ID = -1
        ID_Cat = -1
        StatusID = CType(-1, STATUS)
        Revision = New SmapVersion
        Version = New SmapVersion
        m_Row.LinkFN = "#"
    End Sub


    ''' <summary>
    ''' Releases the row and the cached versions. After this, any property that touches the row
    ''' fails, so the document must not be used again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        mGUIDVer = Nothing
        Revision = Nothing
        m_Row = Nothing
    End Sub

    Public Property Extension() As String Implements I_Document.Extension
        Get
            Return m_Ext
        End Get
        Set(ByVal Value As String)
            m_Ext = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter always inserts the dot, so a document without an extension reads as "name.". The
    ''' setter replaces only the name part and leaves Extension and FilePath as they are.
    ''' </summary>
    Public Property FileName() As String Implements I_Document.FileName
        Get
            Return m_FilenameWE & "." & Extension
        End Get
        Set(ByVal Value As String)
            m_FilenameWE = FileServer.GetFileNameWithoutExtension(Value)
        End Set
    End Property

    Public Property FileNameWE() As String Implements I_Document.FileNameWE
        Get
            Return m_FilenameWE
        End Get
        Set(ByVal Value As String)
            m_FilenameWE = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes column 0 only, without updating the name, extension or CAD flag, so FileName may no
    ''' longer match FilePath.
    ''' </summary>
    Public Sub SetFilePathOnly(ByVal file As String)
        m_Row(0) = file
    End Sub

    ''' <summary>A teljes elérési utat adja vissza, bele értve a fájlnevet.</summary>
    Public Overridable Property FilePath() As String Implements I_Document.FilePath
        Get
            Return CType(m_Row(0), String)
        End Get
        Set(ByVal Value As String)
            ' A normal path is also split into name and extension. The marker string is stored as
            ' it is and keeps the previous name and extension.
            If Value <> "@#$%^&\\\\\$%//" Then
                m_Row(0) = Value
                m_FilenameWE = FileServer.GetFileNameWithoutExtension(Value)
                Extension = FileServer.GetExtensionName(Value)
                m_CadActDoc = False
            Else
                m_Row(0) = Value
                m_CadActDoc = True
            End If
        End Set
    End Property

    Public Property GUIDDoc() As String Implements I_Document.GUIDDoc
        Get
            Return m_Row.aGUID
        End Get
        Set(ByVal Value As String)
            m_Row.aGUID = Value
            ' The cached pair keeps its version and takes the new GUID.
            mGUIDVer = New GUIDVer(Value, mGUIDVer.Version)
        End Set
    End Property

    Public Overridable Property ID() As Integer Implements I_Document.ID
        Get
            Return m_Row.id_doc
        End Get
        Set(ByVal Value As Integer)
            m_Row.id_doc = Value
        End Set
    End Property

    ' ''' <summary>Az osztály azonosító kiolvasása, beállítása.</summary>
    Public Overridable Property ID_Cat() As Integer Implements I_Document.ID_Cat
        Get
            Return m_Row.id_cat
        End Get
        Set(ByVal Value As Integer)
            m_Row.id_cat = Value
        End Set
    End Property

    ''' <summary>
    ''' The row is the source: if column 4 was changed elsewhere, for example through Val, the
    ''' cached object is reloaded from it on the next read.
    ''' </summary>
    Public Overridable Property Revision() As SmapVersion Implements I_Document.Revision
        Get
            If m_Rev.ToInteger <> CType(m_Row.Item(4), Integer) Then
                m_Rev.FromInteger(CType(m_Row(4), Integer))
            End If
            Return m_Rev
        End Get
        Set(ByVal Value As SmapVersion)
            ' Assigning Nothing leaves column 4 as it was.
            If Value IsNot Nothing Then
                m_Row(4) = Value.ToInteger
            End If
            m_Rev = Value
        End Set
    End Property
    Private mGUIDVer As GUIDVer = GUIDVer.EMPTY

    Public Overridable Property StatusID() As STATUS Implements I_Document.StatusID
        Get
            Return CType(m_Row.Item(6), STATUS)
        End Get
        Set(ByVal Value As STATUS)
            m_Row.Item(6) = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same row-first sync as Revision, on column 5. The setter also rebuilds mGUIDVer
    ''' with the new version, so GUIDVer and Version agree.
    ''' </summary>
    Public Overridable Property Version() As SmapVersion Implements I_Document.Version
        Get
            If m_Ver.ToInteger <> CType(m_Row.Item(5), Integer) Then
                m_Ver.FromInteger(CType(m_Row(5), Integer))
            End If
            Return m_Ver
        End Get
        Set(ByVal Value As SmapVersion)
            If Value IsNot Nothing Then
                m_Row(5) = Value.ToInteger
            End If
            m_Ver = Value
            mGUIDVer = New GUIDVer(mGUIDVer.GUID, Value)
        End Set
    End Property
#End Region

#Region "Non-Public Functions, ha kellenek..."

    ''' <summary>Use this method if you want to get a function performing as a clone. Good for all inherited documents.</summary>
    Public Function getNew() As I_Document
        ' Always creates a plain Document with default values, whatever the runtime type of this
        ' instance, and copies nothing from it.
        Return New Document()
    End Function

#End Region

#Region "I_DocDisplay Implementation"


    ''' <summary>
    ''' Reads go straight to the row. Writes for path, GUID, version and category go through the
    ''' matching properties, so the cached name parts and the GUID/version pair stay in step. Any
    ''' other attribute is written to the row unchanged.
    ''' </summary>
    Property Val(attrib As DOCATTRIB) As Object Implements I_DocDisplay.Val
        Get
            Return m_Row(attrib)
        End Get
        Set(Value As Object)
            Select Case attrib
                Case DOCATTRIB.FILEPATH
                    FilePath = CStr(Value)
                Case DOCATTRIB.GUID
                    GUIDVer = New GUIDVer(CType(Value, String), mGUIDVer.Version)
                Case DOCATTRIB.VERS
                    GUIDVer = New GUIDVer(mGUIDVer.GUID, CInt(Value))
                Case DOCATTRIB.ID_KATEG
                    ID_Cat = CInt(Value)
                Case Else
                    m_Row(attrib) = Value
            End Select
        End Set
    End Property

    Property GUIDVer As GUIDVer Implements I_DocDisplay.GUIDVer, I_Document.GUIDVer
        Get
            Return mGUIDVer
        End Get
        Set(value As GUIDVer)
            ' Nothing is ignored. Otherwise the GUID and version go into the row and into both
            ' caches, so GUIDDoc, Version and this property agree.
            If value IsNot Nothing Then
                m_Row.aGUID = value.GUID
                m_Row(5) = value.Version.ToInteger
                mGUIDVer = value
                m_Ver = value.Version
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' With Settings.PFA on, statuses 4 to 59 map to review aliases at index status − 3: status 5
    ''' looks up alias 2, and an index beyond the alias count gives Unknown. A blank alias falls
    ''' through to the normal status text, and an error while reading it gives the InWork text
    ''' followed by the index. Without PFA, a document with a category shows GENERATED or
    ''' NOT_GENERATED as stored. Otherwise it shows GENERATED if its file exists and NotExists if
    ''' not. A document without a category shows Unknown.
    ''' </summary>
    Public Overridable Function DisplayStatus() As String
        Dim ST As String
        If Settings.PFA Then
            If Me.StatusID >= 4 And Me.StatusID < 60 Then
                Dim i As Integer = CInt(Me.StatusID) - 3
                If i > Settings.ReviewAliases.Count Then
                    Return StatusResolver.GetStatus(STATUS.Unknown)
                Else
                    Try
                        If CStr(Settings.ReviewAliases(i)) <> "" Then Return CStr(Settings.ReviewAliases(i))
                    Catch ex As Exception
                        Return StatusResolver.GetStatus(STATUS.InWork) & " " & i
                    End Try
                End If
            End If
            ST = StatusResolver.GetStatus(Me.StatusID)
        Else
            If ID_Cat > 0 Then
                If StatusID = STATUS.GENERATED Or StatusID = STATUS.NOT_GENERATED Then
                    ST = StatusResolver.GetStatus(StatusID)
                ElseIf FileServer.FileExists(Me.FilePath) Then
                    ST = StatusResolver.GetStatus(STATUS.GENERATED)
                Else
                    ST = StatusResolver.GetStatus(STATUS.NotExists)
                End If
            Else
                ST = StatusResolver.GetStatus(STATUS.Unknown)
            End If
        End If
        Return ST
    End Function

    Public Overridable Function DisplayPriority() As String
        Return " "
    End Function

    Public Overridable Function DisplayPath() As String Implements I_DocDisplay.DisplayPath
        Return FilePath
    End Function

    Public Overridable Function DisplayExtension() As String
        Return Me.Extension
    End Function
    Public Overridable Function DisplayFileName() As String
        Return Me.FileName
    End Function
    Public Overridable Function DisplayFileNameWE() As String
        Return Me.FileNameWE
    End Function

    Public Overridable Function DisplayRevision() As String
        Return Me.Revision.ToString
    End Function

    Public Overridable Function DisplayVersion() As String
        ' Taken from the GUID/version pair, while DisplayRevision uses Revision.
        Return Me.GUIDVer.Version.ToString
    End Function

    Public Overridable Function RealPartName() As String
        Return "#"
    End Function

    ''' <summary>
    ''' Follows DisplayPath, so a subclass that overrides DisplayPath changes both.
    ''' </summary>
    Public Overridable Function ViewPath() As String
        Return Me.DisplayPath()
    End Function

    ' This function is here because DBCache.Dictionary is not available in Base
    Public Shared Function IsReportableProp(propName As String) As Boolean
        ' An empty name counts as reportable. The listed names are matched case-insensitively and
        ' are never shown in reports.
        If Len(propName) = 0 Then Return True
        Select Case propName.ToUpper
            Case "ORGANIZER", "USERGUID", "KRONESMASTREAM", "ASMSTREAM", "CSSTREAM", "MASTREAM"
                Return False
            Case Else
                Return True
        End Select
    End Function

    Private mHideInvisibleChars As Boolean = False
    <DefaultValue(False)>
    Public Property HideInvisibleChars As Boolean
        Get
            Return mHideInvisibleChars
        End Get
        Set(value As Boolean)
            mHideInvisibleChars = value
        End Set
    End Property

    ''' <summary>
    ''' True when the category-property entry exists and the two low bits of its flags are exactly
    ''' binary 10. Flags 6 gives 6 And 3 = 2, so the property is invisible, while Flags 3 gives 3
    ''' and the property is shown.
    ''' </summary>
    Public Function IsInvisibleChar(id_prop As Integer) As Boolean
        Return (DBCache.CatProp.Contains(ID_Cat, id_prop) _
                AndAlso (CInt(DBCache.CatProp(ID_Cat, id_prop).Flags) And 3) = 2)
    End Function

#Region "I_Reportable Implementation"

    Public Event DataChange() Implements SMAP6.Base.I_Reportable.DataChange


    Protected Sub OnDataChange()
        RaiseEvent DataChange()
    End Sub

    ''' <summary>
    ''' Rebuilds dt from scratch on each call, one row per property id. The Else branch below is
    ''' therefore reached only when Properties yields the same id twice, and then it just refreshes
    ''' the value text.
    ''' </summary>
    Protected Overloads Sub Fill(ByRef dt As dsPropRep.PropValDataTable, Pfilter As PropertyIDList, Dfilter As DocAttribList, FilterChanged As Boolean, units As Boolean, RemoveC As Boolean, SortCOl As Integer)
        dt.Clear()
        For Each PTM As PropValTwin In Properties
            ' Hidden properties are skipped only in this report shape; the edit-table Fill shows
            ' them.
            If mHideInvisibleChars AndAlso IsInvisibleChar(PTM.Id_prop) Then
                Continue For
            End If
            ' An empty filter means every property is shown.
            If Pfilter.Count = 0 Or Pfilter.Contains(PTM.Id_prop) Then
                If Not dt.Rows.Contains(PTM.Id_prop) Then
                    If IsReportableProp(PTM.Name) Then
                        Dim row = dt.NewPropValRow
                        row.id_prop = PTM.Id_prop
                        ' A quick-search alias, when one is defined, replaces the property's own
                        ' name in the row.
                        Dim qsp = Settings.QuickSearchInfo.Aliases.GetByID(PTM.Id_prop)
                        If qsp Is Nothing Then
                            row.Name = PTM.Name
                        Else
                            row.Name = qsp.AliasName
                        End If
                        row.Smap_type = CInt(PTM.SmapTyp)
                        row.StrVal = PTM.strValForm
                        If PTM.SmapTyp = PROP_CLASS.SMAPVAR Or PTM.SmapTyp = PROP_CLASS.SMAP Or PTM.SmapTyp = PROP_CLASS.SMAPINT Then
                            'kérni kell az alapján a label-t.
                            Try
                                ' Label and unit come from the category's property definition. If
                                ' that lookup or the formatting throws, the row is still added
                                ' with the value alone.
                                Dim cpi As I_SMAPProperty = DBCache.CatProp(Me.ID_Cat, PTM.Id_prop)
                                If Not IsDBEmpty(cpi.Label) Then row.Label = cpi.Label
                                If units Then
                                    Dim UAP As String = ""
                                    ' No unit is appended to a NUMSTR value.
                                    If PTM.ValFormat <> VAL_FORMAT.NUMSTR Then
                                        If cpi.UnitClass = UNIT_CLASS.CUSTOM Then
                                            UAP = cpi.CustomUnit
                                        Else
                                            UAP = UnitMan.UnitToString(cpi.UnitClass, cpi.Unit)
                                        End If
                                        If UAP <> "" Then
                                            ' Example: value "50" with unit text "mm" becomes "50
                                            ' mm". An empty unit string adds nothing.
                                            row.StrVal &= " " & UAP
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                        dt.AddPropValRow(row)
                    End If
                Else
                    Dim row = dt.FindByid_prop(PTM.Id_prop)
                    row.StrVal = PTM.strValForm
                    If PTM.SmapTyp = PROP_CLASS.SMAPVAR Or PTM.SmapTyp = PROP_CLASS.SMAP Or PTM.SmapTyp = PROP_CLASS.SMAPINT Then
                        'kérni kell az alapján a label-t.
                        Try
                            Dim cpi As I_SMAPProperty = DBCache.CatProp(Me.ID_Cat, PTM.Id_prop)
                            If Not IsDBEmpty(cpi.Label) Then row.Label = cpi.Label
                            If units Then
                                Dim UAP As String = ""
                                If PTM.ValFormat <> VAL_FORMAT.NUMSTR Then
                                    If cpi.UnitClass = UNIT_CLASS.CUSTOM Then
                                        UAP = cpi.CustomUnit
                                    Else
                                        UAP = UnitMan.UnitToString(cpi.UnitClass, cpi.Unit)
                                    End If
                                    If UAP <> "" Then
                                        row.StrVal &= " " & UAP
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        Next
        ' Marks all rows unchanged, so later edits can be told apart from what Fill produced.
        dt.AcceptChanges()
        dt.DefaultView.Sort = "smap_type,name"
    End Sub

    ''' <summary>
    ''' Unlike the other Fill, this one keeps and refreshes existing rows instead of rebuilding the
    ''' edit table. It first removes rows outside the filter, or, with an empty filter, rows whose
    ''' property the document no longer has.
    ''' </summary>
    Protected Overloads Sub Fill(ByRef dt As dsPropEditRep.PropValDataTable, Pfilter As PropertyIDList, Dfilter As DocAttribList, FilterChanged As Boolean)
        If Pfilter.Count > 0 Then
            ' Runs from the end, so removing a row does not shift rows not yet checked.
            For i = dt.Count - 1 To 0 Step -1
                If Not Pfilter.Contains(dt.Item(i).id_prop) Then
                    dt.Rows.Remove(dt.Rows(i))
                End If
            Next
        Else
            For i = dt.Rows.Count - 1 To 0 Step -1
                If Not Properties.Has(dt.Item(i).id_prop) Then
                    dt.Rows.Remove(dt.Rows(i))
                End If
            Next
        End If

        For Each PTM As PropValTwin In Properties
            If Pfilter.Count = 0 Or Pfilter.Contains(PTM.Id_prop) Then
                If Not dt.Rows.Contains(PTM.Id_prop) Then
                    If IsReportableProp(PTM.Name) Then
                        Dim row = dt.NewPropValRow
                        row.id_prop = PTM.Id_prop
                        row.Name = PTM.Name
                        row.Smap_Type = CInt(PTM.SmapTyp)
                        If PTM.SmapTyp = PROP_CLASS.SMAPVAR Or PTM.SmapTyp = PROP_CLASS.SMAP Or PTM.SmapTyp = PROP_CLASS.SMAPINT Then
                            'kérni kell az alapján a label, bConst, unit-ot.
                            Try
                                ' If this lookup throws, the new row is added without value text,
                                ' constant flag or unit.
                                Dim cpi As I_SMAPProperty = DBCache.CatProp(Me.ID_Cat, PTM.Id_prop)
                                ' A SMAPVAR property shows its variable expression and is marked
                                ' not constant. SMAP and SMAPINT show the value and are marked
                                ' constant.
                                If PTM.SmapTyp = PROP_CLASS.SMAPVAR Then
                                    row.bConst = False
                                    row.StrVal = cpi.Variable
                                Else
                                    row.bConst = True
                                    row.StrVal = PTM.strValForm
                                End If
                                ' Both the unit class and the unit text are filled. Custom units
                                ' use the category's own text.
                                row.UnitClass = UnitMan.UnitClassToString(cpi.UnitClass)
                                If cpi.UnitClass = UNIT_CLASS.CUSTOM Then
                                    row.Unit = cpi.CustomUnit
                                Else
                                    row.Unit = UnitMan.UnitToString(cpi.UnitClass, cpi.Unit)
                                End If
                            Catch ex As Exception
                            End Try
                        Else
                            row.StrVal = PTM.strValForm
                        End If
                        dt.AddPropValRow(row)
                    End If
                Else
                    Dim row = dt.FindByid_prop(PTM.Id_prop)
                    row.Smap_Type = CInt(PTM.SmapTyp)
                    If PTM.SmapTyp = PROP_CLASS.SMAPVAR Or PTM.SmapTyp = PROP_CLASS.SMAP Or PTM.SmapTyp = PROP_CLASS.SMAPINT Then
                        'kérni kell az alapján a label, bConst, unit-ot.
                        Try
                            Dim cpi As I_SMAPProperty = DBCache.CatProp(Me.ID_Cat, PTM.Id_prop)
                            If PTM.SmapTyp = PROP_CLASS.SMAPVAR Then
                                row.bConst = False
                                row.StrVal = cpi.Variable
                            Else
                                row.bConst = True
                                row.StrVal = PTM.strValForm
                            End If
                            row.UnitClass = UnitMan.UnitClassToString(cpi.UnitClass)
                            If cpi.UnitClass = UNIT_CLASS.CUSTOM Then
                                row.Unit = cpi.CustomUnit
                            Else
                                row.Unit = UnitMan.UnitToString(cpi.UnitClass, cpi.Unit)
                            End If
                        Catch ex As Exception
                        End Try
                    Else
                        row.StrVal = PTM.strValForm
                    End If
                End If
            End If
        Next
        dt.AcceptChanges()
        ' Sorted by id rather than by name, unlike the report shape.
        dt.DefaultView.Sort = "smap_type,id_prop"
    End Sub

    ''' <summary>"0". overload of Fill(2)</summary>
    Friend Overloads Sub Fill(ByRef dt As DataTable, Pfilter As PropertyIDList, Dfilter As DocAttribList, FilterChanged As Boolean, units As Boolean, RemoveC As Boolean, SortCOl As Integer) Implements I_Reportable.Fill
        ' The table's type picks the overload: a dsPropRep table goes to the report Fill, and
        ' anything else reaches the edit Fill after the first cast throws. Any exception from the
        ' report Fill also leads to the second attempt, and if that fails too the call returns
        ' with no error.
        Try
            Dim tempdt As dsPropRep.PropValDataTable = CType(dt, dsPropRep.PropValDataTable)
            Fill(tempdt, Pfilter, Dfilter, FilterChanged, units, RemoveC, SortCOl)
        Catch ex As Exception
            Try
                Dim tempdt As dsPropEditRep.PropValDataTable = CType(dt, dsPropEditRep.PropValDataTable)
                Fill(tempdt, Pfilter, Dfilter, FilterChanged)
            Catch ex2 As Exception
                Exit Sub
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Only report-shaped tables are accepted; any other table is ignored. For each row whose
    ''' property the document has, the text and both numbers are written back. Rows for other
    ''' properties are skipped.
    ''' </summary>
    Friend Sub Upload(DT As DataTable) Implements I_ReportableUpdate.Upload
        Dim dT2 As dsPropRep.PropValDataTable
        Try
            dT2 = CType(DT, dsPropRep.PropValDataTable)
        Catch ex As Exception
            Exit Sub
        End Try

        For Each ROW In dT2
            If Properties.Has(ROW.id_prop) Then
                Properties.item(ROW.id_prop).StrVal = ROW.StrVal
                Properties.item(ROW.id_prop).NumVal(0) = ROW.Num_1
                Properties.item(ROW.id_prop).NumVal(1) = ROW.Num_2
            End If
        Next
    End Sub

#End Region

    Public Overrides Function ToString() As String
        ' Calls DisplayStatus, so depending on the mode it may read settings or check the file on
        ' disk.
        Dim s As String = "ID=" & ID & ", Filepath=" & FilePath & ", Status=" & DisplayStatus() & ", ID_cat=" & ID_Cat & ", Revision=" & Revision.ToString & ", Version=" & GUIDVer.Version.ToString & " } " & vbCrLf
        Return s
    End Function

    ''' <summary>
    ''' Releases the property bindings but keeps the row. DocArray.Clear calls it for each stored
    ''' document.
    ''' </summary>
    Friend Sub Clear()
        Properties.Unbind()
    End Sub

    ''' <summary>
    ''' A plain flag with no nesting count: one EndUpdate after two BeginUpdate calls already clears
    ''' it.
    ''' </summary>
    Public Overridable Sub BeginUpdate()
        m_DuringUpdate = True
    End Sub

    Public Overridable Sub EndUpdate()
        m_DuringUpdate = False
    End Sub
End Class
End Namespace
