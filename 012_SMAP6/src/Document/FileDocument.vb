' Wraps a document file on disk, including "link" files: files whose extension the CAD layer does
' not support, paired with a companion file through LNKPrefix/DATPrefix naming. Setting FilePath
' classifies the file and resolves the companion; the display members then report the companion's
' path and name. The file operations copy, move and delete both files, then reassign FilePath so
' the pairing is resolved again. Link reading fills Links and InterPLinks through CADMan, lets
' MissingLink handlers abort, and can recurse through linked documents, tracking visited paths.
Imports SMAP6.Base.FileServer
Imports SMAP6.Base
Imports SMAP6.Base.Cad
Imports AlleVia.Common.Streams
Imports SMAP6.Base.FileServer.FILE_TIME
Imports SMAP6.Base.DOCATTRIB
Imports AlleVia.Common
Namespace Document

Public Class FileDocument
    Inherits Document
    Implements I_LinkHolder

#Region "NESTED CLASSES"
    Public Class CannotReadPropertiesException
        Inherits MultiLangException
        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' <summary>
    ''' Raised when standard ncf file cannot be resolved; bcs .dat file is missing
    ''' </summary>
    Public Class NCFCannotResolveException
        Inherits MultiLangException
        Public Sub New(ByVal file As String)
            MyBase.New(file)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub
    End Class
#End Region

#Region "EVENTS"
    Public Delegate Sub LinkReadEventHandler(ByVal d As Document)

    Public Event LinkRead As LinkReadEventHandler

    ''' <summary>
    ''' Abort is ByRef so a MissingLink handler can set it to stop link loading; ChecklnkExist then
    ''' returns True and the caller leaves its loaded flag unset.
    ''' </summary>
    Public Delegate Sub MissingLinkEventHandler(ByVal d As I_Document, ByVal missing As String, ByRef Abort As Boolean)

    ''' <summary>
    ''' During file_readmainlinks if link is missing
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Event MissingLink As MissingLinkEventHandler

    Protected Sub OnMissingLink(ByVal d As I_Document, ByVal missing As String, ByRef Abort As Boolean)
        RaiseEvent MissingLink(d, missing, Abort)
    End Sub
#End Region

