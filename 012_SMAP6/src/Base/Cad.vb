Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SolidEdge.Constant.Interop

Namespace Base.Cad
    Public Enum CheckSelectSetMode
        ''' <summary>
        ''' These are the values callers pass to CheckSelectSetFile.
        ''' </summary>
        PARTEDITOR = 0
        PLACE = 1
    End Enum

    ''' <summary>Columns of the CAD material table.</summary>
    Public Enum IM_HEADERS
        ''' <summary>
        ''' Order matters: GetMaterialValue asks the CAD for column header minus one, so FACESTYLE
        ''' is CAD column 0, DENS column 3 and ELONGATION column 11.
        ''' </summary>
        NAME = 0
        FACESTYLE = 1
        FILLSTYLE = 2
        VSPLUSSTYLE = 3
        DENS = 4
        THERMAL_EXP = 5
        THERMAL_COND = 6
        SPEC_HEAT = 7
        ELASTICITY = 8
        POISSON = 9
        YIELD_STRESS = 10
        ULTIMATE_STRESS = 11
        ELONGATION = 12
    End Enum

    ''' <summary>The CAD client the suite shares (documents, properties, materials).</summary>
    Public Module CadServer
        ''' <summary>
        ''' Creating the client does not reach the CAD. The CAD is joined or started only by Connect
        ''' or on the first use of App.
        ''' </summary>
        Public CADMan As New CADClient
    End Module

    ''' <summary>
    ''' Drives the CAD system through its automation interface ("SolidEdge.Application"), late
    ''' bound. A document named by its path is used when it is open and otherwise opened for the
    ''' call; a document given as Nothing is the active one.
    ''' </summary>
    Public Class CADClient
        ''' <summary>
        ''' This id is used both to join a running instance (GetObject) and to start a new one
        ''' (CreateObject).
        ''' </summary>
        Public Const PROG_ID As String = "SolidEdge.Application"
        ''' <summary>Language the CAD system is installed in (material names are in it); set when the CAD is started.</summary>
        Public Shared CADInstallLang As Language = Language.English
        ''' <summary>
        ''' Extensions are stored lower case without a dot. IsExtensionSupported brings its argument
        ''' to this form before comparing.
        ''' </summary>
        Private Shared ReadOnly CAD_EXTENSIONS As String() = {"par", "psm", "asm", "dft", "pwd"}
        ''' <summary>
        ''' These are the property set names. PropsOf matches them ignoring case, while the add path
        ''' of WriteProp passes them to Properties.Item unchanged.
        ''' </summary>
        Private Const SET_SUMMARY As String = "SummaryInformation"
        Private Const SET_DOCSUMMARY As String = "DocumentSummaryInformation"
        Private Const SET_PROJECT As String = "ProjectInformation"
        Private Const SET_MECHANICAL As String = "MechanicalModeling"
        Private Const SET_EXTENDED As String = "ExtendedSummaryInformation"
        Private Const SET_CUSTOM As String = "Custom"

        ''' <summary>
        ''' Nothing means not connected. Every member that goes through App connects on demand, and
        ''' Quit resets this field.
        ''' </summary>
        Private m_App As Object
        ''' <summary>
        ''' g_AssignDocNumRev reads this cached flag. ManagedMode stores it even when the CAD
        ''' rejects the mode.
        ''' </summary>
        Private m_Managed As Boolean = False
        ''' <summary>
        ''' This holds the visibility asked for while no instance is held. The Visible getter
        ''' returns it until an instance exists.
        ''' </summary>
        Private m_Visible As Boolean = False

        Public ReadOnly Property nCadType As CAD_TYPE
            Get
                Return CAD_TYPE.SolidEdge
            End Get
        End Property

        ''' <summary>File name of the part that stands for a linked non-CAD file (next to the program).</summary>
        Public ReadOnly Property LNKTemplate As String
            Get
                Return "NCFLink." & FileServer.NCFExt
            End Get
        End Property

        Public Function IsExtensionSupported(ByVal ext As String) As Boolean
            ' Nothing gives False. TrimStart drops every leading dot and ToLower the case, so
            ' ".PAR" and "par" are both supported but "txt" is not.
            If ext Is Nothing Then Return False
            Return CAD_EXTENSIONS.Contains(ext.TrimStart("."c).ToLower)
        End Function

