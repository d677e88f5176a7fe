' Holds one category and its part documents, which are filled either from a SMAP info stream file
' through ReadSmapInfo or from the database through the DB_Load methods, and written back through
' Synchronize. Reading a file creates one StdDocument per part variant, builds property
' definitions from the stream, and copies each variant's values onto its document. Category texts
' for each language sit in LangStr under keys such as "BRANCH@1" and "SPEC@1". Once
' m_ReadingSIfromFile is set, getNew hooks each new document's BeforeRegistate to
' onBeforeRegistration, so version checks run while documents are registered. Synchronize writes
' the category first so its ID is valid, then the documents, then the property definitions and
' defaults.
Imports System.IO
Imports AlleVia.Common
Imports AlleVia.Common.Language

Namespace Document
Partial Public Class Category
    Inherits STDDocArray
    Implements Base.I_Category

    ''' <summary>
    ''' Starts as Nothing and is only created by the parameterless DB_Load_CS, and only after the
    ''' category has loaded.
    ''' </summary>
    Protected m_CSData As Base.CSSet
    ''' <summary>
    ''' Created on first use by the Defaults property. ReadRestProps, DB_Load_Defaults and the write
    ''' methods share it.
    ''' </summary>
    Protected m_DefArray As Base.ValueList

#Region "Fields"

    ''' <summary>
    ''' Stream versions at or above this one get the part folder and file name rebuilt in
    ''' ReadDocFromSIMS.
    ''' </summary>
    Public Shared ReadOnly VERSION_TO_CHECK_PATHS As Version = New Version(6, 5)
    ''' <summary>
    ''' Streams older than this throw InvalidSmapInfoException in both ReadDocFromSIMS and
    ''' ReadDocFromSISS.
    ''' </summary>
    Public Shared ReadOnly VERSION_TO_READ As Version = New Version(5, 5)
    ''' <summary>
    ''' Set from the result of LoadCat. DB_Load_Docs, DB_Load_DocVals and DB_Load_CS do nothing
    ''' while it is False.
    ''' </summary>
    Public m_Cat_Loaded As Boolean = False
    Public m_Docs_Loaded As Boolean = False
    Public m_PropVals_Loaded As Boolean = False
    Protected m_CheckVer As Boolean = True
    ''' <summary>
    ''' Set at the start of ReadSmapInfo. While True, getNew attaches the version check to each
    ''' document it creates.
    ''' </summary>
    Private m_ReadingSIfromFile As Boolean = False
    Private mGUIDVer As Base.GUIDVer = Base.GUIDVer.EMPTY
    ''' <summary>
    ''' Set by ReadSmapInfo only when the piping stream reads without error. onUGSdocAfterRegistrate
    ''' checks it before touching that stream.
    ''' </summary>
    Public HasPIP As Boolean = False
    Public HasBC As Boolean = False

#End Region


    ''' <summary>
    ''' Raised by DB_Write_Cat with the ID held before the write, when the database gave the
    ''' category a different ID.
    ''' </summary>
    Public Event Id_Changed(OldID As Integer)

#Region "    lang"
    ''' <summary>
    ''' Creates the dictionary on first use. Code that must not allocate it checks m_LangStr
    ''' directly.
    ''' </summary>
    Protected ReadOnly Property LangStr As Generic.Dictionary(Of String, String)
        Get
            If m_LangStr Is Nothing Then m_LangStr = New Generic.Dictionary(Of String, String)
            Return m_LangStr
        End Get
    End Property

    ''' <summary>
    ''' When no language text was ever added, only the database language counts as present.
    ''' Otherwise only the BRANCH key is checked, for example "BRANCH@2" for a language whose value
    ''' is 2.
    ''' </summary>
    Public Function HasLang(id_lang As Language) As Boolean Implements Base.I_Category.HasLang
        If m_LangStr Is Nothing Then Return (id_lang = Base.Core.DbLanguage)
        Return (LangStr.ContainsKey("BRANCH@" & CInt(id_lang)))
    End Function

    ''' <summary>
    ''' The setter tries the requested language first and then the default language. If neither is
    ''' stored, Branch, Specification and m_lang stay unchanged.
    ''' </summary>
    Property Lang As Language
        Get
            Return m_lang
        End Get
        Set(ByVal Value As Language)
            If m_LangStr IsNot Nothing AndAlso HasLang(Value) Then
                Branch = LangStr.Item("BRANCH@" & CInt(Value))
                Specification = LangStr.Item("SPEC@" & CInt(Value))
                m_lang = Value
            ElseIf m_LangStr IsNot Nothing AndAlso HasLang(Base.Settings.DefaultLanguage) Then
                Branch = LangStr.Item("BRANCH@" & CInt(Base.Settings.DefaultLanguage))
                Specification = LangStr.Item("SPEC@" & CInt(Base.Settings.DefaultLanguage))
                m_lang = Base.Settings.DefaultLanguage
            End If
        End Set
    End Property

    ''' <summary>
    ''' Dictionary.Add throws on a duplicate key, and the error is swallowed, so the first text
    ''' stored for a language stays. Branch and Specification are still overwritten when id_lang is
    ''' the database language.
    ''' </summary>
    Sub AddLang(aBranch As String, aSpec As String, id_lang As Language)
        Try
            ' Each Add sits in its own Try, so a duplicate BRANCH key does not stop the SPEC text
            ' from being stored.
            LangStr.Add("BRANCH@" & CInt(id_lang), aBranch)
        Catch
        End Try
        Try
            LangStr.Add("SPEC@" & CInt(id_lang), aSpec)
        Catch
        End Try
        If id_lang = Base.Core.DbLanguage Then
            Branch = aBranch
            Specification = aSpec
        End If
    End Sub

    Sub GetML()
        Base.DB.DBCat.GetML(Me)
    End Sub