#Region "NCF"
    ''' <summary>
    ''' Shared path of the template link file in the application's startup folder; ncf_SetDefLink
    ''' points the row at it.
    ''' </summary>
    Private Shared NCFLink As String = BuildPath(System.Windows.Forms.Application.StartupPath, CADMan.LNKTemplate)

    ''' <summary>
    ''' Returns true if file is ncf
    ''' </summary>
    Public Function IsLink() As Boolean
        Return m_NCF
    End Function
    ''' <summary>
    ''' Sets filepath and checks if file is supported by NVI.
    ''' <seealso cref="IsLink"></seealso>
    ''' </summary>
    Public Overrides Property FilePath() As String
        Get
            Return MyBase.FilePath
        End Get
        Set(ByVal Value As String)
            MyBase.FilePath = Value
            ' The parameterless constructor passes this exact path, so the setter stores it but
            ' skips link classification and resolution.
            If FilePath = "@#$%^&\\\\\$%//" Then Return
            m_NCF = False
            If Value = "" Then Return
            ' Any extension the CAD layer cannot open is treated as a link; ResolveNCF then
            ' confirms or clears m_NCF, or throws.
            If Not CADMan.IsExtensionSupported(Extension) Then
                m_NCF = True
                ' While an update is in progress, resolution is deferred; EndUpdate only rebuilds
                ' the display path from the existing LinkFN and does not search for the companion.
                If Not m_DuringUpdate Then
                    ResolveNCF(Value)
                End If
            End If
        End Set
    End Property

    Public Overrides Property ID() As Integer
        Get
            Return MyBase.ID
        End Get
        Set(ByVal Value As Integer)
            MyBase.ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Two cases. For an NCFExt file named with LNKPrefix, it looks in the same folder for any file
    ''' whose name swaps LNKPrefix for DATPrefix, e.g. LNKPrefix+"abc" finds DATPrefix+"abc.*", and
    ''' records the first match as LinkFN. For any other unsupported file named with DATPrefix, it
    ''' finds the matching LNKPrefix file and reassigns FilePath to it, which re-enters the setter
    ''' and resolves from the link side.
    ''' </summary>
    Protected Overridable Sub ResolveNCF(ByVal val As String)
        Dim par As String = GetParentFolderName(val)
        If Extension.ToUpper = NCFExt.ToUpper Then
            If FileNameWE.StartsWith(LNKPrefix) Then
                ' Replace swaps every occurrence of the prefix in the name, not only the leading
                ' one.
                Dim datFiles As String() = GetFiles(par, (FileNameWE & ".*").Replace(LNKPrefix, DATPrefix))
                If datFiles.Length = 0 Then
                    m_NCF = False
                    Throw New NCFCannotResolveException(val)
                Else
                    m_Row.LinkFN = GetFileName(datFiles(0))
                    CreateNCFDisplayPath()
                End If
            Else
                m_NCF = False
            End If
        Else
            If FileNameWE.StartsWith(DATPrefix) Then
                Dim t As String() = GetFiles(par, (FileNameWE & ".*").Replace(DATPrefix, LNKPrefix))
                If t.Length = 0 Then
                    Throw New NCFCannotResolveException(val)
                Else
                    ' Reassigning FilePath recurses through the setter, so the resulting state is
                    ' the one resolved for the link file.
                    FilePath = t(0)
                End If
            Else
                ' An unsupported file with neither naming pattern cannot be paired, so it is
                ' rejected.
                Throw New NCFCannotResolveException(val)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the document onto the shared template link while keeping the previous path as the
    ''' display path, so the user still sees the real file.
    ''' </summary>
    Protected Sub ncf_SetDefLink()
        Dim tmp As String = FilePath
        m_Row.Filepath = NCFLink
        m_FilenameWE = GetFileNameWithoutExtension(CADMan.LNKTemplate)
        m_Ext = NCFExt
        m_NCFdisplayPath = tmp
    End Sub

    Protected Sub CreateNCFDisplayPath()
        ' The companion is always taken to sit in the same folder as the link file.
        m_NCFdisplayPath = BuildPath(GetParentFolderName(FilePath), m_Row.LinkFN)
    End Sub

    ''' <summary>
    ''' Returns displaypath if file is ncf. Otherwise it returns filepath
    ''' <seealso cref="IsLink"></seealso>
    ''' </summary>
    Public Overrides Function DisplayPath() As String
        If m_NCF Then Return m_NCFdisplayPath
        Return FilePath
    End Function

    Public Overrides Function DisplayExtension() As String
        If m_NCF Then Return GetExtensionName(DisplayPath)
        Return Extension
    End Function
    Public Overrides Function DisplayFileName() As String
        If m_NCF Then Return m_Row.LinkFN
        Return FileName
    End Function

    Public Overrides Function DisplayFileNameWE() As String
        If m_NCF Then Return GetFileNameWithoutExtension(m_Row.LinkFN)
        Return FileNameWE
    End Function
    ''' <summary>
    ''' Completes a deferred FilePath change; for links it rebuilds the display path from the LinkFN
    ''' already in the row.
    ''' </summary>
    Public Overrides Sub EndUpdate()
        MyBase.EndUpdate()
        If m_NCF Then CreateNCFDisplayPath()
    End Sub
#End Region