#Region "connection"
        Public Function IsConnected() As Boolean
            ' This only tests whether a reference is held; the CAD itself is not queried.
            Return m_App IsNot Nothing
        End Function

        ''' <summary>Joins the running CAD, else starts one (bVisible shows it).</summary>
        Public Sub Connect(Optional ByVal bVisible As Boolean = True)
            ' A second call keeps the instance already held and ignores bVisible.
            If m_App IsNot Nothing Then Return
            Try
                ' GetObject without a path joins a running instance and throws when none runs;
                ' only then is a new one started. A joined instance keeps its own visibility and
                ' leaves CADInstallLang unchanged.
                m_App = GetObject(, PROG_ID)
            Catch ex As Exception
                CAD_Create_Object(bVisible)
            End Try
        End Sub

        ''' <summary>Starts a CAD instance of its own.</summary>
        Public Sub CAD_Create_Object(ByVal bVisible As Boolean)
            m_App = CreateObject(PROG_ID)
            ' Visible is set after m_App, so the setter reaches the new instance and also records
            ' the value in m_Visible.
            Visible = bVisible
            Dim lcid As Object = Nothing
            ' The default user language id comes back through the by-reference argument and is
            ' turned into a Language. This is the only place CADInstallLang is set.
            m_App.GetGlobalParameter(SolidEdge.Framework.Interop.ApplicationGlobalConstants.seApplicationGlobalDefaultUserLangID, lcid)
            CADInstallLang = LRS.LangFromLCID(CInt(lcid))
        End Sub

        ''' <summary>Works with an instance the caller already has.</summary>
        Public Sub SetUpCADInstance(ByVal app As Object)
            ' Any instance already held is replaced without being quit. Neither m_Visible nor
            ' CADInstallLang is applied here.
            m_App = app
        End Sub

        Public Sub Quit()
            If m_App Is Nothing Then Return
            ' The Finally clears the reference even if Quit throws, so the next use of App
            ' connects again; the exception still reaches the caller.
            Try
                m_App.Quit()
            Finally
                m_App = Nothing
            End Try
        End Sub

        Private ReadOnly Property App As Object
            Get
                ' Connecting here passes False, so a CAD started implicitly stays hidden. Any
                ' member below that reads App may start the CAD.
                If m_App Is Nothing Then Connect(False)
                Return m_App
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                ' Without an instance the remembered value is returned, so reading Visible never
                ' starts the CAD.
                If m_App Is Nothing Then Return m_Visible
                Return m_App.Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
                If m_App IsNot Nothing Then m_App.Visible = value
            End Set
        End Property

        Public Property DisplayAlerts As Boolean
            Get
                ' This goes through App, so even reading the property connects.
                Return App.DisplayAlerts
            End Get
            Set(value As Boolean)
                App.DisplayAlerts = value
            End Set
        End Property

        ''' <summary>Whether the CAD works with its data-management (managed) mode.</summary>
        Public Property ManagedMode As Boolean
            Get
                Return m_Managed
            End Get
            Set(value As Boolean)
                ' The flag is stored first and any error from the CAD call is swallowed, so the
                ' flag can differ from the CAD's real mode. Setting the property also connects.
                m_Managed = value
                Try
                    App.SolidEdgeTCE.SetTeamCenterMode(value)
                Catch ex As Exception
                End Try
            End Set
        End Property

        Public Sub SetDelayCompute(ByVal bDelay As Boolean)
            App.DelayCompute = bDelay
        End Sub
#End Region

