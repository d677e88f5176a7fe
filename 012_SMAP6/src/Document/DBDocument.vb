' Keeps a file document's record and property values in step with a database: a row (m_Row) holds
' the part name, source path, priority and variant, and DB.DBDoc and DB.DBProp read and write it.
' Synchronize is the registration path: DB_Update checks the files and resets stale properties,
' file properties are read when needed, the user-name property is set, BeforeRegistate may cancel,
' then the row and property values are written and AfterRegistrate fires. The flags m_dbloaded and
' m_dbPropsDefLoaded record what has been loaded; reads, writes and DB_Delete set and clear them.
' Link and reference walks pass one document array down their recursion.
Imports System.IO
Imports System.Diagnostics.CodeAnalysis
Imports SMAP6.Base
Imports AlleVia.Base
Imports AlleVia
Namespace Document
    Partial Public Class DBDocument
        Inherits FileDocument
        Implements I_SMAPDocument, I_ReferenceHolder
        ''' <summary>
        ''' Raised with the previous ID whenever a DB read by ID or a DB write leaves the document
        ''' with a different ID.
        ''' </summary>
        Public Event ID_Changed As I_SMAPDocument.ID_ChangedEventHandler Implements I_SMAPDocument.ID_Changed

        ''' <summary>
        ''' abort is ByRef so a handler can cancel Synchronize, but the cancel only counts when
        ''' m_AfterGener is False.
        ''' </summary>
        Delegate Sub  BeforeRegistateEventHandler(ByRef abort As Boolean, ByRef d As DBDocument)
        Public Event BeforeRegistate As BeforeRegistateEventHandler

        ''' <summary>
        ''' Raised by Synchronize after the row and the property values have been written.
        ''' </summary>
        Delegate Sub AfterRegistrateEventHandler(ByVal d As DBDocument)
        Public Event AfterRegistrate As AfterRegistrateEventHandler

        ''' <summary>
        ''' Set from the result of each DB_Read, forced True after Synchronize and cleared by
        ''' DB_Delete; when False, CheckDBload resolves the ID again from the file path.
        ''' </summary>
        Protected m_dbloaded As Boolean = False
        ''' <summary>
        ''' True once property values were read from or written to the DB; DB_Update clears it
        ''' together with the properties.
        ''' </summary>
        Protected m_dbPropsDefLoaded As Boolean = False
        ''' <summary>
        ''' Attribute set used by DB_Read(ID) and DB_Read(path); the parameterless DB_Read always
        ''' uses Core.DocAll instead.
        ''' </summary>
        Protected DocAtt As DOCATTRIB() = Core.DocAll
        Protected m_lang As AlleVia.Common.Language = Core.DbLanguage
#Region "Langs"
        ''' <summary>
        ''' Created on first access; keys are "PARTNAME@" followed by CStr of the language, values
        ''' are part names.
        ''' </summary>
        Friend ReadOnly Property LangStr As Dictionary(Of String, String)
            Get
                If m_LangStr Is Nothing Then
                    m_LangStr = New Dictionary(Of String, String)
                End If
                Return m_LangStr
            End Get
        End Property
        ''' <summary>
        ''' Checks m_LangStr rather than LangStr, because reading LangStr would create an empty
        ''' dictionary; with no dictionary only the DB language counts as present.
        ''' </summary>
        Public Function HasLang(ByVal id_lang As AlleVia.Common.Language) As Boolean
            If m_LangStr Is Nothing Then
                Return id_lang = Core.DbLanguage
            Else
                Return LangStr.ContainsKey("PARTNAME@" & CStr(id_lang))
            End If
        End Function
        Public Property Lang As AlleVia.Common.Language Implements I_SMAPDocument.Lang
            Get
                Return m_lang
            End Get
            Set
                ' Switches to the requested language only if a name is stored for it, else falls
                ' back to Settings.DefaultLanguage if that has one; if neither does, or no name
                ' was ever added, the set is silently ignored and Lang keeps its old value.
                If m_LangStr IsNot Nothing AndAlso HasLang(Value) Then
                    PartName = LangStr(("PARTNAME@" & CStr(Value)))
                    m_lang = Value
                    Return
                End If
                If m_LangStr IsNot Nothing AndAlso HasLang(Settings.DefaultLanguage) Then
                    PartName = LangStr(("PARTNAME@" & CStr(Settings.DefaultLanguage)))
                    m_lang = Settings.DefaultLanguage
                End If
            End Set
        End Property
        ''' <summary>
        ''' The first name added for a language wins and later ones are dropped, but for the DB
        ''' language the row's part name is overwritten on every call.
        ''' </summary>
        Public Sub AddLang(aPartname As String, id_lang As AlleVia.Common.Language)
            If Not LangStr.ContainsKey("PARTNAME@" & CStr(id_lang)) Then
                LangStr.Add(("PARTNAME@" & CStr(id_lang)), aPartname)
            End If
            If id_lang = Core.DbLanguage Then
                m_Row.PartName = aPartname
            End If
        End Sub
#End Region
#Region "Load and instantiation"
        Public ReadOnly Property DB_Loaded As Boolean
            Get
                Return m_dbloaded
            End Get
        End Property
        Public ReadOnly Property DB_PropsLoaded As Boolean
            Get
                Return m_dbPropsDefLoaded
            End Get
        End Property
        ''' <summary>
        ''' Every constructor runs InitDoc after the base constructor, so the row starts with the
        ''' same placeholder values.
        ''' </summary>
        Public Sub New(PropDef As I_PropArray)
            MyBase.New(PropDef)
            InitDoc()
        End Sub
        Public Sub New(aFilepath As String)
            MyBase.New(aFilepath)
            InitDoc()
        End Sub
        Public Sub New(aFilepath As String, PropDef As I_PropArray)
            MyBase.New(aFilepath, PropDef)
            InitDoc()
        End Sub
        Public Sub New()
            MyBase.New()
            InitDoc()
        End Sub
        ''' <summary>
        ''' Gives the part name, source path and row columns 11 and 12 the placeholder "#", variant
        ''' -1, priority 0 and an empty GUIDVer before any DB read fills them.
        ''' </summary>
        Protected Sub InitDoc()
            PartName = "#"
            Revision.FromInteger(0)
            SourceFP = "#"
            VariantID = -1
            PriorityID = 0
            m_Row(11) = "#"
            m_Row(12) = "#"
            GUIDVer = Base.GUIDVer.EMPTY
        End Sub

#End Region
#Region "DocRec Reflection: Includes Base.Partname vs SMAPRec.Partname"
        ''' <summary>
        ''' Only new documents, documents implicitly under change, or ones with ID_Cat above 0
        ''' return the stored row name; the setter always writes the row, so for other states a set
        ''' name is not what the getter returns.
        ''' </summary>
        Public Property PartName As String Implements I_SMAPDocument.PartName
            Get
                If StatusID = STATUS.Implicitly_under_change Or StatusID = STATUS.New_document Or ID_Cat > 0 Then
                    Return CStr(m_Row(1))
                Else
                    ' Other states take the name from a property chosen in Settings; an empty
                    ' value or any exception falls back to the file name of DisplayPath.
                    Try
                        Dim Partn As String = ""
                        ' eStandard reads a standard property; every other setting reads a custom
                        ' one.
                        If Settings.DisplayPartNameFrom = Settings.eDisplayPartNameFrom.eStandard Then
                            Partn = Properties(Settings.DisplayPartNameFromStandard).StrVal
                            If Partn = "" Then
                                Return Base.FileServer.GetFileName(DisplayPath)
                            Else
                                Return Partn
                            End If
                        End If
                        Partn = Properties.Custom(Settings.DisplayPartNameFromCustom)
                        If Partn = "" Then
                            Return Base.FileServer.GetFileName(DisplayPath)
                        Else
                            Return Partn
                        End If
                    Catch ex As Exception
                        Return Base.FileServer.GetFileName(DisplayPath)
                    End Try
                End If
            End Get
            Set(Value As String)
                m_Row(1) = Value
            End Set
        End Property
        ''' <summary>
        ''' Stored in row column 7; the value is formatted for display by DisplayPriority.
        ''' </summary>
        Property PriorityID As Integer Implements I_SMAPDocument.PriorityID

            Get
                Return m_Row(7)
            End Get
            Set
                m_Row(7) = Value
            End Set
        End Property

        Overloads Property SourceFP As String
            Get
                ' A null source path triggers a narrow DB read of just that attribute when the
                ' document came from the DB; a document never loaded returns "" instead.
                If m_Row.IsSourceFilepathNull Then
                    If DB_Loaded Then
                        'When Status, Type, SourceFP not loaded and needed..
                        DB_Read(New DOCATTRIB() {DOCATTRIB.SourceFilepath})
                    Else
                        Return ""
                    End If
                End If
                Return CStr(m_Row(3))
            End Get
            Set
                ' Stored in row column 3.
                m_Row(3) = Value
            End Set
        End Property
        ''' <summary>
        ''' POS ID in environment products
        ''' </summary>
        Property VariantID As Integer
            Get
                ' Stored in row column 10; InitDoc sets -1.
                Return m_Row(10)
            End Get
            Set
                m_Row(10) = Value
            End Set
        End Property

