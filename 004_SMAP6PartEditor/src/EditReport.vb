' Loads a part file's properties and its SMAP, BC and piping streams into an EditDataSet so that
' edit controls can show and change them, then writes the edits back and uploads the file. Read
' resolves a local copy, builds the PropMan, reads SMAPInfo, BCStream and PipingStream, and fills
' the tables through LoadData. The Load* methods fill colCharItems, colBCItems and colPipingItems
' with PropItems, and the matching Save* methods push those items back into the streams, so each
' Load must come before its Save. Registered I_EditControl instances share this report and get its
' edit mode, and that mode (em) decides how much SaveData and Write persist and which EDIT_RESULT
' Write returns.
Imports System.Linq
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Document

''' <summary>
''' Hält die Daten für ein EditDataSet
''' </summary>
''' <remarks></remarks>
Public Class EditReport
    Inherits LogBase
    Implements I_EditControl, IDisposable


#Region " Properties "
    ''' <summary>
    ''' Daten die Angezeigt/Editiert werden
    ''' </summary>
    ''' <remarks></remarks>
    Public data As EditDataSet

    ''' <summary>
    ''' Variablen der aktuellen Parttype-Datei
    ''' </summary>
    ''' <remarks></remarks>
    Public colCharItems As Collection
    ''' <summary>
    ''' BC items from LoadBC, keyed by the string form of their BC attribute; Nothing when no BC
    ''' stream is loaded, and SaveBC then does nothing.
    ''' </summary>
    Public colBCItems As Collection
    ''' <summary>
    ''' Piping items from LoadPiping, keyed by the string form of their iProp; Nothing when no
    ''' piping stream is loaded.
    ''' </summary>
    Public colPipingItems As Collection
    ''' <summary>
    ''' Stream being edited: for a multistream file this is the variant chosen in Read. Nothing when
    ''' the file has no SMAP data, in which case Write deletes all SMAP data from the file.
    ''' </summary>
    Public ss As SingleStream
    Public cats As CatDict
    Public pm As PropMan
    Public bc As BCStream
    Public pip As PipingStream
    ''' <summary>
    ''' Path as passed to Read, before it is resolved to a local copy; used as the default part file
    ''' name.
    ''' </summary>
    Public strFilePath As String
    Public strDisplayPath As String
    ''' <summary>
    ''' Variant index used for the multistream part and for BC and piping items; Read resets it to 0
    ''' when it is out of range.
    ''' </summary>
    Protected nVariant As Integer = 0
    Public pipCSCount As Integer
    ''' <summary>
    ''' Unit that LoadBC gives to every BC item of the length unit class.
    ''' </summary>
    Public defLengthUnit As AlleVia.Common.Streams.UNIT

    Public ReadOnly Property ipm() As InfoPropMan
        Get
            ' Reads through ss, so it must not be used while ss is Nothing.
            Return ss.si.pm
        End Get
    End Property

    ''' <summary>
    ''' Sorts the default views so that file props are grouped by property class and chars, BC and
    ''' piping rows follow property id. colEditControls is created here so that AddEditControl works
    ''' right after construction.
    ''' </summary>
    Public Sub New(Optional ByVal lm As LogMan = Nothing)
        Me.lm = lm
        data = New EditDataSet
        data.FileProps.DefaultView.Sort = "_nPropClass"
        data.Chars.DefaultView.Sort = "_idProp"
        data.BC.DefaultView.Sort = "_idProp"
        data.Piping.DefaultView.Sort = "_idProp"
        colEditControls = New Collection
    End Sub
#End Region


#Region " Events "
    Public Event CharsChanged()           ' Liste der Charakteristiken hat sich geändert
    Public Event HeaderChanged()          ' Kennung der Sprache hat sich geändert
    Public Event RejectChanges()          ' Alle durchgeführten Änderungen sollen verworfen werden

    ''' <summary>
    ''' Ausführen, wenn sich CharItems geändert haben
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub OnCharsChanged()
        ' LoadChars raises this after the Chars table and colCharItems have been rebuilt.
        RaiseEvent CharsChanged()
    End Sub

    ''' <summary>
    ''' Ausführen, wenn sich Header geändert hat
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub OnHeaderChanged()
        ' LoadSmap raises this after the stream has been switched to a new language.
        RaiseEvent HeaderChanged()
    End Sub

    ''' <summary>
    ''' Ausführen, wenn alle Änderungen verworfen werden, einen neuen Part laden.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub OnRejectChanges()
        RaiseEvent RejectChanges()
    End Sub
#End Region