#Region "PROPERTIES"
    Protected m_FilePropsloaded As Boolean = False
    Public Property File_PropsLoaded() As Boolean
        Get
            Return m_FilePropsloaded
        End Get
        Set(ByVal value As Boolean)
            m_FilePropsloaded = value
        End Set
    End Property
    ''' <summary>
    ''' Load file properties from file
    ''' </summary>
    ''' <remarks>If document is active, properties are loaded from active document. Otherwise they are loaded from file</remarks>
    Public Overridable Function File_ReadProps(Optional ByVal bOnlySupported As Boolean = True, Optional ByVal bClearProps As Boolean = True) As Boolean
        If m_CadActDoc Then
            m_FilePropsloaded = CADMan.ReadAllProps(Properties, bOnlySupported, bClearProps)
        Else
            If Not m_FilePropsloaded Then
                m_FilePropsloaded = CADMan.ReadAllProps(Properties, FilePath, bOnlySupported, bClearProps)
                LoadVirtualProps(True)
            End If
        End If
        Return m_FilePropsloaded
    End Function
    Public Sub ReloadVirtualProps()
        LoadVirtualProps(False)
    End Sub
    ''' <summary>
    ''' Loads virtual properties from file and sets
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub LoadVirtualProps(ByVal create As Boolean)
        Dim d As Date
        If create Then
            Try
                Properties.Add(New ValueDef(GetFileName(FilePath), Cache.StdProperties.VirtualStartPos + 1))
            Catch : End Try
            Try
                Properties.Add(New ValueDef(Extension.ToUpper, Cache.StdProperties.VirtualStartPos + 2))
            Catch : End Try
            d = GetFileTime(FilePath, cTIME_CREATION)
            ' Round-tripping through the short date string drops the time of day: 14:35 on a given
            ' day becomes 00:00 of that day, so only the date is stored, as a FILETIME number.
            d = Date.Parse(d.ToShortDateString)

            Try
                Properties.Add(New ValueDef(d.ToFileTimeUtc.ToString, Cache.StdProperties.VirtualStartPos + 4))
            Catch : End Try
            d = GetFileTime(FilePath, cTIME_MODIFIED)
            d = Date.Parse(d.ToShortDateString)
            Try
                Properties.Add(New ValueDef(d.ToFileTimeUtc.ToString, Cache.StdProperties.VirtualStartPos + 6))
            Catch : End Try
            d = GetFileTime(FilePath, cTIME_ACCESS)
            d = Date.Parse(d.ToShortDateString)

            Try
                Properties.Add(New ValueDef(d.ToFileTimeUtc.ToString, Cache.StdProperties.VirtualStartPos + 5))
            Catch : End Try
        Else
            Try
                Properties.Virtual(VIRTUAL_ID.filename) = FileName
            Catch : End Try

            ' Unlike the other assignments in this branch, this one has no Try, so a failure here
            ' reaches the caller.
            Properties.Virtual(VIRTUAL_ID.fileext) = Extension
            d = GetFileTime(FilePath, cTIME_CREATION)
            d = Date.Parse(d.ToShortDateString)
            Try
                Properties.Virtual(VIRTUAL_ID.file_created) = d.ToFileTimeUtc.ToString
            Catch : End Try
            d = GetFileTime(FilePath, cTIME_MODIFIED)
            d = Date.Parse(d.ToShortDateString)
            Try
                Properties.Virtual(VIRTUAL_ID.file_modified) = d.ToFileTimeUtc.ToString
            Catch : End Try
            d = GetFileTime(FilePath, cTIME_ACCESS)
            d = Date.Parse(d.ToShortDateString)
            Try
                Properties.Virtual(VIRTUAL_ID.file_accessed) = d.ToFileTimeUtc.ToString
            Catch : End Try
        End If
    End Sub

    ''' <summary>
    ''' Saves document properties to file
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Function File_WriteProps() As Boolean
        ' The active CAD document is written in memory; otherwise the file at FilePath is written.
        If m_CadActDoc Then
            Return CADMan.WriteAllProps(Properties, True)
        Else
            Return CADMan.WriteAllProps(FilePath, Properties, True, False)
        End If
    End Function

#End Region

#Region "New"
    Public Sub New(ByVal aFilePath As String)
        MyBase.New(aFilePath)
    End Sub

    Public Sub New(ByVal aFilePath As String, ByVal PropDef As I_PropArray)
        MyBase.New(aFilePath, PropDef)

    End Sub

    Public Sub New(ByVal PropDef As I_PropArray)
        MyBase.New(PropDef)
    End Sub

    Public Sub New()
        ' Constructs with the fixed path that FilePath and CAD_Place check for, so no link
        ' resolution runs and placing is refused.
        MyBase.New("@#$%^&\\\\\$%//")
    End Sub