#End Region
#Region "Database access"
        'Main aim of DBDoc (not the aim of file DOC) is to read Properties as quickly as possible
        'so its reading must be optimized, not actualy rading of file times, checksums and so on
        ''' <summary>
        '''  Check whether the document is already included in database.
        ''' </summary>
        Public Function IsInDB() As Boolean Implements I_SMAPDocument.IsInDB
            ' A path lookup only; a positive ID means the record exists, and this document's ID is
            ' not changed.
            Return DB.DBDoc.Get_DocID_By_FilePath(FilePath) > 0
        End Function
        ''' <summary>
        ''' GetDoc fills this instance with the DocAtt attributes; ID_Changed fires when the loaded
        ''' record's ID differs from the one held before.
        ''' </summary>
        Public Overloads Sub DB_Read(ByVal ID_Doc As Integer) Implements I_SMAPDocument.DB_Read
            Dim oldID As Integer = Me.ID
            m_dbloaded = DB.DBDoc.GetDoc(ID_Doc, Me, DocAtt)
            If ID <> oldID Then RaiseEvent ID_Changed(oldID)
        End Sub
        ''' <summary>
        ''' Unlike the read by ID, this overload raises no ID_Changed even if the ID changes.
        ''' </summary>
        Friend Overloads Sub DB_Read(ByVal aFilePath As String)
            m_dbloaded = DB.DBDoc.GetDoc(aFilePath, Me, DocAtt)
        End Sub
        Overloads Sub DB_Read() Implements I_SMAPDocument.DB_Read
            m_dbloaded = DB.DBDoc.GetDoc(FilePath, Me, Core.DocAll)
        End Sub
        ''' <summary>
        ''' Partial read used by the SourceFP getter; it also overwrites m_dbloaded with the result
        ''' of this narrow read.
        ''' </summary>
        Friend Overloads Sub DB_Read(ByVal attribs() As DOCATTRIB)
            m_dbloaded = DB.DBDoc.GetDoc(FilePath, Me, attribs)
        End Sub
        ''' <summary>
        ''' Needs a valid ID, so DB_ReadAll reads the row first; both property collections are
        ''' emptied before the values are read, and both loaded flags take the read result.
        ''' </summary>
        Friend Sub DB_ReadPropVals()
            Properties.vd.Clear()
            Properties.pd.Clear()
            m_dbPropsDefLoaded = DB.DBProp.ReadDocProps(ID, Properties.vd)
            m_FilePropsloaded = m_dbPropsDefLoaded
            Me.onPropManValChange(0)
        End Sub
        Public Sub DB_ReadAll()
            ' DB access is switched on before reading, as Synchronize and CheckDBload also do.
            If Not DBCache.UseDB Then DBCache.UseDB = True
            DB_Read()
            DB_ReadPropVals()
        End Sub
        ''' <summary>
        ''' Pokomunikuje se s databazemi
        '''  Vola funkci [DB.DBDoc.WriteDoc ]
        ''' </summary>
        Friend Overridable Sub DB_Write()
            ' WriteDoc may give a new record its ID; comparing with the ID held before tells
            ' whether ID_Changed must fire.
            Dim ID_In As Integer = ID
            DB.DBDoc.WriteDoc(Me)
            If ID <> ID_In Then RaiseEvent ID_Changed(ID_In)
        End Sub

        ''' <summary>
        ''' Synchronizes the property collection first, marks DB properties loaded and writes only
        ''' properties that IsReportableProp accepts; DB_Update_PropVals does the same with
        ''' UpdateVal.
        ''' </summary>
        Overridable Sub DB_Write_PropVals()
            Properties.Synchronize()
            m_dbPropsDefLoaded = True
            For Each p As PropValTwin In Properties
                If IsReportableProp(p.Name) Then
                    DB.DBProp.WriteVal(ID, p)
                End If
            Next
        End Sub
        Overridable Sub DB_Update_PropVals()
            Properties.Synchronize()
            m_dbPropsDefLoaded = True
            For Each p As PropValTwin In Properties
                If IsReportableProp(p.Name) Then DB.DBProp.UpdateVal(ID, p)
            Next

        End Sub

        Overridable Sub Synchronize() Implements I_SMAPDocument.Synchronize
            Dim abort As Boolean = False
            Dim ID_In As Long = ID
            If Not DBCache.UseDB Then DBCache.UseDB = True
            ' DB_Update returns False when the file or display path is missing, and registration
            ' then stops before anything is written.
            If Not DB_Update() Then Return
            ' File properties are read when none came from file, DB or generation, or after
            ' generation on a ProtoDB platform; e.g. m_AfterGener True on another platform gives
            ' Not(True) = False and False, so no read.
            If Not (File_PropsLoaded Or DB_PropsLoaded Or m_AfterGener) _
            Or (m_AfterGener And (Settings.TargetPlatform = Settings.eTargetPlatform.eProtoDB Or Settings.TargetPlatform = Settings.eTargetPlatform.eProtoDBOnly)) Then  'DB_PropsLoaded neccesary to complete properties Values
                'in case of  ProtoDB Start and Use Of Logical templates by user => Filld for example Part_Type Property by user
                'when ProtoDB is default platform protoDB First Protopropery needs to be read (there is Part_template).
                'Properties then can be created.
                File_ReadProps(True, False)
            End If
            'Always properties neccessary for grid
            If Not Properties.Has(Cache.StdProperties.VirtualStartPos + 3) Then
                ' The property at VirtualStartPos + 3 carries the current user name and is added
                ' or overwritten on every registration.
                Properties.Add(New ValueDef(SystemInformation.UserName, Cache.StdProperties.VirtualStartPos + 3))
            Else
                Properties(Cache.StdProperties.VirtualStartPos + 3).StrVal = SystemInformation.UserName
            End If
            'Raise registration event to increment or set One Up numbers, create copy is neccessary
            RaiseEvent BeforeRegistate(abort, Me)
            ' After generation the cancel is ignored and the document is written anyway.
            If (abort And Not m_AfterGener) Then Return
            ' The row is written before the property values, since values are stored under the ID
            ' a new record only gets here.
            DB_Write()

            ' Exceptions from writing property values are caught and dropped, so the loaded flag,
            ' AfterRegistrate and the notifications below still happen.
            Try
                DB_Write_PropVals()
            Catch ex As Exception

            End Try
            m_dbloaded = True
            RaiseEvent AfterRegistrate(Me)

            ' ID_In was taken before DB_Update and DB_Write; an unchanged ID reports an update, a
            ' new one reports an added document.
            If ID_In = ID Then
                DB.DBDoc.onDocUpdated(Me)
            Else
                DB.DBDoc.onDocAdded(Me)
            End If
        End Sub

#End Region
        Public Function DB_Delete() As Boolean Implements I_SMAPDocument.DB_Delete
            ' The public overload always removes the document's links as well.
            Return DB_Delete(True)


        End Function
        Friend Function DB_Delete(KillLinks As Boolean) As Boolean
            ' Returns False without touching the DB when no record is found for this document.
            If Not CheckDBload() Then Return False
            DB.DBDoc.RemoveDoc(ID, KillLinks)
            'Start again with all pending remains after document delete
            m_dbloaded = False
            m_dbPropsDefLoaded = False
            ' With ID -1 and both flags cleared, later calls look the document up by file path
            ' again, so Synchronize can register it as new.
            ID = -1
            OnAfterDBDelete()
            Return True

        End Function
        ''' <summary>
        ''' Empty hook that subclasses override to react once DB_Delete has run.
        ''' </summary>
        Public Overridable Sub OnAfterDBDelete()
        End Sub
        ''' <summary>
        ''' When the document is not DB-loaded the ID is overwritten by a path lookup even if one
        ''' was already set; the result is whether that ID is positive.
        ''' </summary>
        Private Function CheckDBload(Optional verbose As Boolean = True) As Boolean
            If Not DBCache.UseDB Then DBCache.UseDB = True
            If Not DB_Loaded Then ID = DB.DBDoc.Get_DocID_By_FilePath(FilePath)
            If ID <= 0 Then
                Return False
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Resolves a missing ID by path; if either path no longer exists and Settings.PFA is set,
        ''' the status Doc_unkwown is stored and announced, and False is returned with or without
        ''' PFA.
        ''' </summary>
        Protected Overridable Function DB_Update() As Boolean
            If ID <= 0 Then ID = DB.DBDoc.Get_DocID_By_FilePath(FilePath)
            If Not FileServer.FileExists(FilePath) Or Not FileServer.FileExists(DisplayPath) Then
                If Settings.PFA Then
                    StatusID = STATUS.Doc_unkwown
                    DB.DBDoc.UpdateStatus(ID, StatusID)
                    OnDataChange()
                    DB.DBDoc.onDocUpdated(Me)
                End If
                Return False
            Else
                'The document has been changed (Updated), the properties has to be read again
                If m_dbPropsDefLoaded Then
                    m_FilePropsloaded = False
                    m_dbPropsDefLoaded = False
                    Properties.Clear()
                End If
                Return True
            End If
        End Function
#Region "References/links implmentations"

        'Better the following
        'Read proofs the Count of aspoň properties + Tree View
        'Then reading of Props are called on Cache level, it reads all tree and all props
        'Thus what remains is filled with null and reported bug of null tries to add, happendens.
        ReadOnly Property References As I_SmapLinkArray Implements I_ReferenceHolder.References
            Get
                ' Created on first use through GetLinkArray, which gives a DBLinkArray here.
                If m_References Is Nothing Then m_References = GetLinkArray
                Return m_References
            End Get
        End Property
        ReadOnly Property InterPReferences As I_SmapLinkArray Implements I_ReferenceHolder.InterPReferences
            Get
                If m_IntRef Is Nothing Then m_IntRef = GetLinkArray
                Return m_IntRef
            End Get
        End Property
        ''' <summary>
        ''' Only forwards to the base ID; the override lets one property implement ID for both
        ''' interfaces.
        ''' </summary>
        Public Overrides Property ID As Integer Implements I_SMAPDocument.ID, I_ReferenceHolder.ID
            Get
                Return MyBase.ID
            End Get
            Set(value As Integer)
                MyBase.ID = value
            End Set
        End Property
        ''' <summary>
        ''' Starts with a fresh document array.
        ''' </summary>
        Overloads Function DB_ReadMainLinks(Optional bForceRead As Boolean = False) As Integer Implements I_SMAPDocument.DB_ReadMainLinks
            Return DB_ReadMainLinks(GetNewArray, bForceRead)
        End Function
        ''' <summary>
        ''' Returns -1 when the document is not in the DB, otherwise the count of plain plus
        ''' inter-part links; the DB is queried once and bForceRead clears both lists to query
        ''' again.
        ''' </summary>
        Overloads Function DB_ReadMainLinks(DA As I_SMAPDocArray, Optional bForceRead As Boolean = False) As Integer Implements I_SMAPDocument.DB_ReadMainLinks
            If Not CheckDBload() Then Return -1
            If bForceRead Then
                Links.Clear()
                InterPLinks.Clear()
                m_LinksLoadedMain = False
            End If
            If m_LinksLoadedMain Then
                Return Links.Count + InterPLinks.Count
            Else
                DB.DBDoc.GetLinkedFiles(Me, DA)
                m_LinksLoadedMain = True
                Return Links.Count + InterPLinks.Count
            End If
        End Function
        ''' <summary>
        ''' Follows only Links, not InterPLinks, and descends into a child only while it has no
        ''' links, so a child already expanded is not walked twice.
        ''' </summary>
        Function DB_ReadAllLinks(Optional bForceRead As Boolean = False) As Boolean Implements I_SMAPDocument.DB_ReadAllLinks
            Dim DA As I_SMAPDocArray = GetNewArray()
            DA.Add(Me)
            ' False only when this document is not in the DB; failures deeper down end that branch
            ' without changing the result.
            If DB_ReadMainLinks(DA, bForceRead) = -1 Then Return False
            For Each d As DBDocument In DirectCast(Links, DBLinkArray)
                If d.Links.Count = 0 Then
                    DB_ReadAllLinks(d, DA, bForceRead)
                End If
            Next
            DA = Nothing
            Return True
        End Function
        Function DB_ReadAllLinks(DA As I_SMAPDocArray, Optional bForceRead As Boolean = False) As Boolean Implements I_SMAPDocument.DB_ReadAllLinks
            ' The caller's array may already hold this document; it is added only when its ID is
            ' missing.
            If Not DA.Contains(ID) Then DA.Add(Me)
            If DB_ReadMainLinks(DA, bForceRead) = -1 Then Return False
            For Each d As DBDocument In DirectCast(Links, DBLinkArray)
                If d.Links.Count = 0 Then
                    DB_ReadAllLinks(d, DA, bForceRead)
                End If
            Next
            Return True
        End Function
        ''' <summary>
        ''' Recursive step: reads W's direct links into the shared array, then expands each child
        ''' that still has none.
        ''' </summary>
        Protected Function DB_ReadAllLinks(W As DBDocument, DA As I_SMAPDocArray, Optional bForceRead As Boolean = False) As Boolean
            If W.DB_ReadMainLinks(DA, bForceRead) = -1 Then Return False
            For Each d As DBDocument In DirectCast(W.Links, DBLinkArray)
                If d.Links.Count = 0 Then
                    DB_ReadAllLinks(d, DA, bForceRead)
                End If
            Next
            Return True
        End Function
        Overloads Function DB_ReadMainReferences(Optional bForceRead As Boolean = False) As Integer Implements I_SMAPDocument.DB_ReadMainReferences
            Return DB_ReadMainReferences(GetNewArray, bForceRead)
        End Function
        ''' <summary>
        ''' Same pattern as DB_ReadMainLinks, with m_RefLoaded as the once-only flag and -1 when not
        ''' in the DB.
        ''' </summary>
        Overloads Function DB_ReadMainReferences(DA As I_SMAPDocArray, Optional bForceRead As Boolean = False) As Integer Implements I_SMAPDocument.DB_ReadMainReferences
            If Not CheckDBload() Then Return -1
            If bForceRead Then
                Me.References.Clear()
                Me.InterPReferences.Clear()
                m_RefLoaded = False
            End If
            If m_RefLoaded Then
                Return Me.References.Count + Me.InterPReferences.Count
            Else
                DB.DBDoc.GetReferecedFiles(Me, DA)
                m_RefLoaded = True
                Return Me.References.Count + Me.InterPReferences.Count
            End If
        End Function
        ReadOnly Property DB_ReferencesLoaded As Boolean
            Get
                Return m_RefLoaded
            End Get
        End Property
        Function DB_ReadAllReferences(Optional bForceRead As Boolean = False) As Boolean Implements I_SMAPDocument.DB_ReadAllReferences
            ' As with links, one array is shared through the whole walk, so a document met again
            ' is the same instance, and one whose references are loaded is not expanded again.
            Dim DA As I_SMAPDocArray = GetNewArray()
            DA.Add(Me)
            If DB_ReadMainReferences(DA, bForceRead) = -1 Then Return False
            For Each d As DBDocument In DirectCast(References, DBLinkArray)
                ' Descends only into references whose own references are not yet loaded.
                If Not d.DB_ReferencesLoaded Then d.DB_ReadAllReferences(d, DA, bForceRead)
                '1810 Zde asi Protected.... Ted vypada ze ne
            Next
            Return True
        End Function
        Function DB_ReadAllReferences(DA As I_SMAPDocArray, Optional bForceRead As Boolean = False) As Boolean Implements I_SMAPDocument.DB_ReadAllReferences
            ' Unlike the link variant, this one does not add itself to DA.
            If DB_ReadMainReferences(DA, bForceRead) = -1 Then Return False
            For Each d As DBDocument In DirectCast(References, DBLinkArray)
                If Not d.DB_ReferencesLoaded Then d.DB_ReadAllReferences(d, DA, bForceRead)
            Next
            Return True
        End Function
        ''' <summary>
        ''' Each level reads with a fresh array and descends into every reference, loaded or not.
        ''' </summary>
        Protected Function DB_ReadAllReferences(W As DBDocument, Optional bForceRead As Boolean = False) As Boolean
            If W.DB_ReadMainReferences(bForceRead) = -1 Then Return False
            For Each d As DBDocument In DirectCast(W.References, DBLinkArray)
                d.DB_ReadAllReferences(d, bForceRead)
            Next
            Return True
        End Function

        Protected Function DB_ReadAllReferences(W As DBDocument, DA As I_SMAPDocArray, Optional bForceRead As Boolean = False) As Boolean
            If W.DB_ReadMainReferences(DA, bForceRead) = -1 Then Return False
            For Each d As DBDocument In DirectCast(W.References, DBLinkArray)
                If Not d.DB_ReferencesLoaded Then d.DB_ReadAllReferences(d, DA, bForceRead)
            Next
            Return True
        End Function
        ''' <summary>
        ''' Stored links are removed and rewritten from the current lists: plain links as default
        ''' links, inter-part links as AMMPLink; targets with no DB record are skipped.
        ''' </summary>
        Sub DB_UpdateMainLinks() Implements I_SMAPDocument.DB_UpdateMainLinks
            If Not CheckDBload() Then Return
            DB.DBDoc.RemoveLinks(ID)
            Dim D As DBDocument
            For i As Integer = 0 To Links.Count - 1
                D = DirectCast(Links(i), DBDocument)
                If Not D.CheckDBload() Then Continue For
                DB.DBDoc.AddLink(ID, D.ID)
            Next
            For i As Integer = 0 To InterPLinks.Count - 1
                D = DirectCast(InterPLinks(i), DBDocument)
                If Not D.CheckDBload() Then Continue For
                DB.DBDoc.AddLink(ID, D.ID, LinkType.AMMPLink)
            Next
        End Sub
        Sub DB_UpdateAllLinks() Implements I_SMAPDocument.DB_UpdateAllLinks
            DB_UpdateAllLinks(Me)
        End Sub

        ''' <summary>
        ''' Rewrites the stored links of W and of every document below it, recursing through both
        ''' plain and inter-part links.
        ''' </summary>
        Protected Sub DB_UpdateAllLinks(W As DBDocument)
            If Not W.CheckDBload() Then Return
            DB.DBDoc.RemoveLinks(W.ID)
            For Each D As DBDocument In DirectCast(W.Links, DBLinkArray)
                If Not D.CheckDBload() Then Continue For
                DB.DBDoc.AddLink(W.ID, D.ID)
                DB_UpdateAllLinks(D)
            Next
            For Each D As DBDocument In DirectCast(W.InterPLinks, DBLinkArray)
                If Not D.CheckDBload() Then Continue For
                DB.DBDoc.AddLink(W.ID, D.ID, LinkType.AMMPLink)
                DB_UpdateAllLinks(D)
            Next
        End Sub
