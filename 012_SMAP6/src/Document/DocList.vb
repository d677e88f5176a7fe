' Holds a set of database documents, keeps it in step with the document-removed and
' document-updated events of DB.DBDoc, and turns it into a report DataTable. Loading goes through
' the filter: any filter update or DB_LoadWithFilter clears the set, lets DB.DBDoc.ProcessFilter
' refill it, and raises DataChange. Event-driven deletions and updates also raise DataChange, but
' between EventRememberStart and EventRememberEnd they are gathered into one event, using shared
' flags. Fill builds columns through SetDocCols and SetPropCols with a fixed naming scheme, which
' the shared Get…ColName helpers repeat, and then writes one row per document. STDDocArray reuses
' all of this but creates StdDocument objects.
Imports SMAP6.Input
Imports SMAP6.Base
Imports AlleVia.Base
Imports System.Data.SqlClient
Imports AlleVia.Common
Imports AlleVia.Common.Streams

Namespace Document
	Public Class DBDocArray
		Inherits DocArray
        Implements I_SMAPDocArray, I_Filtrable, I_Reportable

        ''' <summary>
        ''' Gives the array an empty CatPropLT for SmapProps but does not subscribe to database
        ''' events, so an array built this way ignores outside deletions and updates.
        ''' </summary>
        Public Sub New()
            MyBase.New
            SmapProps = New CatPropLT
        End Sub

        ''' <summary>
        ''' Passing True subscribes to the DB.DBDoc events after the base setup; with False it
        ''' behaves like the default constructor.
        ''' </summary>
        Public Sub New(ByVal online As Boolean)
            Me.New
            If online Then EventConnect()
        End Sub

		''' <summary>
		''' Unsubscribes first, so the shared DB.DBDoc events no longer call handlers on an array
		''' that is being disposed.
		''' </summary>
		Public Overrides Sub Dispose()
			EventDisconnect()
			MyBase.Dispose()
        End Sub


        ''' <summary>
        ''' Each call adds another pair of handlers, so calling it twice would make every event run
        ''' twice.
        ''' </summary>
        Public Sub EventConnect()
            AddHandler DB.DBDoc.DocumentRemoved, AddressOf onDocumentDeleted
            AddHandler DB.DBDoc.DocumentUpdated, AddressOf onDocumentUpdated
        End Sub

        Public Sub EventDisconnect()
            RemoveHandler DB.DBDoc.DocumentRemoved, AddressOf onDocumentDeleted
            RemoveHandler DB.DBDoc.DocumentUpdated, AddressOf onDocumentUpdated
        End Sub

        ''' <summary>
        ''' rememberuje eventy employee, ktore prisli medzi EventRememberStart a EventRememberEnd 
        ''' a vyvola ich naraz (vsetky ako jeden event) po EventRememberEnd
        ''' </summary>
        Dim m_RememberEv As Boolean = False
        ''' <summary>
        ''' Set by the event handlers while remembering is on, so EventRememberEnd knows whether
        ''' anything changed.
        ''' </summary>
        Dim m_remChange As Boolean

        ''' <summary>
        ''' Clears the change flag so that only changes arriving after this call count.
        ''' </summary>
        Public Sub EventRememberStart() Implements I_SMAPDocArray.EventRememberStart
            m_RememberEv = True
            m_remChange = False
        End Sub

        ''' <summary>
        ''' Raises DataChange at most once. For example, three deletions between start and end give
        ''' a single event, and no changes give none.
        ''' </summary>
        Public Sub EventRememberEnd() Implements I_SMAPDocArray.EventRememberEnd
            m_RememberEv = False
            If m_remChange Then
                onDataChange()
            End If
        End Sub

		''' <summary>
		''' Builds the document on the array's shared Properties and puts it in the store before
		''' returning it, so the caller gets a document that is already a member.
		''' </summary>
		Public Overrides Function getNew() As SMAP6.Base.I_Document Implements SMAP6.Base.I_SMAPDocArray.getNew
            Dim sdoc As DBDocument
            sdoc = New DBDocument(Properties)
            InnerAdd(sdoc)
			Return sdoc
		End Function

        ''' <summary>
        ''' id_cat is not read; the overload only adds an ID_Changed handler so the document can be
        ''' re-keyed when its ID changes.
        ''' </summary>
        Public Overridable Overloads Function getNew(ByVal id_cat As Integer) As I_SMAPDocument Implements I_SMAPDocArray.getNew
            Dim sdoc As DBDocument
            sdoc = CType(getNew(), DBDocument)
            AddHandler sdoc.ID_Changed, AddressOf OnDocIDChanged
            Return sdoc
        End Function


        ''' <summary>
        ''' Documents are keyed by the string form of their ID, so the integer is converted before
        ''' the lookup.
        ''' </summary>
        Function GetISmapDoc(ByVal ID As Integer) As I_SMAPDocument Implements I_SMAPDocArray.GetISmapDoc
			Return CType(DocbyID(ID.ToString()), I_SMAPDocument)
		End Function

		Function GetISmapDoc(ByVal Filepath As String) As I_SMAPDocument Implements I_SMAPDocArray.GetISmapDoc
			Return CType(DocbyName(Filepath), I_SMAPDocument)
		End Function

        ''' <summary>
        ''' Works only if the document is still stored under the old ID. It removes that entry and
        ''' adds the same object again, so it ends up filed by its current ID.
        ''' </summary>
        Overridable Sub OnDocIDChanged(ByVal oldId As Integer)
            Dim doc As I_Document

            If DocbyID.Contains(oldId.ToString) Then
                doc = CType(DocbyID(oldId.ToString), I_Document)
                Delete(oldId)
                Add(doc)
            End If
        End Sub


        ''' <summary>
        ''' Name and Abort are passed by reference so a handler can change them; a True Abort stops
        ''' the Synchronize loops.
        ''' </summary>
        Event DBSynchroDone(ByRef Name As String, ByRef Abort As Boolean, ByVal index As Integer)
		Event DBMaxSynchroCount(ByVal max As Integer)
		Event DBError(ByVal file As String, ByVal t As String)

		Protected Sub OnDBError(ByVal file As String, ByVal t As String)
			RaiseEvent DBError(file, t)
		End Sub

		''' <summary>
		''' Abort is passed by value here, so a change a handler makes to it stays inside this call;
		''' only Name comes back to the caller.
		''' </summary>
		Protected Sub onSynchroDone(ByRef Name As String, ByVal Abort As Boolean, ByVal index As Integer)
			RaiseEvent DBSynchroDone(Name, Abort, index)
		End Sub

		Protected Sub onMaxSynchroCount(ByVal max As Integer)
			RaiseEvent DBMaxSynchroCount(max)
		End Sub

		''' <summary>
		''' Synchronizes every document with no progress events and no way to stop.
		''' </summary>
		Overridable Sub Synchronize() Implements SMAP6.Base.I_SMAPDocArray.Synchronize
			Dim D As DictionaryEntry
			For Each D In Me
				CType(D.Value, DBDocument).Synchronize()
			Next
		End Sub

		''' <summary>
		''' Reports Count as the maximum, then a 1-based index after each document. With three
		''' documents the indices are 1, 2 and 3. ABORT is passed by reference, so the caller sees
		''' when a handler asks to stop.
		''' </summary>
		Overridable Sub Synchronize(ByRef ABORT As Boolean) Implements SMAP6.Base.I_SMAPDocArray.Synchronize
            Dim D As DictionaryEntry
            Dim cnt = 1
			RaiseEvent DBMaxSynchroCount(Count)
			For Each D In Me
				CType(D.Value, DBDocument).Synchronize()
				RaiseEvent DBSynchroDone(CType(D.Value, DBDocument).PartName, ABORT, cnt)
                ' The document whose event set ABORT has already been synchronized; only the ones
                ' after it are skipped.
                If ABORT Then Return
                cnt += 1
            Next


        End Sub

        ''' <summary>
        ''' Synchronizes only documents whose GUID is a key in guids, but the maximum reported is
        ''' guids.Count. With 5 keys of which 3 match loaded documents, the maximum is 5 and the
        ''' indices run 1 to 3.
        ''' </summary>
        Overridable Sub Synchronize(ByRef ABORT As Boolean, ByVal guids As Dictionary(Of String, String))
            Dim D As DictionaryEntry
            Dim d1 As DBDocument
            Dim cnt = 1
            RaiseEvent DBMaxSynchroCount(guids.Count)

            For Each D In Me
                d1 = CType(D.Value, DBDocument)
                If guids.ContainsKey(d1.GUIDVer.GUID) Then
                    d1.Synchronize()
                    RaiseEvent DBSynchroDone(d1.PartName, ABORT, cnt)
                    If ABORT Then Return
                    cnt += 1
                End If
            Next
        End Sub

        ''' <summary>
        ''' Moves every SmapProps entry from category old to category newid; other categories are
        ''' left as they are.
        ''' </summary>
        Protected Sub ChangeSMPropsID_cat(ByVal old As Integer, ByVal newid As Integer)
            Dim smP As I_SMAPProperty

            For Each smP In SmapProps
                If smP.id_cat = old Then smP.id_cat = newid
            Next
        End Sub

        '-------------------------------------------- docarray interface ----------------------------------------

        Public Event DataChange() Implements I_Reportable.DataChange


        ''' <summary>
        ''' When True, Fill adds a view_index column that holds each row's order of insertion.
        ''' </summary>
        Dim mUseViewIndex As Boolean = False
        <System.ComponentModel.DefaultValue(False)>
        Public Property UseViewIndex() As Boolean
            Get
                Return mUseViewIndex
            End Get
            Set(ByVal Value As Boolean)
                mUseViewIndex = Value
            End Set
        End Property


        ''' <summary>
        ''' When True, Fill leaves out property values that the document reports through
        ''' IsInvisibleChar.
        ''' </summary>
        Dim mHideInvisibleChars As Boolean = False
        <System.ComponentModel.DefaultValue(False)> Property HideInvisibleChars() As Boolean
        Get
            Return mHideInvisibleChars
        End Get
            Set(ByVal value As Boolean)
                mHideInvisibleChars = value
            End Set
        End Property

        ''' <summary>
        ''' vyplni DataTable T kolonami a datami na inicializacie FileManaager
        ''' </summary>
        ''' <param name="T"></param>
        ''' <param name="Pfilter">Filter propertiesna zobrazenie. Ak je prazdne, zobrazia sa vsetky</param>
        ''' <param name="Dfilter">filter zakladnych parametrov - vsetkych neni mozne nacditat (sklad, atd hodnoty). Ak je prazdne, zobrazia sa vsetky</param>
        ''' <remarks></remarks>
        Sub Fill(ByRef T As DataTable, ByVal Pfilter As PropertyIDList, ByVal Dfilter As DocAttribList, ByVal FilterChanged As Boolean, ByVal units As Boolean, ByVal RemoveC As Boolean, ByVal SortCOl As Integer) Implements SMAP6.Base.I_Reportable.Fill
            ' Reuses T. It clears all rows, drops every column except id_doc and visible, rebuilds
            ' the document and property columns, and then writes one row per document. Columns are
            ' named DOC_<attribute> and <property id>, with SORT, SORT@, NUM_ and UN_ helper
            ' columns for each property.
            Dim r As DataRow
            Dim doc As DBDocument
            Dim sprop As I_SMAPProperty
            Dim sUnit As String
            Dim colN As String
            Dim D As DictionaryEntry
            Dim DAfilter As DocAttribList


            T.Clear()
            T.BeginInit()
            ' Walks backwards so that removing a column does not shift the index of the ones still
            ' to be checked.
            For ir As Integer = T.Columns.Count - 1 To 0 Step -1
                If Not (T.Columns(ir).ColumnName = "id_doc" Or T.Columns(ir).ColumnName = "visible") Then T.Columns.Remove(T.Columns(ir))
            Next

            ' RemoveC adds the part-name column to a copy, so the caller's Dfilter stays
            ' unchanged; later that column is dropped again if the caller did not ask for it.
            If RemoveC Then
                DAfilter = New DocAttribList
                DAfilter.AddFrom(Dfilter)
                DAfilter.Add(DOCATTRIB.DOCC_PARTNAME)
            Else
                DAfilter = Dfilter
            End If
            SetDocCols(T, DAfilter)

            ' Property columns are built only when there are documents to show.
            If Count > 0 Then SetPropCols(T, Pfilter, units)
            T.EndInit()

            '--visible je aj tak TRUE po kontrole PFilt - zatial sa nepouziva, ale riadky by sa dali podla neho filtrovat
            'id_doc musi mat zoradenie ako cele cislo, nie ako text
            '------------------naplnenie tabulky--------------
            If Count <> 0 Then
                For Each D In Me.DocbyID
                    doc = CType(D.Value, DBDocument)
                    ' Rows.Find relies on the primary key on id_doc that SetDocCols creates. A
                    ' document whose ID already has a row is skipped, so no ID appears twice.
                    r = T.Rows.Find(doc.ID)
                    If r Is Nothing Then
                        r = T.NewRow
                        r("visible") = True
                        r("id_doc") = doc.ID
                        ' Row count before the add, so view_index values run 0, 1, 2 and so on.
                        If mUseViewIndex Then r("view_index") = T.Rows.Count
                        If DAfilter.Count > 0 Then
                            For Each i As DOCATTRIB In DAfilter
                                colN = "DOC_" & i.ToString
                                Select Case i
                                    Case DOCATTRIB.DOCC_FILEPATH
                                        r(colN) = doc.DisplayPathText
                                    Case DOCATTRIB.DOCC_PARTNAME
                                        r(colN) = doc.PartName
                                    Case DOCATTRIB.DOCC_VER
                                        r(colN) = doc.DisplayVersion()
                                    Case DOCATTRIB.DOCC_REVISION
                                        r(colN) = doc.DisplayRevision
                                    Case DOCATTRIB.DOCC_STATUS
                                        r(colN) = doc.DisplayStatus
                                        ' The status text goes into the String column, and
                                        ' StatusID goes into the Integer SORT column so status can
                                        ' be sorted by number.
                                        r("SORT" & colN) = doc.StatusID
                                    Case DOCATTRIB.DOCC_PRIORITY
                                        r(colN) = doc.DisplayPriority
                                    Case DOCATTRIB.DOCC_FORMAT
                                        r(colN) = CType(doc, FileDocument).DisplayExtension.ToUpper
                                    Case Else
                                        r(colN) = doc.Val(i)
                                End Select
                            Next
                        End If

                        '---vlozime properties
                        For Each PP As PropValTwin In doc.Properties
                            ' Hidden values are skipped entirely, so their cells keep the column
                            ' default.
                            If mHideInvisibleChars AndAlso doc.IsInvisibleChar(PP.Id_prop) Then Continue For
                            ' A value is written only when its property is in the filter and
                            ' SetPropCols actually made a column for it; ids it could not resolve
                            ' have none.
                            If Pfilter.Contains(PP.Id_prop) AndAlso T.Columns.Contains(PP.Id_prop.ToString) Then
                                ' SORT and SORT@ receive the two numeric values. NUM_ starts as
                                ' False and becomes True only when a unit text is found below.
                                If T.Columns.Contains("SORT" & CStr(PP.Id_prop)) Then r("SORT" & CStr(PP.Id_prop)) = PP.numVal(0)
                                If T.Columns.Contains("SORT@" & CStr(PP.Id_prop)) Then r("SORT@" & CStr(PP.Id_prop)) = PP.numVal(1)
                                If T.Columns.Contains("NUM_" & CStr(PP.Id_prop)) Then r("NUM_" & CStr(PP.Id_prop)) = False
                                If units Then
                                    ' Units apply only to the three numeric SMAP classes; every
                                    ' other class gets plain text.
                                    If PP.SmapTyp = PROP_CLASS.SMAP Or PP.SmapTyp = PROP_CLASS.SMAPINT Or PP.SmapTyp = PROP_CLASS.SMAPVAR Then
                                        ' The UN_ column keeps the formatted value without any
                                        ' unit.
                                        r("UN_" & CStr(PP.Id_prop)) = PP.strValForm
                                        If T.Columns.Contains("UN_" & CStr(PP.Id_prop)) Then
                                            sUnit = ""
                                            ' If the catalog lookup fails, the exception is
                                            ' swallowed: sUnit stays empty, NUM_ stays False, and
                                            ' the display value is still written.
                                            Try
                                                sprop = DBCache.CatProp(doc.ID_Cat, PP.Id_prop)
                                                ' No unit is appended to a NUMSTR value.
                                                If PP.ValFormat <> VAL_FORMAT.NUMSTR Then
                                                    ' A custom unit takes the property's CustomUnit text
                                                    ' instead of the UnitMan lookup.
                                                    If sprop.Unit = UNIT.CUSTOM_UNIT Then
                                                        sUnit = sprop.CustomUnit
                                                    Else
                                                        sUnit = UnitMan.UnitToString(sprop.UnitClass, sprop.Unit)
                                                    End If

                                                End If
                                                ' Any non-empty unit marks the cell as numeric with
                                                ' a unit; for example, unit "mm" sets NUM_ to True
                                                ' and the display becomes "12 mm".
                                                r("NUM_" & CStr(PP.Id_prop)) = sUnit > ""
                                            Catch ex As Exception
                                            End Try
                                            ' With an empty unit the display value ends in a
                                            ' single trailing space.
                                            r(CStr(PP.Id_prop)) = PP.strValForm & " " & sUnit
                                        End If
                                    Else
                                        r(CStr(PP.Id_prop)) = PP.strValForm
                                    End If
                                Else
                                    r(CStr(PP.Id_prop)) = PP.strValForm
                                End If
                            End If
                        Next

                        T.Rows.Add(r)
                    End If
                Next

                ' Drops property columns that are empty in every row, together with their helper
                ' columns.
                If RemoveC Then
                    Dim colnum As Integer
                    For ir As Integer = T.Columns.Count - 1 To 0 Step -1
                        Try
                            ' Only property display columns have integer names. Names such as
                            ' DOC_… or SORT12 fail to convert and become 0, which the test below
                            ' treats as False.
                            colnum = CType(T.Columns(ir).ColumnName, Integer)
                        Catch ex As Exception
                            colnum = 0
                        End Try
                        If colnum Then
                            Dim isEmpty = True
                            For i = 0 To T.Rows.Count - 1
                                ' Display columns default to an empty string, so rows that never
                                ' received a value count as empty.
                                If CStr(T.Rows(i)(ir)) <> "" Then
                                    isEmpty = False
                                    Exit For
                                End If
                            Next
                            Dim colName = T.Columns(ir).ColumnName
                            ' The column the caller sorts by is kept even when it is empty.
                            If isEmpty And CStr(SortCOl) <> colName Then
                                If T.Columns.Contains(colName) Then T.Columns.Remove(T.Columns(ir))
                                If T.Columns.Contains("SORT" & colName) Then T.Columns.Remove("SORT" & colName)
                                If T.Columns.Contains("SORT@" & colName) Then T.Columns.Remove("SORT@" & colName)
                                If T.Columns.Contains("UN_" & colName) Then T.Columns.Remove("UN_" & colName)
                                If T.Columns.Contains("NUM_" & colName) Then T.Columns.Remove("NUM_" & colName)
                            End If
                        End If
                    Next
                    ' Fixed columns are id_doc, visible, optional view_index and the forced part
                    ' name. The forced part name column is dropped only when another column follows
                    ' them. Without view_index and with no other columns, Count is 3 and it stays;
                    ' a part name the caller asked for stays too.
                    Dim Colindex As Integer = IIf(mUseViewIndex, 4, 3)
                    If T.Columns.Count > Colindex AndAlso Not Dfilter.Contains(DOCATTRIB.DOCC_PARTNAME) Then T.Columns.Remove("DOC_" & DOCATTRIB.DOCC_PARTNAME.ToString)
                End If

                ' Marks the freshly built rows as unchanged, so the table holds no pending edits.
                T.AcceptChanges()
            End If
        End Sub


        ''' <summary>
        ''' Captions come from the LRS resource lookup with key "da"+attribute and fall back to
        ''' "#"+attribute. The unique key on id_doc is what lets Fill call Rows.Find.
        ''' </summary>
        Private Sub SetDocCols(ByRef T As DataTable, ByVal DAfilter As DocAttribList)
            With T.Columns
                If Not .Contains("id_doc") Then .Add("id_doc", GetType(Integer)) : .Item("id_doc").Caption = "ID"
                If Not .Contains("visible") Then .Add("visible", GetType(Boolean)) : .Item("visible").Caption = "is visible"
                If mUseViewIndex AndAlso Not .Contains("view_index") Then .Add("view_index", GetType(Integer)) : .Item("view_index").Caption = "view_index"
                For Each DA As DOCATTRIB In DAfilter
                    Dim docColName = "DOC_" & DA.ToString
                    If Not .Contains(docColName) Then .Add(docColName, GetType(String))
                    .Item(docColName).Caption = CType(Singleton(Of LRS).Instance, LRS).Item("da" & DA.ToString, "#" & DA.ToString)
                    If DA = DOCATTRIB.DOCC_STATUS Then
                        Dim SortColName = "SORT" & docColName
                        ' No Contains check is needed: Fill has already removed every column
                        ' except id_doc and visible.
                        .Add(SortColName, GetType(Integer))
                    End If
                Next


                ' The third argument makes the id_doc constraint the table's primary key.
                If Not T.Constraints.Contains("id_doc") Then T.Constraints.Add("id_doc", .Item("id_doc"), True)
            End With
        End Sub

        ''' <summary>
        ''' For each filtered property id that has no column yet, it looks the property up in
        ''' DBCache and adds a String display column that defaults to "". The caption is the
        ''' quick-search alias if one exists, otherwise the property name. Numeric classes also get
        ''' SORT and NUM_ columns, SMAPINT also gets SORT@, and UN_ is added when units is set.
        ''' Virtual date properties get a Long SORT column. Any failure is swallowed, so that id
        ''' simply gets no column.
        ''' </summary>
        Protected Overridable Sub SetPropCols(ByRef T As DataTable, ByVal PFilter As PropertyIDList, ByVal units As Boolean)
            'nove stlpce
            Dim P As I_Property
            Dim S As QSearchProp


            With T.Columns
                For Each i As Integer In PFilter
                    If Not .Contains(i.ToString) Then
                        Try
                            P = DBCache.Properties(i)
                            If Not P Is Nothing Then
                                .Add(i.ToString, GetType(String)).DefaultValue = ""
                                S = SMAP6.Base.Settings.QuickSearchInfo.Aliases.GetByID(P.ID)
                                If S Is Nothing Then
                                    .Item(i.ToString).Caption = P.Name
                                Else
                                    .Item(i.ToString).Caption = S.AliasName
                                End If
                                If P.SmapType = PROP_CLASS.SMAPINT Or P.SmapType = PROP_CLASS.SMAPVAR Or P.SmapType = PROP_CLASS.SMAP Then
                                    .Add("SORT" & CStr(i), GetType(Double)) 'num0
                                    .Add("NUM_" & CStr(i), GetType(Boolean)).DefaultValue = False
                                    If P.SmapType = PROP_CLASS.SMAPINT Then .Add("SORT@" & CStr(i), GetType(Double)) 'num1
                                    If units Then .Add("UN_" & CStr(i), GetType(String)) 'str bez unita
                                End If

                                If P.SmapType = PROP_CLASS.VIRTUAL And P.UnitClass = UNIT_CLASS.DAT Then
                                    .Add("SORT" & CStr(i), GetType(Long)) 'datum
                                End If
                            End If
                        Catch ex As Exception
                            'asi valid id_prop
                        End Try
                    End If
                Next
            End With


        End Sub

        Protected Overridable Sub onDataChange()
            RaiseEvent DataChange()
        End Sub

        ''' <summary>
        ''' These helpers return the same column names Fill and SetPropCols build. The display name
        ''' is just the id, converted to a string implicitly.
        ''' </summary>
        Public Shared Function GetDisplayColName(ByVal propID As Integer) As String
            Return propID
        End Function
        Public Shared Function GetNoUnitColName(ByVal propID As Integer) As String
            Return "UN_" & propID
        End Function

        Public Shared Function GetNum0ColName(ByVal propID As Integer) As String
            Return "SORT" & propID
        End Function

        Public Shared Function GetNum1ColName(ByVal propID As Integer) As String
            Return "SORT@" & propID
        End Function


        Public Shared Function GetIsNumColName(ByVal propID As Integer) As String
            Return "NUM_" & propID
        End Function


        '--filtrable -----------------------------------------
        Private m_Filter As DBFilter
		''' <summary>
		''' Created lazily on first read with its AfterUpdate handler attached. The setter moves the
		''' handler from the old filter to the new one, so only the current filter triggers reloads.
		''' </summary>
		Property Filter() As DBFilter Implements I_Filtrable.Filter
			Get
				If m_Filter Is Nothing Then
					m_Filter = New DBFilter
					AddHandler m_Filter.AfterUpdate, AddressOf onFilterChanged
				End If
				Return m_Filter
			End Get
			Set(ByVal Value As DBFilter)
				If Not m_Filter Is Nothing Then
                    RemoveHandler m_Filter.AfterUpdate, AddressOf onFilterChanged
                End If
				m_Filter = Nothing
				m_Filter = Value
                AddHandler m_Filter.AfterUpdate, AddressOf onFilterChanged
            End Set
		End Property

        Sub DB_LoadWithFilter() Implements I_Filtrable.DB_LoadWithFilter
            onFilterChanged()
        End Sub

        ''' <summary>
        ''' Reloads from scratch, since ProcessFilter fills the array after Clear. DataChange is
        ''' raised at once, even while remembering is on.
        ''' </summary>
        Overridable Sub onFilterChanged()
            Clear()
            DB.DBDoc.ProcessFilter(Filter, Me)
            m_FLoaded = True
            onDataChange()
        End Sub

        ''' <summary>
        ''' Documents that are not in this array are ignored. Otherwise the change is either
        ''' remembered or announced at once.
        ''' </summary>
        Private Sub onDocumentDeleted(ByVal id_doc As Integer)

            If DocbyID.Contains(id_doc.ToString) Then
                Delete(id_doc)
                If m_RememberEv Then
                    m_remChange = True
                Else
                    onDataChange()
                End If
            End If

        End Sub
        ''' <summary>
        ''' Only the incoming document's ID is used. The stored document rereads itself from the
        ''' database inside BeginUpdate/EndUpdate, so the same object stays in the array with
        ''' refreshed values.
        ''' </summary>
        Private Sub onDocumentUpdated(ByVal D As I_SMAPDocument)
            Dim newDoc As DBDocument
            If DocbyID.Contains(D.ID.ToString) Then
                newDoc = CType(CType(Me.Item(D.ID), I_Document), DBDocument)
                CType(newDoc, I_SupportUpdate).BeginUpdate()
                newDoc.DB_Read(D.ID)
                newDoc.DB_ReadPropVals()
                CType(newDoc, I_SupportUpdate).EndUpdate()
                If m_RememberEv Then
                    m_remChange = True
                Else
                    onDataChange()
                End If

            End If

        End Sub


    End Class

	''' <summary>
	''' Same collection, but getNew creates StdDocument objects.
	''' </summary>
	Public Class STDDocArray
		Inherits DBDocArray
		''' <summary>
		''' Implicitly calls the base default constructor, so this array does not subscribe to
		''' database events.
		''' </summary>
		Public Sub New()

		End Sub
		Public Sub New(ByVal online As Boolean)
			MyBase.new(online)
		End Sub

		''' <summary>
		''' Because this override creates a StdDocument, both the base getNew(id_cat) and the
		''' override below receive an object that can be cast to StdDocument.
		''' </summary>
		Public Overrides Function getNew() As I_Document
            Dim sdoc As StdDocument
            sdoc = New StdDocument(Properties)
			InnerAdd(sdoc)
			Return sdoc
        End Function

        Public Overrides Function getNew(ByVal id_cat As Integer) As I_SMAPDocument
            Dim sdoc As StdDocument
            sdoc = CType(getNew(), StdDocument)
            AddHandler sdoc.ID_Changed, AddressOf OnDocIDChanged
            Return sdoc
        End Function

    End Class
End Namespace