#Region " Read/Write/Conversion "
    ''' <summary>
    ''' Lädt eine Datei, einen Einzelteil
    ''' </summary>
    ''' <param name="strFile"></param>
    ''' <param name="nVariant"></param><remarks></remarks>
    Public Sub Read(ByVal strFile As String, _
                    Optional ByVal nVariant As Integer = 0, _
                    Optional ByVal fileProps As PropMan = Nothing)

        ' The original path is kept; strFile is then replaced by the local path that all readers
        ' below use.
        strFilePath = strFile

        ' On the managed platform a file that exists on the server is downloaded, while a file not
        ' yet there only gets its local path mapped. On other platforms the file is always
        ' downloaded for read.
        If Settings.ManagedPlatform Then
            If FileServer.FileExists(strFile) Then
                strFile = FileServer.DownloadForRead(strFile)
            Else
                strFile = FileServer.GetLocalPath(strFile)
            End If
        Else
            strFile = FileServer.DownloadForRead(strFile)
        End If

        Me.nVariant = nVariant

        ' Without caller-supplied props they are read from the file; a read failure is logged and
        ' pm stays a new PropMan.
        If fileProps Is Nothing Then
            pm = New PropMan
            Try
                pm.ReadFile(strFile)
            Catch ex As Exception
                Log(ex)
            End Try
        Else
            pm = fileProps
            ' With caller-supplied props, standard ids 1 to 8 and CAD ids 1 to 4 must exist.
            ' Reading a missing one throws, and the catch creates it with an empty value, so later
            ' access by id in SaveFileProps and Write finds a row.
            For i As Integer = 1 To 8
                Try
                    Dim stdValue As Object = pm.Std(CType(i, FILE_ID))
                Catch ex As Exception
                    pm.NewStd(CType(i, FILE_ID), "")
                End Try
            Next
            For i As Integer = 1 To 4
                Try
                    Dim cadValue As Object = pm.Cad(CType(i, CAD_ID))
                Catch ex As Exception
                    pm.NewCad(CType(i, CAD_ID), "")
                End Try
            Next
        End If


        ' Material as loaded, so Write only pushes the material to CAD when it has changed; if the
        ' read fails, strMaterial keeps its previous value.
        Try
            strMaterial = pm.Cad(CAD_ID.strMaterial)
        Catch ex As Exception
        End Try


        Dim si As New SMAPInfo

        Try

            ' Tracing is off while SMAP info is read and GUIDs are assigned; Finally turns it back
            ' on even when the read throws.
            PartEditorApp.logTrace.LoggingEnabled = False
            si.Read(strFile, True, False, False)
            GUIDS.DataGuide.dg.AssignGUIDs(si, New EmptyLogMan(False), False)


        Catch ex As Exception
            lm.Log(ex, LogMan.LOG_MODE.NEW_PARTTYPE)
        Finally
            PartEditorApp.logTrace.LoggingEnabled = True

        End Try

        ' EMPTY leaves no stream. Multistream takes the variant at nVariant and falls back to 0
        ' when the index is not below the part count, e.g. nVariant 3 with 2 parts gives variant
        ' 0. Any other stream type keeps whatever ss held before.
        Select Case si.nStreamType

            Case STREAM_TYPE.EMPTY
                ss = Nothing
            Case STREAM_TYPE.SINGLESTREAM
                ss = si.ss
            Case STREAM_TYPE.MULTISTREAM
                If nVariant >= si.ms.nPartCount Then nVariant = 0
                Me.nVariant = nVariant
                ss = si.ms(nVariant)
                ' Global-stream properties are added only to a PropMan read here, so a
                ' caller-supplied PropMan is not extended.
                If fileProps Is Nothing Then si.gs.AddPropsTo(pm, nVariant)

        End Select


        ' The previous BC stream is disposed before it is replaced. On a read failure bc becomes
        ' Nothing, so LoadData skips BC and Write removes the BC stream from the file.
        If Not bc Is Nothing Then bc.Dispose()
        bc = New BCStream
        Try
            bc.Read(strFile, False)
        Catch ex As Exception
            lm.Log(ex, LogMan.LOG_MODE.NEW_PARTTYPE)
            bc = Nothing
        End Try


        ' Same pattern as BC: dispose the old stream, and set it to Nothing when the read fails.
        If Not pip Is Nothing Then pip.Dispose()
        pip = New PipingStream
        Try
            pip.Read(strFile, False)
        Catch ex As Exception
            lm.Log(ex, LogMan.LOG_MODE.NEW_PARTTYPE)
            pip = Nothing
        End Try


        LoadData()
    End Sub

    ''' <summary>
    ''' Bereitet Daten auf mit geladenen defaults: UpdateTypCat wurde bereits ausgeführt
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub LoadData()

        ' All tables are cleared, and each one is refilled only when its source object exists;
        ' SMAP data is loaded in the database language.
        data.Clear()

        If Not pm Is Nothing Then
            LoadFileProps()
        End If

        If Not ss Is Nothing Then
            LoadSmap(Core.DbLanguage)
        End If

        If Not bc Is Nothing Then LoadBC()
        If Not pip Is Nothing Then LoadPiping()

    End Sub

    ''' <summary>
    ''' Lädt EditformDaten
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub I_EditControl_LoadData() Implements I_EditControl.LoadData
        Call LoadData()
    End Sub

    ''' <summary>
    ''' Schreibt Daten in die Sub-Controls
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub SaveData()
        ' Edit modes are compared by order. Below FILE_PROPS nothing is saved, below STREAMS only
        ' file props are saved, and otherwise pending helper changes are accepted and the BC and
        ' piping collections are written into their streams.
        If em < EDIT_MODE.FILE_PROPS Then Exit Sub

        SaveFileProps()

        If em < EDIT_MODE.STREAMS Then Exit Sub

        VisNavHelper.AcceptChanges()
        CatVerAlias.AcceptChanges()

        SaveBC()
        SavePiping()

    End Sub


    ''' <summary>
    ''' Schreibt Daten in die Sub-Controls
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub I_EditControl_SaveData() Implements I_EditControl.SaveData
        Call SaveData()
    End Sub


    ''' <summary>
    ''' Schreibt Daten aus einem dataset in die Datei
    ''' </summary>
    ''' <param name="strFile"></param>
    ''' <remarks></remarks>
    Public Function Write(ByVal strFile As String) As EDIT_RESULT

        ' SaveData runs first so pm and the streams hold the edits. Below FILE_PROPS the result is
        ' NO_CHANGE and below FILE it is VAL_CHANGE; in both cases the file is not touched.
        SaveData()

        If em < EDIT_MODE.FILE_PROPS Then
            Return EDIT_RESULT.NO_CHANGE
        ElseIf em < EDIT_MODE.FILE Then
            Return EDIT_RESULT.VAL_CHANGE
        End If


        ' The target is resolved like in Read, but downloaded for edit so it can be written and
        ' uploaded afterwards.
        Dim strFile2Write As String = strFile

        If Settings.ManagedPlatform Then
            If FileServer.FileExists(strFile) Then
                strFile2Write = FileServer.DownloadForEdit(strFile)
            Else
                strFile2Write = FileServer.GetLocalPath(strFile)
            End If
        Else
            strFile2Write = FileServer.DownloadForEdit(strFile)
        End If

        ' File props are written first; a failure is logged and the streams are still written.
        Try
            pm.WriteFile(strFile2Write, True)
        Catch ex As Exception
            Log(ex)
        End Try


        ' When the CAD material differs from the one read in Read, the CAD server is connected and
        ' the material is set on the local file. Errors here are swallowed, so they do not stop
        ' Write.
        Try
            Dim mat As String = pm.Cad(CAD_ID.strMaterial)
            If mat.Equals(strMaterial) = False Then
                Cad.CadServer.CADMan.Connect()
                Cad.CadServer.CADMan.g_SetMaterial(mat, strFile2Write, True)
            End If
        Catch ex As Exception

        End Try

        Dim result As EDIT_RESULT

        ' Streams are written only from STREAMS mode upward; otherwise the result is VAL_CHANGE.
        If em < EDIT_MODE.STREAMS Then
            result = EDIT_RESULT.VAL_CHANGE
        Else

            ' A stream that is present is written, and a missing one is removed from the file. For
            ' BC and piping the removal uses a temporary stream that is disposed and reset to
            ' Nothing right after.
            If Not ss Is Nothing Then
                Try
                    ss.si.Write(strFile2Write, True, Nothing)
                Catch ex As Exception
                    Log(ex)
                End Try
            Else
                SMAPInfo.DeleteAll(strFile2Write)
            End If

            If Not bc Is Nothing Then
                Try
                    bc.Write(strFile2Write)
                Catch ex As Exception
                    Log(ex)
                End Try
            Else
                bc = New BCStream
                bc.Delete(strFile2Write)
                bc.Dispose()
                bc = Nothing
            End If

            If Not pip Is Nothing Then
                Try
                    pip.Write(strFile2Write)
                Catch ex As Exception
                    Log(ex)
                End Try
            Else
                pip = New PipingStream
                pip.Delete(strFile2Write)
                pip.Dispose()
                pip = Nothing
            End If

            ' CATALOG mode and above report NEW_CAT, lower stream modes report VAL_CHANGE.
            If em < EDIT_MODE.CATALOG Then
                result = EDIT_RESULT.VAL_CHANGE
            Else
                result = EDIT_RESULT.NEW_CAT
            End If

        End If


        ' Uploads from the original path for every result that gets here, whichever streams were
        ' written.
        FileServer.UploadAfterEdit(strFile, False, Nothing)

        Return result

    End Function


    ''' <summary>
    ''' Liest alle Werte aus der Datei und fügt sie in das DataSet ein
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadFileProps()
        ' Only standard props, CAD props and reportable custom props become rows; props of other
        ' classes stay in pm but are not shown.
        For Each pvt As PropValTwin In pm
            If (pvt.SmapTyp = PROP_CLASS.CUSTOM And Document.Document.IsReportableProp(pvt.Name)) Or _
                pvt.SmapTyp = PROP_CLASS.STANDARD Or _
                pvt.SmapTyp = PROP_CLASS.CAD Then
                data.FileProps.AddFilePropsRow(pvt.Id_prop, CType(pvt.SmapTyp, Integer), pvt.Name, pvt.strVal, 0)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Schreibt die editierten FileProps zurück in die Datei
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveFileProps()
        ' Custom props are cleared and rebuilt from the rows, so a custom row removed from the
        ' table also disappears from the file. Standard and CAD props are set by id, and rows of
        ' other classes are ignored.
        pm.ClearCustom()

        For Each r As EditDataSet.FilePropsRow In data.FileProps
                Select Case CType(r._nPropClass, PROP_CLASS)
                    Case PROP_CLASS.STANDARD
                        pm.Item(r._idProp).StrVal = r.strValue
                    Case PROP_CLASS.CAD
                        pm.Item(r._idProp).StrVal = r.strValue
                    Case PROP_CLASS.CUSTOM
                        pm.Custom(r.strName) = r.strValue
                End Select
        Next

    End Sub

    ''' <summary>
    ''' Nach Aenderung des SMAP-Info Objektes die CustomProps des FileProps-Datasets updaten
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SyncFileProps()
        ' Each file prop row takes the value of the SMAPVAR char row with the same name, but only
        ' when exactly one such row matches. Single quotes are doubled for the filter expression,
        ' e.g. the name a'b becomes 'a''b'.
        For Each r As EditDataSet.FilePropsRow In data.FileProps
            Dim rCMatch() As EditDataSet.CharsRow
            rCMatch = data.Chars.Select("strName='" & Replace(r.strName, "'", "''") & "' AND _nPropClass=" & PROP_CLASS.SMAPVAR)
            If rCMatch.Length = 1 Then r.strValue = rCMatch(0).strValueVariable
        Next

    End Sub