#End Region
        ''' <summary>
        ''' Factory for the display array type used by this document.
        ''' </summary>
        Protected Overrides Function GetNewDPArray() As I_DocArray
            Return New DBDisplayArray
        End Function

#Region "QuckAcces Operators and DocRec.Overrides" 'These are properties from Rec Means faster as they are read directly from m_RowThat are directly based on DB
        Public Overrides Function DisplayPriority() As String
            Return PriorityDisp.PriorityStr(PriorityID)
        End Function
        ''' <summary>
        ''' Unknown, obsolete or status-unknown documents show "?"; all others show only the major
        ''' revision number.
        ''' </summary>
        Public Overrides Function DisplayRevision() As String
            Select Case StatusID
                Case STATUS.Doc_unkwown, STATUS.Obsolete, STATUS.Status_unknown
                    Return "?"
                Case Else
                    Return Me.Revision.Major.ToString()
            End Select
        End Function
        ''' <summary>
        ''' New documents and ones implicitly under change show the full version text; other known
        ''' statuses show only its Major part.
        ''' </summary>
        Public Overrides Function DisplayVersion() As String
            Select Case StatusID
                Case STATUS.Doc_unkwown, STATUS.Obsolete, STATUS.Status_unknown
                    Return "?"
                Case STATUS.New_document, STATUS.Implicitly_under_change
                    Return Me.GUIDVer.Version.ToString()
                Case Else
                    Return Me.GUIDVer.Version.Major.ToString()
            End Select
        End Function
        ''' <summary>
        ''' A new document is shown by its source path; all others by DisplayPath.
        ''' </summary>
        Public Overrides Function ViewPath() As String
            If StatusID = STATUS.New_document Then Return SourceFP Else Return DisplayPath()
        End Function
        ''' <summary>
        ''' Factories used by References, the link walks and GetNewArray callers, so subclasses can
        ''' supply their own array types.
        ''' </summary>
        Protected Overrides Function GetLinkArray() As I_LinkArray
            Return New DBLinkArray
        End Function
        Protected Overrides Function GetNewArray() As I_DocArray
            Return New DBDocArray
        End Function
        ''' <summary>
        ''' Returns a new blank DBDocument on every get; subclasses can override it.
        ''' </summary>
        Overridable ReadOnly Property ReregActDoc As DBDocument
            Get
                Return New DBDocument
            End Get
        End Property
#End Region
#Region "Virtual properties"   'New Entry (only ID test) or change in StatusID
        ''' <summary>
        ''' Needs a DB record; virtual properties are recomputed and only OpStr-typed values are
        ''' updated in the DB.
        ''' </summary>
        Sub DB_Update_Virt_Props()
            If ID <= 0 Then
                ID = DB.DBDoc.Get_DocID_By_FilePath(FilePath)
            End If
            If ID <= 0 Then Return
            LoadVirtualProps(False)
            For Each p As PropValTwin In Me.Properties
                If p.SmapTyp = SMAPTYPES.OpStr Then
                    DB.DBProp.UpdateVal(ID, p)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Writes only Str, Integer0 and TSpan values already in the collection, without reading
        ''' the file again.
        ''' </summary>
        Sub DB_Update_File_Props()
            If ID <= 0 Then
                ID = DB.DBDoc.Get_DocID_By_FilePath(FilePath)
            End If
            If ID <= 0 Then Return
            For Each p As PropValTwin In Me.Properties
                If p.SmapTyp = SMAPTYPES.Str Or p.SmapTyp = SMAPTYPES.Integer0 Or p.SmapTyp = SMAPTYPES.TSpan Then
                    DB.DBProp.UpdateVal(ID, p)
                End If
            Next
        End Sub

#End Region
    End Class
End Namespace