#Region "documents"
        ''' <summary>The open document with this path, Nothing when it is not open.</summary>
        Private Function FindOpen(ByVal path As String) As Object
            ' Both sides go through GetLocalPath and are compared ignoring case, so two spellings
            ' of the same file match. The first matching open document is returned.
            Dim local As String = FileServer.GetLocalPath(path)
            For Each d As Object In App.Documents
                If String.Equals(FileServer.GetLocalPath(CStr(d.FullName)), local, StringComparison.OrdinalIgnoreCase) Then Return d
            Next
            Return Nothing
        End Function

        ''' <summary>The document: Nothing gives the active one, a path the open one with it.</summary>
        Private Function GetDoc(ByVal doc As Object) As Object
            ' Nothing needs an active document, and a string needs that document to be open;
            ' otherwise both throw InvalidOperationException. Any other object is used as the
            ' document itself.
            If doc Is Nothing Then
                If App.ActiveDocument Is Nothing Then Throw New InvalidOperationException("No active CAD document.")
                Return App.ActiveDocument
            End If
            If TypeOf doc Is String Then
                Dim d As Object = FindOpen(CStr(doc))
                If d Is Nothing Then Throw New InvalidOperationException("Document is not open: " & CStr(doc))
                Return d
            End If
            Return doc
        End Function

        ''' <summary>Runs work on the document with the path; opens (and afterwards saves and closes) it when it is not open.</summary>
        Private Function WithDocument(Of T)(ByVal path As String, ByVal bSave As Boolean, ByVal work As Func(Of Object, T)) As T
            Dim d As Object = FindOpen(path)
            ' A document that is already open only gets the work. It is neither saved nor closed,
            ' even with bSave, so the user's open document stays as it is.
            If d IsNot Nothing Then Return work(d)
            d = App.Documents.Open(FileServer.GetLocalPath(path))
            Try
                Dim r As T = work(d)
                If bSave Then d.Save()
                Return r
            Finally
                ' The Finally closes the document even when work or Save throws. With bSave False,
                ' nothing the work changed is saved.
                d.Close(False)
            End Try
        End Function

        Public Sub g_DocOpen(ByVal path As String, ByVal bHidden As Boolean)
            ' The document is opened only when none with this path is open, so repeated calls do
            ' not open it twice.
            If FindOpen(path) Is Nothing Then App.Documents.Open(FileServer.GetLocalPath(path))
        End Sub

        ''' <summary>Saves the open document under a new name and closes it.</summary>
        Public Sub g_SaveAsClose(ByVal path As String, ByVal newPath As String)
            ' The document must already be open, or GetDoc throws. After SaveAs the document is
            ' the new file, which is then closed; the file at path stays as last saved on disk.
            Dim d As Object = GetDoc(path)
            d.SaveAs(FileServer.GetLocalPath(newPath))
            d.Close(False)
        End Sub

        Public Sub g_Fit(ByVal doc As Object)
            Dim d As Object = GetDoc(doc)
            ' Activating first makes this document's window the active window that FitEx then
            ' fits.
            d.Activate()
            If App.ActiveWindow IsNot Nothing Then App.ActiveWindow.FitEx(0)
        End Sub

        ''' <summary>Makes the family member the active one.</summary>
        Public Sub g_SetFamilyMember(ByVal member As String, ByVal doc As Object)
            Dim d As Object = GetDoc(doc)
            ' The first member whose name matches ignoring case is applied. No match throws
            ' ArgumentException.
            For Each m As Object In d.FamilyMembers
                If String.Equals(CStr(m.Name), member, StringComparison.OrdinalIgnoreCase) Then
                    m.Apply()
                    Return
                End If
            Next
            Throw New ArgumentException("No family member " & member)
        End Sub

        Public Sub g_UpdateVariables(ByVal doc As Object)
            Dim d As Object = GetDoc(doc)
            ' A document without a Models collection is left alone; otherwise every model is
            ' recomputed.
            If d.Models IsNot Nothing Then
                For Each m As Object In d.Models
                    m.Recompute()
                Next
            End If
        End Sub

        Private Function FindVariable(ByVal d As Object, ByVal name As String) As Object
            ' Returns the first variable whose name matches ignoring case, or Nothing when none
            ' does.
            For Each v As Object In d.Variables
                If String.Equals(CStr(v.Name), name, StringComparison.OrdinalIgnoreCase) Then Return v
            Next
            Return Nothing
        End Function

        ''' <summary>Sets a variable of the document; value in unit (e.g. "mm") or in the document's units when unit is empty.</summary>
        Public Sub g_VariableEdit(ByVal name As String, ByVal value As String, ByVal unit As String, ByVal doc As Object)
            Dim d As Object = GetDoc(doc)
            Dim v As Object = FindVariable(d, name)
            If v Is Nothing Then Throw New ArgumentException("No variable " & name)
            ' CDbl follows the current culture and throws on text that is not a number.
            Dim n As Double = CDbl(value)
            If Not String.IsNullOrEmpty(unit) Then
                ' The unit string first gives its unit class, then UnitMan converts the number
                ' from that unit before it is stored. With no unit the number is stored unchanged.
                Dim uc As UNIT_CLASS = UnitMan.UnitClassFromUnit(unit)
                n = UnitMan.ValueFromUnit(n, uc, UnitMan.UnitFromString(unit, uc))
            End If
            v.Value = n
        End Sub

        ''' <summary>Sets the thread description of the part's thread feature with this name.</summary>
        Public Sub g_SetThreadDesc(ByVal feature As String, ByVal desc As String, ByVal norm As NORM_ID, ByVal doc As Object)
            For Each m As Object In GetDoc(doc).Models
                ' Every thread of every model is searched. The first name match gets the
                ' description and ends the search; no match throws ArgumentException.
                For Each t As Object In m.Threads
                    If String.Equals(CStr(t.Name), feature, StringComparison.OrdinalIgnoreCase) Then
                        t.ThreadDescription = desc
                        Return
                    End If
                Next
            Next
            Throw New ArgumentException("No thread feature " & feature)
        End Sub

        ''' <summary>A variable chosen from a list (DAS): the variable and its display name.</summary>
        Public Sub g_AddVarDAS(ByVal variable As String, ByVal name As String, ByVal doc As Object)
            ' The name is stored as custom property "DAS:" plus the variable, e.g. "DAS:L" for
            ' variable L. ReadDocProps leaves such names out of the custom properties.
            WriteProp(GetDoc(doc), SET_CUSTOM, "DAS:" & variable, name)
        End Sub

        Public Sub g_AddVarDynamic(ByVal variable As String, ByVal name As String, ByVal valueName As String, ByVal value As String, ByVal doc As Object)
            ' The key joins "DAS:", the variable, ":" and valueName, e.g. "DAS:L:Short", and it
            ' holds value.
            WriteProp(GetDoc(doc), SET_CUSTOM, "DAS:" & variable & ":" & valueName, value)
        End Sub

        Public Sub g_SetLocale(ByVal lcid As Integer, ByVal doc As Object)
            ' The id is stored as its decimal text in the extended summary set, in the same way as
            ' Status below.
            WriteProp(GetDoc(doc), SET_EXTENDED, "CreationLocale", lcid.ToString)
        End Sub

        ''' <summary>Sets the document status (e.g. 3 released).</summary>
        Public Sub g_SetStatus(ByVal status As Integer, ByVal doc As Object)
            WriteProp(GetDoc(doc), SET_EXTENDED, "Status", status.ToString)
        End Sub

        ''' <summary>Lets the user edit the document's file properties (name and value per property set); OK writes them back.</summary>
        Public Sub g_EditProperties(ByVal doc As Object)
            Dim d As Object = GetDoc(doc)
            Dim t As New DataTable
            ' Set and Name are read-only in the grid, so only Value can be edited.
            t.Columns.Add("Set", GetType(String)).ReadOnly = True
            t.Columns.Add("Name", GetType(String)).ReadOnly = True
            t.Columns.Add("Value", GetType(String))
            For Each pset As Object In d.Properties
                For Each p As Object In pset
                    ' A property without a value is shown as an empty string.
                    t.Rows.Add(CStr(pset.Name), CStr(p.Name), If(p.Value Is Nothing, "", CStr(p.Value)))
                Next
            Next
            ' AcceptChanges marks every filled row Unchanged, so after the dialog only the rows
            ' the user edited are Modified.
            t.AcceptChanges()
            Using frm As New Form, grid As New DataGridView, ok As New Button, cancel As New Button
                frm.Text = CStr(d.Name)
                frm.Size = New Size(500, 400)
                ok.Text = "OK" : ok.DialogResult = DialogResult.OK : ok.Dock = DockStyle.Bottom
                cancel.Text = Singleton(Of LRS).Instance("strCancel", "Cancel") : cancel.DialogResult = DialogResult.Cancel : cancel.Dock = DockStyle.Bottom
                grid.Dock = DockStyle.Fill
                grid.AllowUserToAddRows = False
                grid.DataSource = t
                frm.Controls.AddRange({grid, ok, cancel})
                frm.AcceptButton = ok
                frm.CancelButton = cancel
                ' Cancelling returns inside the Using, which still disposes the form and its
                ' controls, so nothing is written.
                If frm.ShowDialog() <> DialogResult.OK Then Return
            End Using
            ' Changes are written after the form is gone, one WriteProp per edited row, into the
            ' set and name that row shows.
            For Each r As DataRow In t.Rows
                If r.RowState = DataRowState.Modified Then WriteProp(d, CStr(r("Set")), CStr(r("Name")), CStr(r("Value")))
            Next
        End Sub

        ''' <summary>
        ''' Lets the CAD assign a document number and revision (data management); False when it
        ''' assigns none, which is so outside managed mode.
        ''' </summary>
        Public Function g_AssignDocNumRev(ByRef docNum As String, ByRef docRev As String) As Boolean
            ' Outside managed mode the CAD is not asked, and docNum and docRev keep their values.
            If Not m_Managed Then Return False
            Dim num As Object = Nothing, rev As Object = Nothing
            ' Both values come back through the by-reference arguments.
            App.SolidEdgeTCE.AssignDocumentNumberAndRevision(num, rev)
            docNum = CStr(num)
            docRev = CStr(rev)
            Return True
        End Function