#End Region

#Region " PartType "
    ''' <summary>
    ''' Id for a new file property row: one below the smallest id in the table, and below 0, so it
    ''' never meets the (also negative) ids of custom properties read from the file.
    ''' </summary>
    Public Function NewFilePropID() As Integer
        ' Compute returns DBNull on an empty table, which counts as 0. Example: ids 3 and -2 give
        ' a minimum of -2 and a new id of -3; ids 5 and 7 give min(5,0) = 0 and a new id of -1.
        Dim m As Object = data.FileProps.Compute("MIN(_idProp)", "")
        Return Math.Min(If(IsDBNull(m), 0, CInt(m)), 0) - 1
    End Function

    ''' <summary>
    ''' Returns the first custom row named PartType, or Nothing when there is none.
    ''' </summary>
    Private Function PTRow() As EditDataSet.FilePropsRow
        Dim r() As EditDataSet.FilePropsRow
        r = data.FileProps.Select("_nPropClass = " & PROP_CLASS.CUSTOM & _
                                    " AND strName='PartType'")


        If r.Length = 0 Then
            Return Nothing
        Else
            Return r(0)
        End If

    End Function

    ''' <summary>
    ''' Get Default-Struktur des Typs. Erzeuge alle fehlenden Daten
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property PartType() As String
        Get
            ' Without a PartType row the getter returns an empty string.
            Dim r As EditDataSet.FilePropsRow = PTRow()
            If r Is Nothing Then
                Return ""
            Else
                Return r.strValue
            End If
        End Get
        Set(ByVal Value As String)

            ' Updates the existing PartType row or adds a new custom row; SaveFileProps later
            ' writes it into pm as a custom prop.
            Dim rpt As EditDataSet.FilePropsRow = PTRow()

            If rpt Is Nothing Then
                Dim r As EditDataSet.FilePropsRow = data.FileProps.NewFilePropsRow

                r._nPropClass = PROP_CLASS.CUSTOM
                ' A new row takes an id below every id in the table and the row count as sort key.
                r._idProp = NewFilePropID()
                r._nSort = data.FileProps.Rows.Count
                r.strName = "PartType"
                r.strValue = value

                data.FileProps.AddFilePropsRow(r)
            Else
                rpt.strValue = value
            End If


        End Set
    End Property

#End Region

#Region " SMAP "

    ''' <summary>
    ''' CAD material as read in Read; Write compares against it.
    ''' </summary>
    Protected strMaterial As String = ""

    ''' <summary>
    ''' Lade SprachSpezifische Informationen. Evt Templatedaten
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadSmap(ByVal nLangID As AlleVia.Common.Language)

        ' Without a stream a new single stream is created. Otherwise the pending char items are
        ' first written into the property manager, so edits made in the current language survive
        ' the reload for the new one.
        If ss Is Nothing Then
            CreateStream()
        Else
            SaveChars()
        End If

        ' For Language.NONE nothing is switched and the Chars table is not refilled.
        If nLangID <> AlleVia.Common.Language.NONE Then

            ' A language missing from the stream is filled from the default language, or from any
            ' language the stream has when the default is missing too. The part file name falls
            ' back to the file name of strFilePath.
            If Not ss.HasLang(nLangID) Then

                Dim langDefault As AlleVia.Common.Language = Settings.DefaultLanguage

                If Not ss.HasLang(langDefault) Then
                    langDefault = ss.si.nAnyLang
                End If

                With ss.LH(nLangID)

                    If .strCatPath.Length = 0 Then .strCatPath = ss.LH(langDefault).strCatPath
                    If .strCatSpec.Length = 0 Then .strCatSpec = ss.LH(langDefault).strCatSpec

                End With

                With ss.LD(nLangID)
                    If .strPartName.Length = 0 Then .strPartName = ss.LD(langDefault).strPartName
                    If .strPartFileName.Length = 0 Then .strPartFileName = ss.LD(langDefault).strPartFileName
                    If .strPartFileName.Length = 0 Then .strPartFileName = FileServer.GetFileName(strFilePath)

                    With ipm
                        ' For each property without a name in the new language, the definition is
                        ' looked up by class and GUID in the DB cache, then in the default char
                        ' set. A found definition supplies names in both the new and the default
                        ' language; otherwise the name is copied from the default language, or
                        ' from any language when the two are equal.
                        For i As Integer = 0 To .nPropSum - 1
                            Try
                                Dim nlen As Integer = 0
                                Try
                                    nlen = Len(.strName(nLangID, i))
                                Catch

                                End Try
                                If nlen = 0 Then
                                    Dim pd As New PropDef
                                    pd.SmapType = .nPropClass(i)
                                    pd.GUIDProp = .guidProp(i)
                                    pd.ID = DBCache.Properties.Find(pd)

                                    If pd.ID > 0 Then
                                        pd = CType(DBCache.Properties(pd.ID), PropDef)
                                    Else
                                        pd = DefCharSet.GetProp(pd.GUIDProp)
                                    End If


                                    If pd Is Nothing Then
                                        If nLangID <> langDefault Then
                                            .setName(nLangID, i, .strName(langDefault, i), False)
                                        Else
                                            .setName(nLangID, i, .strName(ss.si.nAnyLang, i), False)
                                        End If
                                    Else
                                        ' The definition's language is switched to read each name,
                                        ' then reset to the database language.
                                        pd.Lang = nLangID
                                        .setName(pd.Lang, i, pd.Name, False)
                                        pd.Lang = langDefault
                                        .setName(pd.Lang, i, pd.Name, False)
                                        pd.Lang = Core.DbLanguage

                                    End If
                                End If

                            Catch ex As Exception
                                Try
                                    If nLangID <> langDefault Then
                                        .setName(nLangID, i, .strName(langDefault, i), False)
                                    Else
                                        .setName(nLangID, i, .strName(ss.si.nAnyLang, i), False)
                                    End If
                                Catch ex2 As Exception
                                    .setName(nLangID, i, "", False)
                                End Try
                            End Try
                        Next
                    End With

                End With

            End If

            ' The language is set before the header event and the chars reload, so both see the
            ' new language.
            ss.SetLangID(nLangID)
            OnHeaderChanged()
            Call LoadChars()

        End If

    End Sub

    ''' <summary>
    ''' Füllt/Aktualisiert die Charstab, bestehende Felder bleiben erhalten.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadChars()

        ' Lets pending UI messages run before the table is rebuilt.
        Application.DoEvents()

        ' The table is cleared, so LoadCharItem adds a new row for each property. Collection keys
        ' are the property index as a string.
        colCharItems = New Collection
        data.Chars.Clear()

        With ipm
            For i As Integer = 0 To .nPropSum - 1
                Dim pi As PropItem = .GetItem(i, ss.iPart, ss.nLangID)
                Call LoadCharItem(pi)
                colCharItems.Add(pi, i.ToString)
            Next
        End With

        OnCharsChanged()

    End Sub

    ''' <summary>
    ''' Replaces the property definitions with those of the category from the DB cache, keeping the
    ''' display values of properties whose GUID was there before. Values are gathered by GUID from
    ''' part 0; a duplicate GUID makes Hashtable.Add throw, and the catch ends the gathering there.
    ''' </summary>
    Public Sub LoadCharsFromDB(ByVal cat_id As Integer)

        Dim ht As New Hashtable

        Try
            For Each pi As PropItem In ipm.PropItemArray(0)
                ht.Add(pi.guidProp, pi.strDisplayValue)
            Next
        Catch ex As Exception

        End Try


        ' After clearing, each category property is appended through AddChar; the saved values are
        ' then restored by GUID and the table is reloaded.
        ipm.pds.Clear()
        Dim cpl As PropertyIDList = DBCache.CatProp.FindByID_CAT(cat_id)

        For i As Integer = 0 To cpl.Count - 1

            Dim p As I_SMAPProperty = DBCache.CatProp(cat_id, cpl(i))
            AddChar(p)

        Next

        Try
            For Each pi As PropItem In ipm.PropItemArray(0)
                If ht.Contains(pi.guidProp) Then
                    pi.setDisplayValue(CStr(ht(pi.guidProp)))
                    ipm.setItem(pi)
                End If
            Next
        Catch ex As Exception

        End Try

        LoadChars()


    End Sub


    ''' <summary>
    ''' Appends a type row at index nPropSum; only SMAPVAR, SMAPVECT and SMAP are accepted, and
    ''' other classes throw NotSupportedException. A variable or custom unit of "#" is stored as an
    ''' empty string, and SMAPVECT gets the VECTOR multi-value class.
    ''' </summary>
    Public Sub AddChar(ByVal value As I_SMAPProperty)

        Select Case value.SmapType
            Case PROP_CLASS.SMAPVAR, PROP_CLASS.SMAPVECT, PROP_CLASS.SMAP

                With ipm.NewTypeRow(ipm.nPropSum)

                    .nUnitClass = CType(value.UnitClass, Integer)
                    .nUnit = CType(value.Unit, Integer)
                    .strVariable = value.Variable
                    If .strVariable = "#" Then .strVariable = ""
                    .strCustomUnit = value.CustomUnit
                    If .strCustomUnit = "#" Then .strCustomUnit = ""
                    .guidProp = value.GUIDProp
                    .nMultiValClass = CType(IIf(value.SmapType = PROP_CLASS.SMAPVECT, _
                        MULTI_VAL_CLASS.VECTOR, MULTI_VAL_CLASS.NO_MULTI), Short)
                    .nFlags = value.Flags
                    .strDesc = value.Label

                    ' Names come from the DB cache definition when one is found, otherwise from
                    ' the passed property. Languages whose name cannot be set are skipped.
                    Dim prp As I_Property = DBCache.Properties(DBCache.Properties.Find(CType(value, PropDef)))
                    If prp Is Nothing Then prp = value

                    For Each l As AlleVia.Common.Language In Settings.SupportedLanguages
                        Try
                            CType(prp, I_MultiLang).Lang = l
                            ipm.setName(l, .iProp, prp.Name, False)
                        Catch ex As Exception

                        End Try
                    Next
                    ' Resets the language to the database language after the per-language loop.
                    CType(prp, I_MultiLang).Lang = Core.DbLanguage

                End With

            Case Else
                Throw New NotSupportedException
        End Select

    End Sub

    ''' <summary>
    ''' CheckItem raises these after marking a Chars row as invalid or valid.
    ''' </summary>
    Public Event PropItemError(ByVal str As String)
    Public Event PropItemOK()

    ''' <summary>
    ''' Marks the Chars row of the item: a valid item gets its property class, and an invalid one
    ''' gets -1 and raises PropItemError. A constant item is valid only when its display value
    ''' equals the row value. An exception restores the class without raising an event, and an item
    ''' without a row is ignored.
    ''' </summary>
    Public Sub CheckItem(ByVal pi As PropItem)

        Dim r2Change As EditDataSet.CharsRow = data.Chars.FindBy_idProp(pi.iProp)

        If r2Change Is Nothing Then Exit Sub

        ' for avoiding cascaded and row-dependent error messages 
        Try
            Dim testLog As New MemoryLogMan()

            ' With And, pi.Check() runs even when the second operand is False.
            If pi.Check() And (Not pi.bIsConst OrElse pi.strDisplayValue = r2Change.strValueVariable) Then
                r2Change._nPropClass = CInt(pi.nPropClass)
                RaiseEvent PropItemOK()
            Else
                r2Change._nPropClass = -1
                RaiseEvent PropItemError(testLog.ToString())
            End If
        Catch ex As Exception
            r2Change._nPropClass = CInt(pi.nPropClass)

        End Try

    End Sub

    ''' <summary>
    ''' Finds or appends the row by iProp, using the row count as the sort key. Constant items show
    ''' their display value, the others their variable name.
    ''' </summary>
    Public Sub LoadCharItem(ByVal pi As PropItem, Optional ByVal bCheckItem As Boolean = True)

        Dim r As EditDataSet.CharsRow = data.Chars.FindBy_idProp(pi.iProp)

        If r Is Nothing Then r = data.Chars.AddCharsRow(pi.iProp, 0, "", True, "", "", "", False, data.Chars.Rows.Count, 0)

        r._nPropClass = CInt(pi.nPropClass)
        r.strName = pi.strName
        r.strConst = pi.bIsConst
        If pi.bIsConst Then
            r.strValueVariable = pi.strDisplayValue()
        Else
            r.strValueVariable = pi.strVariable
        End If
        r.strUnitClass = pi.strUnitClass
        r.strUnit = pi.strUnit
        r.strDefault = pi.bIsDefault
        If bCheckItem Then Call CheckItem(pi)

    End Sub

    ''' <summary>
    ''' Löscht ein Charakteristikum aus der Datei
    ''' </summary>
    ''' <param name="pi"></param>
    ''' <remarks></remarks>
    Public Sub UnLoadCharItem(ByVal pi As PropItem)

        ' After removal the whole table is reloaded from ipm, so the table and colCharItems
        ' reflect the removal.
        ipm.RemoveItem(pi)
        LoadChars()

    End Sub

    ''' <summary>
    ''' Erzeugt einen neuen Stream in der geöffneten Datei
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CreateStream()

        ' Builds a new single-stream SMAPInfo with the current date, version 1.00, priority 1, and
        ' the file name of strFilePath as the part file name in each supported language. Errors
        ' are logged.
        Try
            Dim smapInfo As New SMAPInfo
            smapInfo.nStreamType = STREAM_TYPE.SINGLESTREAM
            ss = smapInfo.ss

            With ss

                .SH.dtPartDate = Date.Now
                .SH.PartVersion = New AlleVia.Common.SmapVersion("1.00")
                .SD.nPriority = 1

                For Each l As AlleVia.Common.Language In Settings.SupportedLanguages
                    .LD(l).strPartFileName = FileServer.GetFileName(strFilePath)
                Next

            End With

        Catch ex As Exception
            Log(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Speichert die Daten aus ColCharItems
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveChars()
        ' Writes each item back into ipm when the stream has the item's language; items in other
        ' languages are skipped.
        If ss Is Nothing Or colCharItems Is Nothing Then Exit Sub

        For Each pi As AlleVia.Common.Streams.PropItem In colCharItems

            If ss.si.HasLang(pi.nLangID) Then ipm.setItem(pi)

        Next

    End Sub

#End Region

#Region " BC "


    ''' <summary>
    ''' Liest alle Werte aus der Datei und fügt sie in das DataSet ein
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadBC(Optional ByVal bcc As BCStream.BC_CLASS = BCStream.BC_CLASS.EMPTY)

        ' The table is cleared first. Without a stream the collection is set to Nothing, so SaveBC
        ' does nothing.
        data.BC.Clear()

        If bc Is Nothing Then
            colBCItems = Nothing
            Exit Sub
        End If

        colBCItems = New Collection

        ' EMPTY, the default, means the stream's own BC class is used.
        If bcc = BCStream.BC_CLASS.EMPTY Then bcc = bc.bcClass

        For Each bca As BCStream.BC_ATTR In BCStream.ClassAttrs(bcc)
            Dim bci As BCStream.BCItem = bc.GetItem(bca, nVariant)
            If bci.nUnitClass = UNIT_CLASS.LENGTH Then
                ' Report returns this instance, so this is its own defLengthUnit.
                bci.nUnit = Report.defLengthUnit
            End If
            ' One item per attribute of the BC class, read for the current variant.
            LoadBCItem(bci)
            colBCItems.Add(bci, CStr(bca))
        Next

    End Sub

    ''' <summary>
    ''' Zeigt das BCItem im DataSet an
    ''' </summary>
    ''' <param name="pi"></param>
    ''' <remarks></remarks>
    Public Sub LoadBCItem(ByVal pi As AlleVia.Common.Streams.PropItem)

        ' Finds or appends the BC row by iProp and overwrites its display fields.
        Dim r As EditDataSet.BCRow = data.BC.FindBy_idProp(pi.iProp)

        If r Is Nothing Then r = data.BC.AddBCRow(pi.iProp, "", "", "", "")

        r.strName = pi.strName
        r.strValue = pi.strDisplayValue
        r.strUnitClass = pi.strUnitClass
        r.strUnit = pi.strUnit

    End Sub

    ''' <summary>
    ''' Schreibt Bedie noch nicht in bc
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveBC()
        ' The stream's variable rows are cleared and rebuilt from the collection, so only the
        ' collected attributes remain.
        If bc Is Nothing Or colBCItems Is Nothing Then Exit Sub
        bc.bcs.Var.Clear()

        For Each pi As BCStream.BCItem In colBCItems
            bc.SetItem(pi)
        Next

        ' A BC class of EMPTY drops the stream, so Write deletes it from the file.
        If bc.bcClass = BCStream.BC_CLASS.EMPTY Then bc = Nothing
    End Sub

#End Region

#Region " Piping "


    ''' <summary>
    ''' Liest alle Werte aus der Datei und fügt sie in das DataSet ein
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadPiping(Optional ByVal iCS As Integer = 0)

        ' Same pattern as LoadBC: one item per attribute row, for connection iCS (default 0) and
        ' the current variant.
        data.Piping.Clear()

        If pip Is Nothing Then
            colPipingItems = Nothing
            Exit Sub
        End If

        colPipingItems = New Collection

        For Each r As Datasets.PipingStreamSet.AttrRow In pip.pps.Attr

            Dim pi As PropItem = pip.GetItem(iCS, r.strAttr, nVariant)

            LoadPipingItem(pi)
            colPipingItems.Add(pi, pi.iProp.ToString)
        Next

    End Sub

    ''' <summary>
    ''' Creates a piping stream from PipingTemplate.xml in the startup folder and gives two of its
    ''' default attributes the passed length unit. For a csCount of 1 or less, no points are added.
    ''' </summary>
    Public Sub CreatePiping(ByVal csCount As Integer, ByVal defLengthUnit As AlleVia.Common.Streams.UNIT)

        pip = New PipingStream
        FileServer.ReadXML(pip.pps, FileServer.BuildPath(Application.StartupPath, "PipingTemplate.xml"), _
                           System.Data.XmlReadMode.Auto)
        pip.pps.Attr.FindBystrAttr(PipingStream.DefaultAttrName(2)).nUnit = CInt(defLengthUnit)
        pip.pps.Attr.FindBystrAttr(PipingStream.DefaultAttrName(4)).nUnit = CInt(defLengthUnit)

        ' For each count from 2 up, an input and an output point are added with ids j and j+1,
        ' where j is the CS row count. E.g. with 2 rows and csCount 3, the ids are 2, 3, 4 and 5.
        For i As Integer = 2 To csCount
            With pip.pps

                Dim j As Integer = .CS.Rows.Count

                .CS.AddCSRow(j, "INPUT_POINT_" & i)
                .Var.AddVarRow(0, j, "IO", "", 1, 1)

                .CS.AddCSRow(j + 1, "OUTPUT_POINT_" & i)
                .Var.AddVarRow(0, j + 1, "IO", "", 2, 1)

                .AcceptChanges()
            End With

        Next

        LoadPiping()

    End Sub

    ''' <summary>
    ''' Zeigt das PipingItem im DataSet an
    ''' </summary>
    ''' <param name="pi"></param>
    ''' <remarks></remarks>
    Public Sub LoadPipingItem(ByVal pi As AlleVia.Common.Streams.PropItem)

        ' Finds or appends the piping row by iProp and overwrites its display fields.
        Dim r As EditDataSet.PipingRow = data.Piping.FindBy_idProp(pi.iProp)

        If r Is Nothing Then r = data.Piping.AddPipingRow(pi.iProp, "", "", "", "")

        r.strName = pi.strName
        r.strValue = pi.strDisplayValue
        r.strUnitClass = pi.strUnitClass
        r.strUnit = pi.strUnit

    End Sub

    ''' <summary>
    ''' Schreibt Piping noch nicht in bc
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SavePiping()
        ' Unlike SaveBC, existing variable rows are not cleared before the items are set.
        If pip Is Nothing Or colPipingItems Is Nothing Then Exit Sub

        For Each pi As PipingStream.PipingItem In colPipingItems
            pip.SetItem(pi)
        Next

    End Sub

#End Region

#Region " I_EditControl "
    ''' <summary>
    ''' Controls that receive the mode, view updates and validation calls from this report.
    ''' </summary>
    Protected colEditControls As Collection
    ''' <summary>
    ''' Current edit mode; it starts as EMPTY, and its order gates saving and writing.
    ''' </summary>
    Protected em As EDIT_MODE = EDIT_MODE.EMPTY
    Public ptype As PART_TYPE

    ''' <summary>
    ''' Controls reloaded by the last Switch; the next Switch saves them.
    ''' </summary>
    Protected ecPrev As Collection

    ''' <summary>
    ''' The control gets this report, loads its data and then the current mode, in that order.
    ''' </summary>
    Public Sub AddEditControl(ByVal ec As I_EditControl)
        colEditControls.Add(ec)
        ec.Report = Me
        ec.LoadData()
        ec.SetMode(em, ptype)
    End Sub

    ''' <summary>
    ''' Replaces the collection; the removed controls are not notified.
    ''' </summary>
    Public Sub ClearControls()
        colEditControls = New Collection
    End Sub

    ''' <summary>
    ''' The report is its own Report; setting it throws NotSupportedException.
    ''' </summary>
    Public Property Report() As EditReport Implements I_EditControl.Report
        Get
            Return Me
        End Get
        Set(ByVal Value As EditReport)
            Throw New NotSupportedException
        End Set
    End Property

    ''' <summary>
    ''' Stores the mode and forwards it to every registered control.
    ''' </summary>
    Public Sub SetMode(ByVal nem As EDIT_MODE, ByVal pt As PART_TYPE) Implements I_EditControl.SetMode
        em = nem
        ptype = pt

        For Each ec As I_EditControl In colEditControls
            ec.SetMode(em, ptype)
        Next
    End Sub

    Public Sub UpdateView() Implements I_EditControl.UpdateView
        ' After Dispose data is Nothing, and nothing is updated; any exception ends the loop
        ' without a message.
        If data Is Nothing Then Exit Sub
        Try
            For Each ec As I_EditControl In colEditControls
                ec.UpdateView()
            Next
        Catch

        End Try
    End Sub

    Public Function Validate() As Boolean

        ' Below STREAMS mode validation always passes; otherwise the stored part type and log are
        ' used.
        If em < EDIT_MODE.STREAMS Then Return True
        Return Validate(ptype, lm)

    End Function


    ''' <summary>
    ''' A control that returns False makes the result False, while one that throws is ignored. A
    ''' failure while enumerating is logged and also gives False.
    ''' </summary>
    Public Function Validate(ByVal val As PART_TYPE, ByVal lm As LogMan) As Boolean Implements I_EditControl.Validate

        Dim vB As Boolean = True

        Try
            For Each ec As I_EditControl In colEditControls
                Try
                    If Not ec.Validate(val, lm) Then vB = False
                Catch

                End Try
            Next
        Catch ex As Exception
            lm.Log(ex, LogMan.LOG_MODE.NEW_VARIANT)
            vB = False
        End Try

        Return vB

    End Function


    ''' <summary>
    ''' First saves the controls reloaded last time, then reloads those that want a switch reload
    ''' and whose parent control has the given name. An empty name only saves. Exceptions are
    ''' ignored.
    ''' </summary>
    Public Sub Switch(ByVal strParentName As String)
        ' Saving all and reloading on switch back

        Try

            If Not ecPrev Is Nothing Then
                For Each ec As I_EditControl In ecPrev
                    ec.SaveData()
                Next
            End If

            ecPrev = New Collection

            If Len(strParentName) < 1 Then Exit Sub

            For Each ec As I_EditControl In colEditControls
                If ec.WantSwitchReload Then
                    Dim prnt As Control = CType(ec, Control).Parent
                    If Not prnt Is Nothing Then
                        If prnt.Name = strParentName Then
                            ec.LoadData()
                            ecPrev.Add(ec)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' The report itself never asks to be reloaded on a switch.
    ''' </summary>
    Public ReadOnly Property WantSwitchReload() As Boolean Implements I_EditControl.WantSwitchReload
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Disposes the dataset, the categories and the BC and piping streams, and sets each one to
    ''' Nothing, so a second call does nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        If Not data Is Nothing Then
            data.Dispose()
            data = Nothing
        End If

        If Not cats Is Nothing Then
            cats.Dispose()
            cats = Nothing
        End If

        If Not bc Is Nothing Then
            bc.Dispose()
            bc = Nothing
        End If

        If Not pip Is Nothing Then
            pip.Dispose()
            pip = Nothing
        End If

    End Sub
#End Region

End Class