#End Region

#Region "OPERATIONS"
    ''' <summary>
    ''' Copy file to new location. ChangeLoc=true mmeans that document will be using new location (new filepath, new id (not inserted yet), for ncf files (.dat) - new .lnk filename is assigned)
    ''' </summary>
    ''' <returns></returns>
    Public Function Copy(ByVal newPath As String, ByVal bChangeLoc As Boolean) As Boolean
        ' Only files not open as the active CAD document are copied; for the active one it returns
        ' False and copies nothing.
        If Not m_CadActDoc Then
            'copy file
            CADMan.im_Copy_file(FilePath, newPath)

            Dim r As String = GetFileNameWithoutExtension(newPath)
            If m_NCF Then
                'copy .lnk file
                If r.StartsWith(LNKPrefix) Then
                    ' When the new name uses LNKPrefix, the companion name is derived from it:
                    ' DATPrefix, the new name after its first four characters, and the current
                    ' display extension.
                    r = DATPrefix & r.Substring(4) & "." & DisplayExtension()
                Else
                    r = m_Row.LinkFN
                End If
                ' The companion is copied before FilePath is reassigned below, because the setter
                ' searches the new folder for it.
                CADMan.im_Copy_file(DisplayPath(), BuildPath(GetParentFolderName(newPath), r))
            End If
            If Not bChangeLoc Then Return True
            ' -1 marks the document as not yet stored under its new location.
            ID = -1
            If m_NCF Then
                'change .lnk filename in header
                If r.StartsWith(DATPrefix) Then m_Row.LinkFN = r
            End If
            'change filepath from old to new
            FilePath = newPath
            LoadVirtualProps(False)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Moves file to new location. If ncf file then copy lnk file too.
    ''' </summary>
    ''' <returns></returns>
    Public Function Move(ByVal newPath As String) As Boolean
        If Not m_CadActDoc Then
            ' Both the link file and its companion are checked, because a half-finished move would
            ' break the pair.
            If IsLocked(DisplayPath) OrElse IsLocked(FilePath) Then Throw New Exception("Cannot move file - file is locked!")
            'move file
            CADMan.im_Move_file(FilePath, newPath)
            Dim r As String = GetFileNameWithoutExtension(newPath)
            If m_NCF Then
                'move .lnk file
                If r.StartsWith(LNKPrefix) Then
                    ' LinkFN is updated before the move so the companion gets the new name, while
                    ' DisplayPath below still returns the companion's old location.
                    m_Row.LinkFN = DATPrefix & r.Substring(4) & "." & DisplayExtension()
                End If
                CADMan.im_Move_file(DisplayPath(), BuildPath(GetParentFolderName(newPath), CStr(Me.Val(DOCATTRIB.LinkFN))))
            End If
            'change filepath from old to new
            FilePath = newPath
            LoadVirtualProps(False)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Deletes file and depending links-ncf
    ''' </summary>
    Public Function Delete() As Boolean
        ' The companion is deleted only for links; for the active CAD document nothing is deleted
        ' and False is returned.
        If Not m_CadActDoc Then
            CADMan.DeleteFile(FilePath)
            If m_NCF Then
                DeleteFile(DisplayPath, True)
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Overridable factories let subclasses choose the concrete collection types used for imports,
    ''' links and display lists.
    ''' </summary>
    Protected Overridable Function GetNewArray() As I_DocArray
        Return New FileDocArray
    End Function
    Protected Overridable Function GetLinkArray() As I_LinkArray
        Return New LinkArray
    End Function

    Protected Overridable Function GetNewDPArray() As I_DocArray
        Return New FileDisplayArray
    End Function
#End Region

#Region "ReadMainLinks"
    ''' <summary>
    ''' iL - collection of links that are loaded during rvmgetmainlinks (equals to m_link,m_inter)
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Links() As I_LinkArray Implements I_LinkHolder.Links
        Get
            ' Creating a fresh array marks both link loads as not done, so the next read refills
            ' it.
            If m_Links Is Nothing Then
                m_Links = GetLinkArray()
                m_LinksLoadedAll = False
                m_LinksLoadedMain = False
            End If
            Return m_Links
        End Get
    End Property

    Public ReadOnly Property InterPLinks() As I_LinkArray Implements I_LinkHolder.InterPLinks
        Get
            If m_InterPLinks Is Nothing Then
                m_InterPLinks = GetLinkArray()
            End If
            Return m_InterPLinks
        End Get
    End Property

    ''' <summary>
    ''' Reads main links from file. Main links has to exists (otherwise operation fails and links array is cleared). Returns number of all links.
    ''' </summary>
    ''' <returns></returns>
    Public Function File_ReadMainLinks(Optional ByVal bUseAbsolutePath As Boolean = False) As Integer
        ' Returns the cached count once main links have loaded. Otherwise it clears both arrays
        ' and asks CADMan to fill them. For unsupported files, the active CAD document, or an
        ' abort from a MissingLink handler, it returns the Integer default of 0, and the loaded
        ' flag stays False so the next call reads again.
        If CADMan.IsExtensionSupported(DisplayExtension) Then
            If m_LinksLoadedMain Then
                Return Links.Count
            Else
                Links.Clear()
                InterPLinks.Clear()
                If Not m_CadActDoc Then
                    CADMan.rvmGetMainLinks(Me, False, bUseAbsolutePath, Nothing)
                    If Not ChecklnkExist(Links) AndAlso Not ChecklnkExist(InterPLinks) Then
                        m_LinksLoadedMain = True
                        Return Links.Count
                    End If
                End If

            End If
        End If
    End Function

    ''' <summary>
    ''' Missing links raise MissingLink but are tolerated; it returns True only when a handler sets
    ''' Abort. Once set, abort stays True for the rest of the loop. The array must be a LinkArray or
    ''' the cast throws.
    ''' </summary>
    Public Function ChecklnkExist(ByVal il As I_LinkArray) As Boolean
        Dim abort As Boolean
        For Each l As I_DocDisplay In CType(il, LinkArray)
            If Not FileServer.FileExists(l.DisplayPath) Then
                OnMissingLink(Me, l.DisplayPath, abort)
                If abort Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function