#End Region

#Region "properties"
        Private Shared Function StdLocation(ByVal fid As FILE_ID, ByRef setName As String) As String
            ' setName is set before each block, so it names the set of the name returned; e.g.
            ' strTitle gives Title in SummaryInformation and strCompany gives Company in
            ' DocumentSummaryInformation. For any other id it returns Nothing and leaves setName
            ' as DocumentSummaryInformation.
            setName = SET_SUMMARY
            Select Case fid
                Case FILE_ID.strAuthor : Return "Author"
                Case FILE_ID.strComments : Return "Comments"
                Case FILE_ID.strKeywords : Return "Keywords"
                Case FILE_ID.strSubject : Return "Subject"
                Case FILE_ID.strTitle : Return "Title"
            End Select
            setName = SET_DOCSUMMARY
            Select Case fid
                Case FILE_ID.strCategory : Return "Category"
                Case FILE_ID.strCompany : Return "Company"
                Case FILE_ID.strManager : Return "Manager"
            End Select
            Return Nothing
        End Function

        Private Shared Function CadLocation(ByVal cid As CAD_ID, ByRef setName As String) As String
            ' Material, document number, revision and project name have fixed sets and names.
            ' EMPTY returns Nothing and leaves setName as it was.
            Select Case cid
                Case CAD_ID.strMaterial : setName = SET_MECHANICAL : Return "Material"
                Case CAD_ID.strDocumentNumber : setName = SET_PROJECT : Return "Document Number"
                Case CAD_ID.strRevisionNumber : setName = SET_PROJECT : Return "Revision"
                Case CAD_ID.strProjectName : setName = SET_PROJECT : Return "Project Name"
                Case CAD_ID.EMPTY : Return Nothing
            End Select
            ' Every other id becomes a custom property whose name is derived from the id.
            setName = SET_CUSTOM
            Return CadPropertyName(cid)
        End Function

        ''' <summary>"strStockNumber" gives "Stock Number".</summary>
        Private Shared Function CadPropertyName(ByVal cid As CAD_ID) As String
            ' Substring(3) drops the first three characters, and the regex puts a space only where
            ' a lower-case letter meets an upper-case one, so "StockNumber" becomes "Stock
            ' Number".
            Return Text.RegularExpressions.Regex.Replace(cid.ToString.Substring(3), "(?<=[a-z])(?=[A-Z])", " ")
        End Function

        Private Shared Function CadIDs() As CAD_ID()
            ' GetValues lists every enum member, so members sharing a value appear twice. Distinct
            ' keeps each value once, and EMPTY is dropped.
            Return CType([Enum].GetValues(GetType(CAD_ID)), CAD_ID()).Where(Function(c) c <> CAD_ID.EMPTY).Distinct.ToArray
        End Function

        Private Shared Function FileIDs() As FILE_ID()
            ' EMPTY and MAX are left out, so callers never look them up.
            Return CType([Enum].GetValues(GetType(FILE_ID)), FILE_ID()).Where(Function(f) f <> FILE_ID.EMPTY AndAlso f <> FILE_ID.MAX).ToArray
        End Function

        ''' <summary>The properties of the document's property set (a copy, so they may be deleted).</summary>
        Private Shared Function PropsOf(ByVal d As Object, ByVal setName As String) As List(Of Object)
            ' The properties are copied into a list so that callers can delete them while looping.
            ' Every set whose name matches ignoring case contributes, and an unknown set gives an
            ' empty list.
            Dim l As New List(Of Object)
            For Each pset As Object In d.Properties
                If String.Equals(CStr(pset.Name), setName, StringComparison.OrdinalIgnoreCase) Then
                    For Each p As Object In pset
                        l.Add(p)
                    Next
                End If
            Next
            Return l
        End Function

        Private Shared Function FindProp(ByVal d As Object, ByVal setName As String, ByVal name As String) As Object
            Return PropsOf(d, setName).FirstOrDefault(Function(p) String.Equals(CStr(p.Name), name, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Shared Function ReadProp(ByVal d As Object, ByVal setName As String, ByVal name As String) As String
            Dim p As Object = FindProp(d, setName, name)
            ' Nothing stands both for a missing property and for one without a value, so callers
            ' can tell unset from an empty string.
            If p Is Nothing OrElse p.Value Is Nothing Then Return Nothing
            Return CStr(p.Value)
        End Function

        Private Shared Sub WriteProp(ByVal d As Object, ByVal setName As String, ByVal name As String, ByVal value As String)
            Dim p As Object = FindProp(d, setName, name)
            ' An existing property is updated in place. Otherwise it is added to the set that
            ' Properties.Item fetches, so that set must exist in the document.
            If p IsNot Nothing Then
                p.Value = value
            Else
                d.Properties.Item(setName).Add(name, value)
            End If
        End Sub

        ''' <summary>Names the property ids 1..n of the standard file and CAD properties (ids as in Core.PropCadStart).</summary>
        Public Function GetAll_PropertyNames() As Collection
            Dim c As New Collection
            ' Collection.Add takes the item first and the key second: the id is the item and the
            ' property name the key. A Nothing name adds the id without a key, and a duplicate
            ' name makes Add throw.
            For Each f As FILE_ID In FileIDs()
                c.Add(CInt(f), StdLocation(f, Nothing))
            Next
            For Each cid As CAD_ID In CadIDs()
                ' CAD ids are offset by Core.PropCadStart() so they never coincide with the file
                ' ids added above.
                c.Add(Core.PropCadStart() + CInt(cid), CadLocation(cid, Nothing))
            Next
            Return c
        End Function

        ''' <summary>Reads the file, CAD and custom properties of the document at path into pm.</summary>
        Public Function ReadAllProps(ByVal pm As I_PropMan, ByVal path As String, ByVal bOnlySupported As Boolean, ByVal bClearProps As Boolean) As Boolean
            ' A file that does not exist gives False without touching the CAD. Otherwise the
            ' document is only read, and it is opened and closed again when it was not open.
            If Not FileServer.FileExists(path) Then Return False
            Return WithDocument(path, False, Function(d) ReadDocProps(d, pm, bOnlySupported, bClearProps))
        End Function

        ''' <summary>As ReadAllProps, from the active document.</summary>
        Public Function ReadAllProps(ByVal pm As I_PropMan, ByVal bOnlySupported As Boolean, ByVal bClearProps As Boolean) As Boolean
            Return ReadDocProps(GetDoc(Nothing), pm, bOnlySupported, bClearProps)
        End Function

        Private Function ReadDocProps(ByVal d As Object, ByVal pm As I_PropMan, ByVal bOnlySupported As Boolean, ByVal bClearProps As Boolean) As Boolean
            ' pm is used late bound through o for Clear, NewStd, NewCad and NewCustom.
            ' bOnlySupported limits the read to the classes pm supports.
            Dim o As Object = pm
            If bClearProps Then o.Clear()
            Dim setName As String = Nothing
            If Not bOnlySupported OrElse pm.IsClassSupported(PROP_CLASS.STANDARD) Then
                For Each f As FILE_ID In FileIDs()
                    Dim name As String = StdLocation(f, setName)
                    Dim v As String = ReadProp(d, setName, name)
                    ' Only properties that are present with a value are handed on, so absent ones
                    ' leave pm untouched.
                    If v IsNot Nothing Then o.NewStd(f, v)
                Next
            End If
            Dim cadNames As New List(Of String)
            For Each cid As CAD_ID In CadIDs()
                Dim name As String = CadLocation(cid, setName)
                ' cadNames collects every CAD id kept in the Custom set, even when the CAD class
                ' is not read, e.g. "Stock Number". Such properties therefore never turn up as
                ' custom ones.
                If setName = SET_CUSTOM Then cadNames.Add(name)
                If Not bOnlySupported OrElse pm.IsClassSupported(PROP_CLASS.CAD) Then
                    Dim v As String = ReadProp(d, setName, name)
                    If v IsNot Nothing Then o.NewCad(cid, v)
                End If
            Next
            If Not bOnlySupported OrElse pm.IsClassSupported(PROP_CLASS.CUSTOM) Then
                For Each p As Object In PropsOf(d, SET_CUSTOM)
                    Dim name As String = CStr(p.Name)
                    ' DAS entries from g_AddVarDAS and g_AddVarDynamic are skipped by their exact,
                    ' case-sensitive "DAS:" prefix.
                    If Not cadNames.Contains(name, StringComparer.OrdinalIgnoreCase) AndAlso Not name.StartsWith("DAS:") Then o.NewCustom(name, CStr(p.Value))
                Next
            End If
            ' Reaching this line gives True; failures surface as exceptions instead.
            Return True
        End Function

        ''' <summary>
        ''' Writes the file, CAD and custom values of pm into the document at path; values already
        ''' set in the document are kept unless bOverwrite. bRemoveCustom removes the custom
        ''' properties pm does not have.
        ''' </summary>
        Public Function WriteAllProps(ByVal path As String, ByVal pm As I_PropMan, ByVal bOverwrite As Boolean, ByVal bRemoveCustom As Boolean) As Boolean
            ' The document is saved only when this call opened it. A document that is already open
            ' is changed but left unsaved.
            Return WithDocument(path, True, Function(d) WriteDocProps(d, pm, bOverwrite, bRemoveCustom))
        End Function

        ''' <summary>As WriteAllProps, into the active document.</summary>
        Public Function WriteAllProps(ByVal pm As I_PropMan, ByVal bOverwrite As Boolean) As Boolean
            ' bRemoveCustom is False here, so no custom property of the active document is
            ' removed.
            Return WriteDocProps(GetDoc(Nothing), pm, bOverwrite, False)
        End Function

        Private Function WriteDocProps(ByVal d As Object, ByVal pm As I_PropMan, ByVal bOverwrite As Boolean, ByVal bRemoveCustom As Boolean) As Boolean
            Dim customs As New List(Of String)
            ' pm is enumerated late bound, and each item must be a PropValTwin or CType throws.
            Dim en As IEnumerator = CType(pm, Object).GetEnumerator()
            While en.MoveNext
                Dim pvt As PropValTwin = CType(en.Current, PropValTwin)
                Dim setName As String = Nothing
                Dim name As String = Nothing
                ' The class decides where the value goes. Any other class, and any id StdLocation
                ' or CadLocation cannot place, leaves name Nothing, so the entry is skipped.
                Select Case pvt.SmapTyp
                    Case PROP_CLASS.STANDARD
                        name = StdLocation(CType(pvt.Id_prop, FILE_ID), setName)
                    Case PROP_CLASS.CAD
                        ' Core.GetCADID turns the stored id into a CAD_ID before its location is
                        ' looked up.
                        name = CadLocation(Core.GetCADID(pvt.Id_prop), setName)
                    Case PROP_CLASS.CUSTOM
                        setName = SET_CUSTOM
                        name = pvt.Name
                        ' The name is recorded before the overwrite check, so a custom property
                        ' kept because it already has a value is not removed below.
                        customs.Add(name)
                End Select
                If name Is Nothing Then Continue While
                ' Without bOverwrite a value already in the document wins. An existing empty value
                ' counts as unset and is overwritten.
                If Not bOverwrite AndAlso Not String.IsNullOrEmpty(ReadProp(d, setName, name)) Then Continue While
                WriteProp(d, setName, name, pvt.strVal)
            End While
            If bRemoveCustom Then
                ' Only names from CUSTOM entries count here. Every other property in the Custom
                ' set is deleted, including DAS entries and those written for CAD ids.
                For Each p As Object In PropsOf(d, SET_CUSTOM)
                    If Not customs.Contains(CStr(p.Name), StringComparer.OrdinalIgnoreCase) Then p.Delete()
                Next
            End If
            Return True
        End Function
#End Region

#Region "materials"
        ''' <summary>The names in the CAD's material table.</summary>
        Public Function GetMaterialList(ByVal bSorted As Boolean) As String()
            Dim n As Integer = 0
            Dim list As Object = Nothing
            ' The count and the names come back through the by-reference arguments, the names as
            ' an object array.
            App.GetMaterialTable().GetMaterialList(n, list)
            Dim l As String() = CType(list, Object()).Select(Function(x) CStr(x)).ToArray
            If Not bSorted Then Return l
            ' Sorting follows the current culture and ignores case.
            Return l.OrderBy(Function(x) x, StringComparer.CurrentCultureIgnoreCase).ToArray
        End Function

        ''' <summary>A value of the material table, e.g. the density (kg/m^3; bUnit adds the unit).</summary>
        Public Function GetMaterialValue(ByVal material As String, ByVal header As IM_HEADERS, ByVal bUnit As Boolean) As String
            ' NAME needs no CAD call, and a value the CAD does not return gives an empty string.
            If header = IM_HEADERS.NAME Then Return material
            Dim v As Object = Nothing
            App.GetMaterialTable().GetMatPropValue(material, CInt(header) - 1, v)
            If v Is Nothing Then Return String.Empty
            ' Only density gets a unit suffix; every other value is returned bare, even with
            ' bUnit.
            Return CStr(v) & If(bUnit AndAlso header = IM_HEADERS.DENS, " kg/m^3", "")
        End Function

        ''' <summary>Gives the document (path, Nothing for the active one) the material; bSave saves a document opened for it.</summary>
        Public Sub g_SetMaterial(ByVal material As String, ByVal path As String, ByVal bSave As Boolean)
            ' With no path the material goes onto the active document and bSave plays no part.
            ' With a path, WithDocument opens the document if needed and saves it only when it
            ' opened it.
            If String.IsNullOrEmpty(path) Then
                App.GetMaterialTable().ApplyMaterialToDoc(GetDoc(Nothing), material)
            Else
                WithDocument(path, bSave, Function(d)
                                              ' The lambda returns True only because WithDocument
                                              ' needs a result.
                                              App.GetMaterialTable().ApplyMaterialToDoc(d, material)
                                              Return True
                                          End Function)
            End If
        End Sub
        #End Region

#Region "files and links"
        Public Sub im_Copy_file(ByVal source As String, ByVal target As String)
            ' These three file members only pass on to FileServer. The CAD is not involved, so
            ' open documents are not closed first.
            FileServer.Copy(source, target, True)
        End Sub

        Public Sub im_Move_file(ByVal source As String, ByVal target As String)
            FileServer.Move(source, target)
        End Sub

        Public Sub DeleteFile(ByVal path As String)
            FileServer.DeleteFile(path, True)
        End Sub

        ''' <summary>The length unit of the active document (the part just opened), for the mode's dialog; mm when none.</summary>
        Public Sub CheckSelectSetFile(ByVal mode As CheckSelectSetMode, ByRef nUnit As Integer)
            ' mm is the default. m_App is read directly instead of App, so this never starts the
            ' CAD, and it returns mm when no CAD runs or no document is active.
            nUnit = CInt(UNIT.MM_UNIT)
            If m_App Is Nothing OrElse m_App.ActiveDocument Is Nothing Then Return
            For Each uom As Object In m_App.ActiveDocument.UnitsOfMeasure
                ' Only distance entries count, and a later distance entry overrides an earlier
                ' one.
                If CInt(uom.Type) = SolidEdge.Framework.Interop.UnitTypeConstants.igUnitDistance Then
                    ' Meter gives M and both foot constants give FT. Any constant below meter
                    ' gives INCH, and every other length unit keeps mm.
                    Select Case CType(CInt(uom.Units), UnitOfMeasureLengthReadoutConstants)
                        Case UnitOfMeasureLengthReadoutConstants.seLengthMeter : nUnit = CInt(UNIT.M_UNIT)
                        Case UnitOfMeasureLengthReadoutConstants.seLengthFoot, UnitOfMeasureLengthReadoutConstants.seLengthFootAbbr : nUnit = CInt(UNIT.FT_UNIT)
                        Case Is < UnitOfMeasureLengthReadoutConstants.seLengthMeter : nUnit = CInt(UNIT.INCH_UNIT)
                    End Select
                End If
            Next
        End Sub

        ''' <summary>Places the part into the active assembly.</summary>
        Public Sub pf_Place(ByVal path As String, ByVal bEmbed As Boolean, ByVal bSimplify As Boolean, ByVal smapFolder As String)
            ' GetDoc(Nothing) requires an active document. The file is added by its local path as
            ' a new occurrence.
            Dim asm As Object = GetDoc(Nothing)
            asm.Occurrences.AddByFilename(FileServer.GetLocalPath(path))
        End Sub

        ''' <summary>
        ''' Fills the document's links (I_LinkHolder) with the files the assembly uses. Without
        ''' bAbsolute a file missing at its stored path is looked for in the assembly's folder. A
        ''' file coll already holds is linked as that document, others are added to coll.
        ''' </summary>
        Public Sub rvmGetMainLinks(ByVal doc As I_LinkHolder, ByVal bAll As Boolean, ByVal bAbsolute As Boolean, ByVal coll As I_DocArray)
            ' The holder's FilePath is read late bound. The assembly is opened if needed, read
            ' without saving and closed again.
            Dim path As String = CStr(CType(doc, Object).FilePath)
            WithDocument(path, False, Function(d)
                                          ' Links are rebuilt from scratch, one per occurrence in
                                          ' the order the CAD lists them, so a part used twice
                                          ' gives two links.
                                          doc.Links.Clear()
                                          For Each occ As Object In d.Occurrences
                                              Dim f As String = CStr(occ.OccurrenceFileName)
                                              ' Without bAbsolute, a stored path that does not
                                              ' exist becomes the same file name in the assembly's
                                              ' folder: e.g. a missing old\bolt.par in an assembly
                                              ' under asm\ becomes asm\bolt.par. The new path is
                                              ' not checked again.
                                              If Not bAbsolute AndAlso Not FileServer.FileExists(f) Then f = FileServer.BuildPath(FileServer.GetParentFolderName(path), FileServer.GetFileName(f))
                                              Dim l As I_Document
                                              ' A path coll already holds reuses that I_Document.
                                              ' Otherwise Links.getNew creates one, which is added
                                              ' to coll so that later lookups find it.
                                              If coll IsNot Nothing AndAlso coll.Contains(f) Then
                                                  l = coll.Item(f)
                                              Else
                                                  l = doc.Links.getNew
                                                  l.FilePath = f
                                                  If coll IsNot Nothing Then coll.Add(l)
                                              End If
                                              doc.Links.Add(l)
                                          Next
                                          Return True
                                      End Function)
        End Sub

        ''' <summary>Nothing to start: the links are written through the CAD itself.</summary>
        Public Sub rvmStartRMApp()
        End Sub

        Public Sub rvmStopRMApp()
        End Sub

        ''' <summary>Points the assembly's occurrences at the paths of the document's links.</summary>
        Public Sub rvmSaveMainLinks(ByVal doc As I_LinkHolder)
            Dim holder As Object = doc
            WithDocument(CStr(holder.FilePath), True, Function(d)
                                                          Dim i As Integer = 0
                                                          For Each occ As Object In d.Occurrences
                                                              ' Occurrences and links are paired by position, so
                                                              ' Links must be in the occurrence order that
                                                              ' rvmGetMainLinks built. Occurrences beyond the link
                                                              ' count stay untouched, and extra links are ignored.
                                                              If i >= doc.Links.Count Then Exit For
                                                              Dim target As String = doc.Links.Item(i).FilePath
                                                              ' Replace runs only where the paths differ ignoring
                                                              ' case. The assembly is saved only when this call
                                                              ' opened it.
                                                              If Not String.Equals(CStr(occ.OccurrenceFileName), target, StringComparison.OrdinalIgnoreCase) Then occ.Replace(target)
                                                              i += 1
                                                          Next
                                                          Return True
                                                      End Function)
        End Sub
#End Region
    End Class
End Namespace