#End Region


    Property CheckVersion As Boolean
        Get
            Return m_CheckVer
        End Get
        Set(ByVal value As Boolean)
            m_CheckVer = value
        End Set
    End Property
    ReadOnly Property Defaults As Base.ValueList Implements Base.I_Category.Defaults
        Get
            If m_DefArray Is Nothing Then m_DefArray = New Base.ValueList
            Return m_DefArray
        End Get
    End Property
    ''' <summary>
    ''' Derived from GUIDVer rather than from the integer Version field.
    ''' </summary>
    Function DisplayVersion() As String Implements Base.I_Category.DisplayVersion
        Return GUIDVer.Version.ToString
    End Function
    ''' <summary>
    ''' The setter rebuilds GUIDVer with the current GUID, so Version and GUIDVer stay in step.
    ''' </summary>
    Property Version As Integer Implements Base.I_Category.Version
        Get
            Return m_Version
        End Get
        Set(ByVal Value As Integer)
            m_Version = Value
            mGUIDVer = New Base.GUIDVer(Me.mGUIDVer.GUID, Value)
        End Set
    End Property
    Property Branch As String Implements Base.I_Category.Branch
        Get
            Return m_Branch
        End Get
        Set(ByVal Value As String)
            m_Branch = Value
        End Set
    End Property
    Property Catalog As Integer Implements Base.I_Category.Catalog
        Get
            Return m_Catalog
        End Get
        Set(ByVal Value As Integer)
            m_Catalog = Value
        End Set
    End Property
    ''' <summary>
    ''' Like Version, the setter keeps the version part of GUIDVer and swaps only the GUID.
    ''' </summary>
    Property GUIDCat As String Implements Base.I_Category.GUIDCat
        Get
            Return m_GuidCat
        End Get
        Set(ByVal Value As String)
            m_GuidCat = Value
            mGUIDVer = New Base.GUIDVer(Value, mGUIDVer.Version)
        End Set
    End Property
    Property ID As Integer Implements Base.I_Category.ID
        Get
            Return m_Id
        End Get
        Set(ByVal Value As Integer)
            m_Id = Value
        End Set
    End Property
    Property Norma As Integer Implements Base.I_Category.Norma
        Get
            Return m_Norma
        End Get
        Set(ByVal Value As Integer)
            m_Norma = Value
        End Set
    End Property
    Property Specification As String Implements Base.I_Category.Specification
        Get
            Return m_Spec
        End Get
        Set(ByVal Value As String)
            m_Spec = Value
        End Set
    End Property
    ReadOnly Property CSData As Base.CSSet Implements Base.I_Category.CSData
        Get
            Return m_CSData
        End Get
    End Property

    ''' <summary>
    ''' A Nothing value is ignored. Any other value also updates m_GuidCat and m_Version, which
    ''' keeps the three in step.
    ''' </summary>
    Property GUIDVer As Base.GUIDVer Implements Base.I_Category.GUIDVer
        Get
            Return mGUIDVer
        End Get
        Set(ByVal value As Base.GUIDVer)
            If value IsNot Nothing Then
                mGUIDVer = value
                m_GuidCat = value.GUID
                m_Version = value.Version.ToInteger
            End If
        End Set
    End Property
    Property Navigation As String Implements Base.I_Category.Navigation
        Get
            Return m_Navigation
        End Get
        Set(ByVal Value As String)
            m_Navigation = Value
        End Set
    End Property
    Property DXFcode As String
        Get
            Return m_DXFcode
        End Get
        Set(ByVal Value As String)
            m_DXFcode = Value
        End Set
    End Property

#Region "SMAPInfo"
    ''' <summary>
    ''' Clear empties the document collection. The "#" values match the placeholders that
    ''' ReadCategoryFromSI uses for empty navigation and preview codes.
    ''' </summary>
    Protected Sub Init()
        Clear()
        Branch = "" : Specification = "" : Norma = 0 : Catalog = 0
        GUIDVer = Base.GUIDVer.EMPTY
        Navigation = "#" : DXFcode = "#"
    End Sub

    ''' <summary>
    ''' Handlers can set Abort to stop ReadSmapInfo before the category header is read.
    ''' </summary>
    Public Event SIReadComplete(ByRef Abort As Boolean)
    Public Event DocBeginLoad(ByRef Abort As Boolean)
    Public Event PropsBeginLoad(ByRef Abort As Boolean)
    ''' <summary>
    ''' Raised once a path check has set Abort, after the part documents would have been added.
    ''' </summary>
    Public Event CancelNextAbortReg()

    ''' <summary>
    ''' Returns False when an event handler or a path check aborts the read, and throws when the
    ''' file, its stream or its properties cannot be read. The steps must run in order: header
    ''' first, then documents, then property definitions, then values. ReadRestProps needs the
    ''' smapID map that LoadSmapPropDef fills. The SMAPInfo object is disposed in every case through
    ''' the Finally block.
    ''' </summary>
    Public Function ReadSmapInfo(Path As String, ByRef Abort As Boolean, Optional IgnoreProps As Boolean = False, Optional ReadSinglePar As Boolean = True, Optional CheckStandardFolder As Boolean = True) As Boolean
        Dim tSIdoc = New AlleVia.Common.Streams.SMAPInfo
        Try

            ' Must be set before any getNew call so every document created during this read gets
            ' the registration version check.
            m_ReadingSIfromFile = True
            Init()

            'read smap info
            Dim FilePath = Base.FileServer.DownloadForRead(Path)
            ' Any failure other than an unsupported extension or a multi-language error is
            ' rethrown as NoSmapStreamException naming the original Path.
            Try
                Dim SMPname As String = Base.FileServer.GetDataPath(FilePath)
                Dim Ext As String = Base.FileServer.GetExtensionName(SMPname)
                ' The extension must be one the CAD manager supports or "smp" in any case. For
                ' example, "SMP" passes through LCase.
                If Not (Base.Cad.CadServer.CADMan.IsExtensionSupported(Ext) Or LCase(Ext) = "smp") Then Throw New FileDocument.NCFCannotResolveException(SMPname)
                tSIdoc.Read(SMPname, False, False, False)
                ' GUIDs are assigned to the stream data here, before the category header is copied
                ' from it.
                GUIDS.DataGuide.dg.AssignGUIDs(tSIdoc, New Base.EmptyLogMan(False), False)
            Catch ex As FileDocument.NCFCannotResolveException
                Throw New FileDocument.NCFCannotResolveException
            Catch ex As AlleVia.Common.Streams.StreamNotFoundException
                Throw New NoSmapStreamException(Path, ex.ToString)
            Catch ex As AlleVia.Common.MultiLangException
                Throw ex
            Catch ex As Exception
                Throw New NoSmapStreamException(Path, ex.ToString)
            End Try


            ' Piping and BC streams are optional. A read failure only leaves the stream Nothing
            ' and its Has flag False, and the load goes on.
            If Base.DB.Administrative.DBInfo.HasUGSdb Then
                Try
                    xPIp = New AlleVia.Common.Streams.PipingStream
                    xPIp.Read(FilePath, False)
                    xPIPCSdef = UGSDBWriter.ReadPipStreamDEF(xPIp)
                    HasPIP = True
                Catch
                    xPIp = Nothing
                End Try
                Try
                    xBC = New AlleVia.Common.Streams.BCStream
                    xBC.Read(FilePath, False)
                    HasBC = True
                Catch
                    xBC = Nothing
                End Try
            End If

            ' Abort is ByRef, so a handler's change is seen on the next line.
            RaiseEvent SIReadComplete(Abort)
            If Abort Then Return False

            ' ReadCategoryFromSI fills the header fields and DefLang, which the document readers
            ' need.
            If Not ReadCategoryFromSI(tSIdoc) Then Return False

            RaiseEvent DocBeginLoad(Abort)
            If Abort Then Return False

            'save multipart, single part
            If tSIdoc.stream.nStreamType = AlleVia.Common.Streams.STREAM_TYPE.MULTISTREAM Then
                ' Multi-part files are accepted only from under the standard folder. Both paths
                ' are turned into local paths and compared with case ignored. CheckStandardFolder
                ' set to False skips this check.
                If CheckStandardFolder AndAlso Not Base.FileServer.GetLocalPath(Path).StartsWith(Base.FileServer.GetLocalPath(Base.Settings.StandardFolder), StringComparison.InvariantCultureIgnoreCase) Then Abort = True
                If Not Abort Then ProcessMP(tSIdoc, Path)
            Else
                ' With ReadSinglePar set, single-part files are taken from anywhere. Otherwise the
                ' allowed folders depend on the target platform, and platforms not listed here are
                ' not checked.
                If ReadSinglePar Then
                    Abort = False
                Else
                    Select Case Base.Settings.TargetPlatform
                        Case Base.Settings.eTargetPlatform.vPDM_Toplant
                            If Not (Path.StartsWith(Base.Settings.StandardFolder, StringComparison.InvariantCultureIgnoreCase) _
                                    Or Path.StartsWith(Base.Settings.GenFolder, StringComparison.InvariantCultureIgnoreCase) _
                                    Or Path.StartsWith(Base.Settings.WorkingFolder, StringComparison.InvariantCultureIgnoreCase)) Then Abort = True
                        Case Base.Settings.eTargetPlatform.TeamBox
                            ' TeamBox requires a URL as well as one of the three folder prefixes.
                            If Not Base.FileServer.IsURL(Path) Then Abort = True
                            If Not (Path.StartsWith(Base.Settings.StandardFolder, StringComparison.InvariantCultureIgnoreCase) _
                                    Or Path.StartsWith(Base.Settings.GenFolder, StringComparison.InvariantCultureIgnoreCase) _
                                    Or Path.StartsWith(Base.Settings.WorkingFolder, StringComparison.InvariantCultureIgnoreCase)) Then Abort = True
                        ' For these platforms only the generation and working folders are allowed,
                        ' compared as local paths.
                        Case Base.Settings.eTargetPlatform.Standalone, Base.Settings.eTargetPlatform.EDS_Vault
                            If Not (Base.FileServer.GetLocalPath(Path).StartsWith(Base.FileServer.GetLocalPath(Base.Settings.GenFolder), StringComparison.InvariantCultureIgnoreCase) _
                                    Or Base.FileServer.GetLocalPath(Path).StartsWith(Base.FileServer.GetLocalPath(Base.Settings.WorkingFolder), StringComparison.InvariantCultureIgnoreCase)) Then Abort = True
                    End Select
                End If
                If Not Abort Then ProcessSP(tSIdoc, Path)
            End If
            If Abort Then RaiseEvent CancelNextAbortReg()

            ' Handlers of PropsBeginLoad are notified, but Abort is restored to its earlier value,
            ' so only the path checks decide whether the read stops here.
            Dim tmpAbort = Abort
            RaiseEvent PropsBeginLoad(Abort)
            Abort = tmpAbort
            If Abort Then Return False
            'setup std properties for each doc
            If tSIdoc.stream.nStreamType = AlleVia.Common.Streams.STREAM_TYPE.MULTISTREAM Then
                ' Multi-part: the properties of the info file itself are read once and then copied
                ' to every variant by readStdCustProps.
                propdoc = New StdDocument(Path)
                If Not propdoc.File_ReadProps(True, True) Then Throw New FileDocument.CannotReadPropertiesException
                readStdCustProps()
            ElseIf Me(-2) Is Nothing Then
                propdoc = New StdDocument(Path)
                If Not propdoc.File_ReadProps(True, True) Then Throw New FileDocument.CannotReadPropertiesException
            Else
                If Not DirectCast(Me(-2), StdDocument).File_ReadProps(True, True) AndAlso Not IgnoreProps Then Throw New FileDocument.CannotReadPropertiesException
            End If

            LoadSmapPropDef(tSIdoc)
            ' Any failure while copying values is reported as BadStreamPropertiesException.
            Try : ReadRestProps(tSIdoc)
            Catch ex As System.Exception
                Throw New BadStreamPropertiesException
            End Try

            ' The temporary property document and the ID map only live for one read.
            propdoc = Nothing : smapID = Nothing
            Return True
        Finally
            ' A failure while disposing is swallowed so it cannot hide the result or exception of
            ' the read.
            Try : tSIdoc.Dispose() : Catch : End Try
        End Try
    End Function

    ''' <summary>
    ''' Needs propdoc to be read first. Each of its property definitions is copied into Properties,
    ''' and then every document gets a ValueDef for each of propdoc's values, tagged with that
    ''' document's ID.
    ''' </summary>
    Private Sub readStdCustProps()
        For Each entry As DictionaryEntry In propdoc.Properties.pd
            Dim newProp As Base.I_Property = Properties.getNew
            Dim stdProp = DirectCast(entry.Value, Base.I_Property)
            newProp.ID = stdProp.ID
            newProp.Name = stdProp.Name
            newProp.SmapType = stdProp.SmapType
            newProp.GUIDProp = stdProp.GUIDProp
            Properties.Add(newProp)
        Next
        For Each entry As DictionaryEntry In Me
            Dim std As StdDocument = DirectCast(entry.Value, StdDocument)
            For Each std_prop As Base.PropValTwin In propdoc.Properties
                Dim val As New ValueDef(std_prop.strVal, std_prop.Id_prop)
                val.ID_Doc = std.ID
                std.Properties.Add(val)
            Next
            std.File_PropsLoaded = True
        Next
    End Sub

    ''' <summary>
    ''' For each document, and for each stream property in smapID, the value is read at the
    ''' document's variant index. A VariantID of -1, as set for single-part files, maps to index 0.
    ''' </summary>
    Private Sub ReadRestProps(ByVal si As AlleVia.Common.Streams.SMAPInfo)
        For Each entry As DictionaryEntry In Me
            Dim std As StdDocument = DirectCast(entry.Value, StdDocument)
            For Each propID As DictionaryEntry In smapID
                Dim val = DirectCast(si.pm.Val(CInt(propID.Key), CInt(IIf(std.VariantID < 0, 0, std.VariantID))), ValueDef)
                ' The key of smapID is the property ID inside the stream, and the value is the ID
                ' of the new base definition, so the stored value points at the category's
                ' definition.
                val.ID_Doc = std.ID : val.ID_Prop = CInt(propID.Value)
                Dim smapValueDef = New SMAPValueDef(SmapProps.findBY(CInt(propID.Value), ID), val)
                val.StrVal = smapValueDef.DisplayValue
                ' Values of the NUMSTR unit class get NumVal(0) set to Single.MaxValue.
                If smapValueDef.UnitClass = AlleVia.Common.Streams.UNIT_CLASS.NUMSTR Then val.NumVal(0) = Single.MaxValue
                ' Values flagged as default are also gathered in Defaults, which WriteCatDefaults
                ' later stores for the category.
                If val.Default Then Defaults.Add(val)
                std.Properties.Add(val)
            Next
            std.Properties.Virtual(Base.VIRTUAL_ID.DOCUMENT_FILENAME) = std.FileName
            If si.gs IsNot Nothing Then si.gs.AddPropsTo(std.Properties, CInt(IIf(std.VariantID < 0, 0, std.VariantID)))
        Next
    End Sub
    Private smapID As Specialized.HybridDictionary
    Private propdoc As StdDocument

    ''' <summary>
    ''' Cached category and property links for the previous SmapProps are removed first, so
    ''' reloading the category does not leave stale entries. Each stream property then gets a base
    ''' PropDef from Properties.getNew. The stream ID is mapped to the new ID in smapID, and the
    ''' SMAP definition takes the new ID as well.
    ''' </summary>
    Private Sub LoadSmapPropDef(ByRef SI As AlleVia.Common.Streams.SMAPInfo)
        smapID = New Specialized.HybridDictionary(8)
        Dim sPropDef As SMAPPropDef
        Dim bPropDef As PropDef
        For Each sPropDef In SmapProps
            If DBCache.CatProp.Contains(Me.ID, sPropDef.ID) Then DBCache.CatProp.Delete(Me.ID, sPropDef.ID)
        Next

        SmapProps.Clear()
        For i As Integer = 0 To SI.pm.nPropSum - 1
            ' Each definition is read in DefLang, which ReadCategoryFromSI set earlier.
            sPropDef = DirectCast(SI.pm.LNG_Item(Me.ID, i, DefLang), SMAPPropDef)
            sPropDef.Lang = DefLang

            bPropDef = DirectCast(Properties.getNew, PropDef)
            smapID.Add(sPropDef.ID, bPropDef.ID)
            sPropDef.ID = bPropDef.ID
            bPropDef.m_LangStr = sPropDef.m_LangStr
            bPropDef.m_lang = sPropDef.m_lang
            bPropDef.UnitClass = sPropDef.UnitClass
            bPropDef.Name = sPropDef.Name
            bPropDef.SmapType = sPropDef.SmapType
            bPropDef.GUIDProp = sPropDef.GUIDProp
            ' An empty property GUID is stored as the EMPTY_GUID constant instead of an empty
            ' string.
            If bPropDef.GUIDProp = "" Then bPropDef.GUIDProp = AlleVia.Common.Streams.Guids.EMPTY_GUID

            ' Later ID changes of the base definition, such as the database ID given on write, are
            ' passed on to the SMAP definition.
            AddHandler bPropDef.ID_Changed, AddressOf sPropDef.OnBasePropIDChanged
            Properties.Add(bPropDef)
            SmapProps.Add(sPropDef)
        Next
    End Sub
    ''' <summary>
    ''' Fails by throwing rather than by returning False. EmptyCategoryException is raised when the
    ''' category path for the chosen default language is empty. Other languages with an empty path
    ''' are just skipped.
    ''' </summary>
    Private Function ReadCategoryFromSI(ByRef SI As AlleVia.Common.Streams.SMAPInfo) As Boolean

        Catalog = SI.stream.SH.nCatalogID
        Norma = SI.stream.SH.nNormID
        GUIDVer = New Base.GUIDVer(SI.stream.SH.guidCat, SI.stream.SH.PartVersion)
        Navigation = SI.stream.SH.strVisNavCat
        DXFcode = SI.stream.SH.strPreviewCode

        ' Empty or blank codes become "#", the same placeholder that Init uses.
        If Navigation.Trim = "" Then Navigation = "#"
        If DXFcode.Trim = "" Then DXFcode = "#"

        ' DefLang falls back to the database language when the stream has no text in the default
        ' language. In that case m_UGSBranch is empty, and the piping class fallback in
        ' onUGSdocAfterRegistrate uses that empty value.
        If SI.HasLang(Base.Settings.DefaultLanguage) Then
            DefLang = Base.Settings.DefaultLanguage
            m_UGSBranch = SI.stream.LH(DefLang).strCatPath.TrimEnd(CChar("\")).Trim
        Else
            DefLang = Base.Core.DbLanguage
            m_UGSBranch = ""
        End If

        For Each lang As Language In Base.Settings.SupportedLanguages
            ' A trailing backslash is trimmed first, so "Pipes\Flanges\" becomes "Pipes\Flanges".
            Dim Branch = SI.stream.LH(lang).strCatPath.TrimEnd(CChar("\")).Trim
            Dim Spec = SI.stream.LH(lang).strCatSpec.Trim
            If Not Branch = "" Then
                ' A missing specification is taken from the path through Base.Core.GetLastCat.
                If Spec = "" Then Spec = Base.Core.GetLastCat(Branch)
                ' Uses Add rather than AddLang, so a language key that is already present throws
                ' here.
                LangStr.Add("BRANCH@" & CInt(lang), Branch)
                LangStr.Add("SPEC@" & CInt(lang), Spec)
                If lang = DefLang Then Me.Branch = Branch : Me.Specification = Spec
            ElseIf lang = DefLang Then
                Throw New AlleVia.Common.Streams.EmptyCategoryException(DefLang)
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Builds the StdDocument for variant var of a multi-part stream. The part path is rebuilt
    ''' relative to the generation folder, or to a URL parent, and the document starts as
    ''' NOT_GENERATED with SourceFP pointing to the info file.
    ''' </summary>
    Private Function ReadDocFromSIMS(ByRef MS As AlleVia.Common.Streams.MultiStream, ByVal var As Integer, ByVal xpath As String) As Boolean
        If MS.si.StreamVersion.CompareTo(VERSION_TO_READ) < 0 Then Throw New AlleVia.Common.Streams.InvalidSmapInfoException(MS.si.StreamVersion.ToString)
        Dim std = CType(getNew(1), StdDocument)
        Dim fullpath = MS.LH(DefLang).LD(var).strPartFolder
        Dim PartFilename = MS.LH(DefLang).LD(var).strPartFileName
        If MS.si.StreamVersion.CompareTo(VERSION_TO_CHECK_PATHS) >= 0 Then
            ' From VERSION_TO_CHECK_PATHS on, an empty part folder is derived from the category
            ' end path, and the file name is rebuilt from its name and extension parts.
            If Trim(fullpath) = "" Then fullpath = Base.FileServer.PathFromNorm(MS.LH(DefLang).strEndCat, False)
            PartFilename = Base.FileServer.AddExtension(Base.FileServer.GetFileNameWithoutExtension(PartFilename), Base.FileServer.GetExtensionName(PartFilename))
        End If
        fullpath = Base.FileServer.BuildPath(fullpath, PartFilename)

        ' For example, with xpath ending in "\Pipes\Flanges\info.smp", the first call gives the
        ' "\Pipes\Flanges" folder and the second gives the "\Pipes" folder.
        Dim cat = Base.FileServer.GetParentFolderName(xpath) 'get the folder containing the smp file
        cat = Base.FileServer.GetParentFolderName(cat) 'get the folder which is the parent of the folder containing the smp file

        Dim part = ""
        If Not Base.FileServer.IsURL(cat) Then
            ' When the grandparent folder is the generation folder itself, part stays empty and
            ' the path goes straight under GenFolder.
            If cat <> Base.Settings.GenFolder Then part = Base.Core.GetLastCat(cat)
            fullpath = Base.FileServer.BuildPath(part, fullpath)
            fullpath = Base.FileServer.BuildPath(Base.Settings.GenFolder, fullpath)
        Else
            fullpath = Base.FileServer.BuildPath(cat, fullpath)
        End If

        fullpath = Base.FileServer.RepairPath(fullpath)
        std.FilePath = fullpath
        std.VariantID = var
        std.PriorityID = MS.SD(var).nPriority
        std.GUIDVer = New Base.GUIDVer(MS.SD(var).guidPart, MS.SH.strPartVersion)
        std.StatusID = Base.STATUS.NOT_GENERATED
        std.SourceFP = xpath

        Dim sPartName As String
        For Each lang As Language In Base.Settings.SupportedLanguages
            sPartName = MS.LH(lang).LD(var).strPartName.Trim
            If sPartName <> "" Then
                ' Shortcut markers are removed from part names before they are stored for each
                ' language.
                sPartName = DefCharSet.RemoveShortcuts(sPartName)
                std.LangStr.Add("PARTNAME@" & CInt(lang), sPartName)
                If lang = DefLang Then std.PartName = sPartName
            ElseIf lang = DefLang Then
                Throw New AlleVia.Common.Streams.EmptyPartNameException(DefLang, 0)
            End If
        Next

        ' A second variant that resolves to an existing file path is not added again.
        If Not Me.Contains(std.FilePath) Then Me.Add(std)

        If Base.DB.Administrative.DBInfo.HasUGSdb Then AddHandler std.AfterRegistrate, AddressOf onUGSdocAfterRegistrate

        Return True
    End Function
    ''' <summary>
    ''' Builds the only document of a single-part stream. It keeps the file's own path, which is
    ''' turned into a managed path on Standalone and EDS_Vault. It uses VariantID -1, starts as
    ''' GENERATED and has "#" as SourceFP.
    ''' </summary>
    Private Function ReadDocFromSISS(ByRef SS As AlleVia.Common.Streams.SingleStream, ByVal xpath As String) As Boolean
        If SS.si.StreamVersion.CompareTo(VERSION_TO_READ) < 0 Then Throw New AlleVia.Common.Streams.InvalidSmapInfoException(SS.si.StreamVersion.ToString)
        Dim std = CType(getNew(1), StdDocument)
        Dim sPartName As String
        Select Case Base.Settings.TargetPlatform
            Case Base.Settings.eTargetPlatform.Standalone, Base.Settings.eTargetPlatform.EDS_Vault
                xpath = Base.FileServer.GetManagedPath(xpath, True)
        End Select
        std.FilePath = xpath
        std.StreamFilename = SS.LH(DefLang).LD(0).strPartFileName
        ' An empty part file name in the default language is reported like an empty part name.
        If std.StreamFilename.Trim = "" Then Throw New AlleVia.Common.Streams.EmptyPartNameException(DefLang, 0)
        std.VariantID = -1
        std.PriorityID = SS.SD.nPriority
        std.GUIDVer = New Base.GUIDVer(SS.SD.guidPart, SS.SH.strPartVersion)
        std.StatusID = Base.STATUS.GENERATED
        std.SourceFP = "#"

        For Each lang As Language In Base.Settings.SupportedLanguages
            sPartName = SS.LH(lang).LD(0).strPartName.Trim
            If sPartName <> "" Then
                std.LangStr.Add("PARTNAME@" & CInt(lang), sPartName)
                If lang = DefLang Then std.PartName = sPartName
            ElseIf lang = DefLang Then
                Throw New AlleVia.Common.Streams.EmptyPartNameException(DefLang, 0)
            End If
        Next
        Me.Add(std)
        ' The document is added before its path is synchronized with the managed store.
        Base.FileServer.SynchronizeManaged(std.FilePath)

        If Base.DB.Administrative.DBInfo.HasUGSdb Then AddHandler std.AfterRegistrate, AddressOf onUGSdocAfterRegistrate

        Return True
    End Function
    ''' <summary>
    ''' Creates one document per part in the multi-stream, with variant indexes 0 to nPartCount-1.
    ''' </summary>
    Private Sub ProcessMP(ByVal SI As AlleVia.Common.Streams.SMAPInfo, ByVal xpath As String)
        'it's a tMultiStream
        For vCount As Integer = 0 To SI.ms.nPartCount - 1
            ReadDocFromSIMS(SI.ms, vCount, xpath)
        Next
    End Sub

    ''' <summary>
    ''' The single-stream file gives exactly one document.
    ''' </summary>
    Private Sub ProcessSP(ByVal SI As AlleVia.Common.Streams.SMAPInfo, ByVal xpath As String)
        'it's a tSingleStream
        ReadDocFromSISS(SI.ss, xpath)
    End Sub
    Dim _ParttypeProp As Integer
    Dim _PipClass As Integer
    Dim xPIp As AlleVia.Common.Streams.PipingStream
    Dim xPIPCSdef As Integer()
    Dim xBC As AlleVia.Common.Streams.BCStream
    ''' <summary>
    ''' Category path in the default language, set by ReadCategoryFromSI and used as the piping
    ''' class fallback.
    ''' </summary>
    Dim m_UGSBranch As String

    ''' <summary>
    ''' Runs after each document read from a file is registered, and only when a UGS database
    ''' exists. Documents with the empty GUID are skipped. The stream row is the variant index for
    ''' NOT_GENERATED documents and 0 for the rest, which fits the single-part documents.
    ''' </summary>
    Private Sub onUGSdocAfterRegistrate(d As DBDocument)
        If d.GUIDVer.GUID = AlleVia.Common.Streams.Guids.EMPTY_GUID Then Return
        If HasPIP Then UGSDBWriter.ReadPipStreamVals(xPIp, d.GUIDVer.GUID, xPIPCSdef, Norma, IIf(d.StatusID = Base.STATUS.NOT_GENERATED, d.VariantID, 0))
        If HasBC Then UGSDBWriter.ReadBCstream(xBC, IIf(d.StatusID = Base.STATUS.NOT_GENERATED, d.VariantID, 0), d.GUIDVer.GUID, Norma, GUIDVer.GUID)
        Dim ID_Prop As Integer
        Dim PropValue As String
        ' When HasCustom returns 0, the value found under ID_Prop is used for the part type
        ' description. A profile part type also calls FW_Add.
        If d.Properties.HasCustom(_ParttypeProp, ID_Prop) = 0 Then
            PropValue = d.Properties(ID_Prop).StrVal
            If HasPIP Then Base.UGS.cs_change_desc(d.GUIDVer.GUID, PropValue)
            If HasBC Then Base.UGS.BC_change_desc(d.GUIDVer.GUID, PropValue)
            If Base.Core.Is_ProfilParttype(PropValue) Then Base.UGS.FW_Add(d.GUIDVer.GUID, Norma, PropValue)
        End If
        ' Without the piping class property, the default-language category path serves as the
        ' piping class.
        If d.Properties.HasCustom(_PipClass, ID_Prop) = 0 Then
            PropValue = d.Properties(ID_Prop).StrVal
            If HasPIP Then Base.UGS.cs_Change_PipClass(d.GUIDVer.GUID, PropValue)
        Else
            If HasPIP Then Base.UGS.cs_Change_PipClass(d.GUIDVer.GUID, m_UGSBranch)
        End If
    End Sub


#End Region


#Region "Load from DB"
#Region "load"
    ''' <summary>
    ''' Also loads the SMAP property definitions for ID, which LoadCat has just set.
    ''' </summary>
    Public Sub DB_Load_Cat(ByVal Id_Cat As Integer)
        m_Cat_Loaded = Base.DB.DBCat.LoadCat(Id_Cat, Me)
        Base.DB.DBCat.LoadCatsProp(ID, SmapProps)
    End Sub
    Public Sub DB_Load_Docs()
        If m_Cat_Loaded Then m_Docs_Loaded = Base.DB.DBCat.LoadCatDoc(ID, Me, Base.Core.DocAll)
    End Sub
    Public Sub DB_Load_DocVals()
        If m_Cat_Loaded Then m_PropVals_Loaded = Base.DB.DBCat.LoadCatDocProps(ID, Me)
    End Sub

    ''' <summary>
    ''' Exits quietly if the category has not loaded. Otherwise m_CSData is replaced with a new set
    ''' before LoadCatCS fills it.
    ''' </summary>
    Public Sub DB_Load_CS()
        If Not m_Cat_Loaded Then Exit Sub
        m_CSData = New Base.CSSet
        Base.DB.DBCat.LoadCatCS(Me)
    End Sub
    Public Sub DB_Load_CS(ByVal Id_Cat As Integer)
        DB_Load_Cat(Id_Cat)
        DB_Load_CS()
    End Sub
    ''' <summary>
    ''' Clears first so reloading does not duplicate entries.
    ''' </summary>
    Public Sub DB_Load_Defaults()
        Defaults.Clear()
        Base.DB.DBCat.LoadCatDefaults(Me.ID, Defaults, Me)
    End Sub

    ''' <summary>
    ''' Order matters: the category must load first because the document and value loads are skipped
    ''' unless m_Cat_Loaded is True.
    ''' </summary>
    Public Sub DB_Load(ByVal id_cat As Integer)
        DB_Load_Cat(id_cat)
        DB_Load_Docs()
        DB_Load_DocVals()
        DB_Load_Defaults()
    End Sub
#End Region

#Region "write"
    ''' <summary>
    ''' Writes the category first so ID is valid. With ID &gt; 0, every document is tied to this
    ''' category, and its existing defaults are deleted before the new ones are written.
    ''' </summary>
    Protected Sub BeforeSynchro()
        DB_Write_Cat() 'write cat so cat_id will be valid
        If ID > 0 Then
            For Each entry As DictionaryEntry In Me
                DirectCast(entry.Value, DBDocument).ID_Cat = ID
            Next
            DeleteDefaults()
        End If 'delete category defaults works with id_cat > 0
    End Sub
    ''' <summary>
    ''' Writes in a fixed order: category, documents, SMAP properties, defaults. Only this overload
    ''' raises onCategoryAdded, and only when DBCat.RaiseEvents is set.
    ''' </summary>
    Public Overrides Sub Synchronize()
        Dim all As Boolean = True

        BeforeSynchro()
        MyBase.Synchronize() 'write documents

        SynchronizeSMProps()
        WriteCatDefaults()

        If all And Base.DB.DBCat.RaiseEvents Then Base.DB.DBCat.onCategoryAdded(Me)
    End Sub
    Public Overrides Sub Synchronize(ByRef ABORT As Boolean)
        BeforeSynchro()
        MyBase.Synchronize(ABORT) 'write documents

        SynchronizeSMProps()
        WriteCatDefaults()
    End Sub
    Public Overloads Sub Synchronize(ByRef Abort As Boolean, ByVal guids As System.Collections.Generic.Dictionary(Of String, String))
        BeforeSynchro()
        MyBase.Synchronize(Abort, guids) 'write documents

        SynchronizeSMProps()
        WriteCatDefaults()
    End Sub

    ''' <summary>
    ''' When a default fails to store, the part name of the document it belongs to is looked up for
    ''' the error message. The search runs first by document ID and then by key for a negative ID,
    ''' and an empty name is reported if both fail.
    ''' </summary>
    Protected Sub WriteCatDefaults()
        Dim Path As String
        For Each val As Base.I_Value In Defaults
            If Not Base.DB.DBCat.AddCatDefault(val, ID) Then
                Path = ""
                For Each entry As DictionaryEntry In Me
                    If DirectCast(entry.Value, Base.I_SMAPDocument).ID = val.ID_Doc Then
                        Path = (DirectCast(entry.Value, Base.I_SMAPDocument).PartName)
                        Exit For
                    End If
                Next

                ' And does not short-circuit, but the AndAlso part only runs when val.ID_Doc is
                ' negative.
                If Path = "" And val.ID_Doc < 0 AndAlso Contains(val.ID_Doc) Then Path = (CType(Item(val.ID_Doc), Base.I_SMAPDocument).PartName)

                OnDBError(Path, Singleton(Of LRS).Instance.Item("Category.DefaultError", "#<Category.DefaultError>"))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Deletes the stored defaults of each document listed in Defaults under this category's ID.
    ''' BeforeSynchro calls it only when ID &gt; 0.
    ''' </summary>
    Public Sub DeleteDefaults()
        For Each vdef As Base.I_Value In Defaults
            Base.DB.DBCat.DeleteCatDefault(vdef.ID_Doc, Me.ID)
        Next
    End Sub

    ''' <summary>
    ''' If WriteCat gives the category a new ID, the SMAP property rows are moved from the old ID to
    ''' the new one before Id_Changed is raised.
    ''' </summary>
    Public Sub DB_Write_Cat()
        Dim oldId = ID
        Base.DB.DBCat.WriteCat(Me)
        If ID <> oldId Then
            ChangeSMPropsID_cat(oldId, ID)
            RaiseEvent Id_Changed(oldId)
        End If
    End Sub

    ''' <summary>
    ''' A property whose unit class fails TestUnitclass for this category is not written. An error
    ''' naming the branch and the property is raised for it.
    ''' </summary>
    Private Sub SynchronizeSMProps()
        Dim prop As SMAPPropDef
        For Each prop In SmapProps
            If Base.DB.DBCat.TestUnitclass(Me.ID, prop.ID, prop.UnitClass) Then
                prop.Synchronize()
            Else
                OnDBError(Branch, String.Format(Singleton(Of LRS).Instance.Item("strWrongUnitclass", "#<strWrongUnitclass>"), Branch, prop.Name))
            End If
        Next
    End Sub

#End Region
    ''' <summary>
    ''' A category with no database ID yet is left alone. Otherwise the base refresh runs, then the
    ''' defaults reload for the new filter.
    ''' </summary>
    Public Overrides Sub onFilterChanged()
        If ID <= 0 Then Return
        MyBase.onFilterChanged()
        DB_Load_Defaults()
    End Sub
#End Region

    ''' <summary>
    ''' Defaults pointing at oldId are moved to the document's current ID before the base handler
    ''' runs, so WriteCatDefaults stores them under the right document.
    ''' </summary>
    Public Overrides Sub OnDocIDChanged(oldId As Integer)
        Dim d = Me(oldId)
        If d IsNot Nothing Then
            For Each val As Base.I_Value In Defaults
                If val.ID_Doc = oldId Then val.ID_Doc = d.ID
            Next
        End If
        MyBase.OnDocIDChanged(oldId)
    End Sub

    ''' <summary>
    ''' Documents are hooked to onBeforeRegistration only while a file is being read, so documents
    ''' loaded from the database skip the version check.
    ''' </summary>
    Public Overrides Function getNew(ByVal id_cat As Integer) As Base.I_SMAPDocument
        Dim newDoc = CType(MyBase.getNew(id_cat), StdDocument)
        If m_ReadingSIfromFile Then AddHandler newDoc.BeforeRegistate, AddressOf Me.onBeforeRegistration
        Return newDoc
    End Function

    ''' <summary>
    ''' The result becomes the cancel flag. False means registration goes on using the existing
    ''' row's id_doc, and True means it is cancelled. Row 0 of the lookup is the record kept, and
    ''' rows 1 and up are removed, with their links moved to row 0. For example, an incoming 7
    ''' against a stored 5 takes id_doc and is registered.
    ''' </summary>
    Private Function CheckVer(ByRef sender As DBDocument) As Boolean
        Dim DT = Base.DB.DBDoc.std_GUIDVerID(sender)
        If DT Is Nothing Then Return NoCheckVer(sender)
        Dim docVer As Integer = CInt(DT.Rows(0)("Version")), status As Base.STATUS = CType(CInt(DT.Rows(0)("status")), Base.STATUS), id_doc As Integer = CInt(DT.Rows(0)("id_doc")), prodType As Integer = CInt(DT.Rows(0)("sCatalog"))
        ' When both the stored and the incoming version are below VersionToCheck, NoCheckVer
        ' decides, unless both catalog values are 0.
        If docVer < Base.Settings.VersionToCheck.ToInteger And sender.GUIDVer.Version.CompareTo(Base.Settings.VersionToCheck) = -1 Then
            If Not (prodType = 0 And Catalog = 0) Then Return NoCheckVer(sender)
        End If
        If sender.GUIDVer.Version.ToInteger > docVer Then
            For i As Integer = 1 To DT.Rows.Count - 1
                Dim curId As Integer = CInt(DT.Rows(i)("id_doc"))
                Base.DB.DBDoc.RemoveDoc(curId, False)
                Base.DB.DBDoc.UpdateLink(curId, id_doc)
            Next
            sender.ID = id_doc
            Return False
        ElseIf docVer = sender.GUIDVer.Version.ToInteger Then
            If DT.Rows.Count > 1 Then
                For i As Integer = 1 To DT.Rows.Count - 1
                    Dim curId As Integer = CInt(DT.Rows(i)("id_doc"))
                    Base.DB.DBDoc.RemoveDoc(curId, False)
                    Base.DB.DBDoc.UpdateLink(curId, id_doc)
                Next
            End If
            ' With equal versions, the existing id is reused in every case except an incoming
            ' MANAGED document against a stored NOT_MANAGED row. That case falls through and is
            ' cancelled.
            If (status = Base.STATUS.MANAGED And sender.StatusID = Base.STATUS.NOT_MANAGED) Or status = Base.STATUS.OBSOLETE Or
                 Not (sender.StatusID = Base.STATUS.MANAGED And status = Base.STATUS.NOT_MANAGED) Then
                sender.ID = id_doc
                Return False
            End If
        End If
        ' An incoming version lower than the stored one, or the status case above, also ends here:
        ' duplicates are merged and registration is cancelled.
        For i As Integer = 1 To DT.Rows.Count - 1
            Dim curId As Integer = CInt(DT.Rows(i)("id_doc"))
            Base.DB.DBDoc.RemoveDoc(curId, False)
            Base.DB.DBDoc.UpdateLink(curId, id_doc)
        Next
        Return True
    End Function

    ''' <summary>
    ''' CheckVersion chooses between the full version comparison and NoCheckVer.
    ''' </summary>
    Protected Sub onBeforeRegistration(ByRef cancel As Boolean, ByRef sender As DBDocument)
        If CheckVersion Then
            cancel = CheckVer(sender)
        Else
            cancel = NoCheckVer(sender)
        End If
    End Sub


End Class
End Namespace