#Region "ReadAllLinks"
    ''' <summary>
    ''' Recursive form: reads this document's main links, then visits each linked document found in
    ''' GlobaImportColl. mainAsmColl holds the paths already visited, so documents shared between
    ''' branches or linked in a cycle are read once.
    ''' </summary>
    Public Sub File_ReadAllLinks(ByRef GlobaImportColl As I_DocArray,
                                 ByVal mainAsmColl As System.Collections.Specialized.StringCollection,
                                 ByRef bAbort As Boolean,
                                 ByVal bForceRead As Boolean,
                                 ByVal UseDisplayP As Boolean)
        'is supported
        If CADMan.IsExtensionSupported(DisplayExtension) Then
            'is active
            If Not m_CadActDoc Then
                ' Skips the reread when everything has loaded, unless bForceRead is set.
                If m_LinksLoadedAll And Not bForceRead Then Return
                Links.Clear()
                InterPLinks.Clear()
                CADMan.rvmGetMainLinks(Me, False, False, GlobaImportColl)
                If Not ChecklnkExist(Links) AndAlso Not ChecklnkExist(InterPLinks) Then
                    m_LinksLoadedMain = True
                    fr_ReadLinkedLinks(Links, GlobaImportColl, bAbort, bForceRead, mainAsmColl, UseDisplayP)
                    fr_ReadLinkedLinks(InterPLinks, GlobaImportColl, bAbort, bForceRead, mainAsmColl, UseDisplayP)
                    m_LinksLoadedAll = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Entry point for a full read: seeds the lookup collection with this document, starts an empty
    ''' visited list and looks up linked documents by display path.
    ''' </summary>
    Public Sub File_ReadAllLinks(Optional ByVal bForceRead As Boolean = False)
        'is supported
        If CADMan.IsExtensionSupported(DisplayExtension) Then
            'is active
            If Not m_CadActDoc Then
                If m_LinksLoadedAll And Not bForceRead Then Return
                Links.Clear()
                InterPLinks.Clear()
                Dim coll As I_DocArray = GetNewDPArray()
                coll.Add(Me)
                Dim bAbort As Boolean

                Dim mainAsmColl As New System.Collections.Specialized.StringCollection
                CADMan.rvmGetMainLinks(Me, False, False, coll)
                If Not ChecklnkExist(Links) AndAlso Not ChecklnkExist(InterPLinks) Then
                    m_LinksLoadedMain = True
                    fr_ReadLinkedLinks(Links, coll, bAbort, bForceRead, mainAsmColl, True)
                    fr_ReadLinkedLinks(InterPLinks, coll, bAbort, bForceRead, mainAsmColl, True)
                    m_LinksLoadedAll = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each linked entry is looked up in GlobaImportColl by display path or file path, so the
    ''' collection must already hold every linked document as a FileDocument under that key.
    ''' </summary>
    Private Sub fr_ReadLinkedLinks(ByVal iL As I_LinkArray, ByVal GlobaImportColl As I_DocArray, ByRef bAbort As Boolean, ByVal bforceread As Boolean, ByVal mainAsmColl As System.Collections.Specialized.StringCollection, ByVal bUseDisplayP As Boolean)
        Dim fd As FileDocument
        Dim sfp As String
        For i As Integer = 0 To iL.Count() - 1
            If bUseDisplayP Then
                Dim dp As I_DocDisplay = CType(iL(i), I_DocDisplay)
                sfp = dp.DisplayPath
                fd = CType(GlobaImportColl(sfp), FileDocument)
            Else
                sfp = iL(i).FilePath
                fd = CType(GlobaImportColl(sfp), FileDocument)
            End If

            'Ak dokument este nebol spracovany spracovat ho
            If Not mainAsmColl.Contains(fd.FilePath) Then
                mainAsmColl.Add(fd.FilePath)
                fd.File_ReadAllLinks(GlobaImportColl, mainAsmColl, bAbort, bforceread, bUseDisplayP)
            End If
        Next
    End Sub

#End Region

#End Region

#Region "WriteMainLinks"
    Public Sub File_WriteMainLinks(Optional ByVal createRM As Boolean = True)
        ' With no links in memory there is nothing to save, and the RM application is not started.
        If Links.Count = 0 And InterPLinks.Count = 0 Then Return

        If m_CadActDoc Then Return
        If createRM Then CADMan.rvmStartRMApp()
        ' Try/Finally stops the RM application even when saving throws, but only if this call
        ' started it.
        Try
            CADMan.rvmSaveMainLinks(Me)
        Finally
            If createRM Then CADMan.rvmStopRMApp()
        End Try

    End Sub

#End Region

#Region "CAD PLACE"

    ''' <summary>
    ''' Vracia true ak uspesne ulozene
    ''' </summary>    
    ''' <returns></returns>    
    Public Function CAD_Place(ByVal embed As Boolean, ByVal simplify As Boolean) As Boolean
        ' Refuses to place a document built with the fixed constructor path or one whose status is
        ' NOT_GENERATED.
        If FilePath = "@#$%^&\\\\\$%//" Then Return False
        If StatusID = STATUS.NOT_GENERATED Then Return False
        CADMan.pf_Place(FilePath, embed, simplify, Settings.SMAPFolder)
        Return True
    End Function

#End Region

#Region "Properties"

    Public Function FileExists() As Boolean
        ' For a link, both the link file and its companion must exist; otherwise DisplayPath
        ' equals FilePath and the same file is checked twice.
        Return FileServer.FileExists(FilePath) AndAlso FileServer.FileExists(DisplayPath())
    End Function
    Public ReadOnly Property HasVariant() As Boolean
        Get
            ' Scans the loaded properties only; it returns False if properties have not been read.
            For Each i As PropValTwin In Properties
                If i.SmapTyp = PROP_CLASS.VARIANT_CODE Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property DisplayPathText() As String
        Get
            Return GetDisplayPath(DisplayPath)
        End Get
    End Property

#End Region

End Class
End Namespace
