' Generates a variant part file from a source file through a CAD client and keeps the document's
' database record in step with the result. Generate first builds a stream description from the
' database with ReadSMAPInfoFromDB, then passes it to GenerateFromSMAPInfo. GenerateFromSMAPInfo
' fills in file properties, picks a route by the target's file system and calls GenerateInCAD,
' which opens the file in CAD, applies variant data through ProcessCAD, and saves the result. The
' stream, property, piping and BC data are then written into the new file. All calls share one
' static progress form, and the thread culture is switched to invariant while writing and restored
' afterwards. DB_Update and the lookup functions reconcile the stored status with the files on
' disk.
Imports SMAP6.Base.FILE_SYSTEM
Imports SMAP6.Base.STATUS
Imports AlleVia.Common
Imports AlleVia.Common.Streams.STREAM_TYPE
Imports AlleVia.Common.Streams.STREAM_DATA_SUB_TYPE
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports SMAP6.Base.Settings
Imports AlleVia.Common.Streams
Imports AlleVia.Common.Streams.PROP_CLASS
Imports AlleVia.Common.Streams.NORM_ID

Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports Microsoft.Win32
Imports SMAP6.Document
Imports SMAP6.Base
Imports SMAP6.Base.Core
Imports SMAP6.Base.DB
Imports SMAP6.Base.Settings.eTargetPlatform
Imports SMAP6.Base.Settings.eWritePartNameIn

Namespace Document

	Public Class StdDocument
		Inherits DbDocument


#Region "Creation"

		Friend Sub New()
		End Sub

		Public Sub New(ByVal PropDef As I_PropArray)
			MyBase.New(PropDef)
		End Sub

		Public Sub New(ByVal aFilepath As String)
			MyBase.New(aFilepath)
		End Sub

		Public Sub New(ByVal aFilepath As String, ByVal PropDef As I_PropArray)
			MyBase.New(aFilepath, PropDef)
		End Sub

		''' <summary>
		''' Loads the record and its property values by database ID. DB_Update uses this constructor
		''' to get a fresh stored copy to compare against.
		''' </summary>
		Public Sub New(ByVal aID As Integer)
			DB_Read(aID)
			DB_ReadPropVals()
		End Sub

		Public Overrides Function RealPartName() As String
			Return PartName
		End Function
#End Region

#Region "ARRAY CREATOR OVERRIDES"
		''' <summary>
		''' These three overrides give the base class the standard-document kinds of link, document
		''' and display arrays.
		''' </summary>
		Protected Overrides Function GetLinkArray() As I_LinkArray
			Return New StdLinkArray
		End Function

		Protected Overrides Function GetNewArray() As I_DocArray
			Return New STDDocArray
		End Function

		Protected Overrides Function GetNewDPArray() As I_DocArray
			Return New StdDisplayArray
		End Function
#End Region

#Region "generation"

		''' <summary>
		''' If the source file is gone, the status becomes missing both in memory and in the
		''' database, listeners are notified and nothing is generated. A document previously marked
		''' missing goes back to NOT_GENERATED once its source exists again.
		''' </summary>
		Public Sub Generate(lm As SMAP6.Base.LogMan, Optional ShowProgress As Boolean = True, Optional ByVal cm As Base.Cad.CADClient = Nothing)

			If Not FileServer.FileExists(SourceFP) Then
				Me.StatusID = STATUS.docstat_missing
				DBDoc.UpdateStatus(Me.ID, CInt(STATUS.docstat_missing))
				Me.OnDataChange()
				DBDoc.onDocUpdated(Me)
				Exit Sub
			End If
			If StatusID = STATUS.docstat_missing Then StatusID = STATUS.NOT_GENERATED
			Dim pm As New PropMan
			Dim si As SMAPInfo = ReadSMAPInfoFromDB(pm)
			' Suffix rule, for example with strPartVersion "3": if AddVersion is off, "bolt_v3"
			' becomes "bolt"; if AddVersion is on, "bolt" becomes "bolt_v3". FilePath is rebuilt
			' in the same folder with the same extension, so the generated file gets the adjusted
			' name.
			Dim VersionTranslated As String = "_v" & si.stream.SH.strPartVersion

			'changing filename (start)
			If Me.FileNameWE.EndsWith(VersionTranslated) And Settings.AddVersion = False Then
				Me.FileNameWE = Me.FileNameWE.Substring(0, Me.FileNameWE.Length - VersionTranslated.Length)
				Me.FilePath = FileServer.BuildPath(FileServer.GetParentFolderName(FilePath), FileServer.AddExtension(FileNameWE, Extension))
			ElseIf Not (FileNameWE.EndsWith(VersionTranslated) = True) And Settings.AddVersion = True Then
				Me.FileNameWE = Me.FileNameWE & VersionTranslated
				Me.FilePath = FileServer.BuildPath(FileServer.GetParentFolderName(FilePath), FileServer.AddExtension(FileNameWE, Extension))
			End If
			'changing filename (finish)

			si = GenerateFromSMAPInfo(si, pm, Me.VariantID, Me.SourceFP, Me.FilePath, lm, cm, ShowProgress)

			' Success is judged only by whether the target file exists after generation.
			If FileServer.FileExists(Me.FilePath) Then
				StatusID = docstat_generated
				m_AfterGener = True


				LoadVirtualProps(False)
				' _DeleteUGSrecord stays False for the whole Synchronize call and is set back to
				' True afterwards. m_AfterGener marks the same window.
				DBDoc._DeleteUGSrecord = False

				Dim pd As PropDef
				For Each pd In pm.pd.Values
					' Only property definitions with a negative ID are copied from the
					' generation's PropMan. The value set is replaced as a whole by pm.vd.
					If pd.ID < 0 Then
						Properties.pd.Add(pd)
					End If
				Next
				Properties.vd = pm.vd
				Me.Synchronize()
				DBDoc._DeleteUGSrecord = True
				m_AfterGener = False
				OnDataChange()
			Else
				' Uses the localized error text. On the INSIGHT platform the file manager's error
				' messages are appended. Any partly written target is then deleted, and errors
				' from that deletion are ignored.
				Dim msg As String = Singleton(Of LRS).Instance("strGenerateError", "#<strGenerateError>")
				If Settings.TargetPlatform = eTargetPlatform.INSIGHT Then
					msg = msg & vbCrLf & FileServer.mfm.GetErrorMessages()
				End If

				MsgBox(msg, MsgBoxStyle.Critical, Me.PartName)
				Try
					FileServer.DeleteFile(Me.FilePath, True)
				Catch ex As Exception
				End Try
			End If
		End Sub

		''' <summary>
		''' In edit status, shows the path the file will have after generation. It applies the same
		''' suffix rule as Generate but takes the version from DisplayVersion. All other statuses
		''' use the base path.
		''' </summary>
		Public Overrides Function DisplayPath() As String
			If Me.StatusID = docstat_edit Then
				Dim VersionTranslated As String = "_v" & DisplayVersion()
				Dim pp As String = FileNameWE
				If pp.EndsWith(VersionTranslated) And Settings.AddVersion = False Then
					pp = pp.Substring(0, FileNameWE.Length - VersionTranslated.Length)
				ElseIf Not pp.EndsWith(VersionTranslated) And Settings.AddVersion = True Then
					pp = pp & VersionTranslated
				End If
				Return FileServer.BuildPath(FileServer.GetParentFolderName(FilePath), FileServer.AddExtension(pp, Extension))
			Else
				Return MyBase.DisplayPath()
			End If
		End Function

		''' <summary>
		''' This overload uses the given CAD client. While Synchronize runs, that client is
		''' installed as the global CadServer.CADMan, and the previous client is put back
		''' afterwards. The status is set to generated before the file check.
		''' </summary>
		Public Sub Generate(xCAD As Base.Cad.CADClient, lm As SMAP6.Base.LogMan, Optional ByVal ShowProgress As Boolean = True, Optional ByVal bShowEdit As Boolean = False)
			Dim pm As New PropMan
			GenerateFromSMAPInfo(ReadSMAPInfoFromDB(pm), pm, Me.VariantID, Me.SourceFP, Me.FilePath, lm, xCAD, ShowProgress, bShowEdit)
			Me.StatusID = STATUS.docstat_generated
			If FileServer.FileExists(Me.FilePath) Then
				Dim oldcm As SMAP6.Base.Cad.CADClient = Base.Cad.CadServer.CADMan
				Base.Cad.CadServer.CADMan = xCAD
				m_AfterGener = True


				LoadVirtualProps(False)
				DBDoc._DeleteUGSrecord = False
				Synchronize()
				DBDoc._DeleteUGSrecord = True
				m_AfterGener = False
				OnDataChange()
				Base.Cad.CadServer.CADMan = oldcm
			End If

		End Sub


		Public Function ReadSMAPInfoFromDB(ByVal pm As PropMan) As AlleVia.Common.Streams.SMAPInfo
			Dim lc As Integer = LangStr.Count
			Dim sif As SMAPInfo
			Dim cat As Category

			Dim itemID As Integer
			Dim pr As Streams.Datasets.PropertyDataSet.PartRow

			Dim pvt As PropValTwin
			Dim pv As ValueDef

			' The document's multilingual data is loaded before its properties are enumerated and
			' copied.
			DBDoc.LoadDocML(Me)

			sif = New SMAPInfo

			' Copies each property value into pm, keyed by document ID and property ID.
			' GenerateFromSMAPInfo later writes these into the file.
			For Each pvt In Me.Properties
				pv = Me.Properties(pvt.Id_prop)
				pm.Add(pv.ID_Doc, pv.ID_Prop, pv.NumVal, pv.StrVal, pv.ValFormat)
			Next

			' With no usable source path, the stream is read from the existing target file
			' instead. Any failure there is swallowed and leaves an empty SMAPInfo. A real source
			' is read without that guard, and languages outside SupportedLanguages are removed;
			' each failed removal is ignored.
			If Len(SourceFP) < 1 Or Not FileServer.FileExists(SourceFP) Then
				Try
					sif.Read(FileServer.DownloadForRead(FilePath), False, True, False)
					GUIDS.DataGuide.dg.AssignGUIDs(sif, New EmptyLogMan(False), False)
				Catch ex As Exception
				End Try
			Else
				sif.Read(FileServer.DownloadForRead(SourceFP), False, True, False)
				GUIDS.DataGuide.dg.AssignGUIDs(sif, New EmptyLogMan(False), False)

				'cleaning unwanted languages since the sourcefile could be dirty
				For Each l As AlleVia.Common.Language In sif.Langs
					If Not SupportedLanguages.Contains(l) Then
						Try
							sif.RemoveLang(l)
						Catch ex As Exception
						End Try
					End If
				Next
			End If
			' The result is always a single stream pointing at this document's file path. It
			' carries the document's priority and part GUID, whatever the source contained.
			sif.nStreamType = STREAM_TYPE.SINGLESTREAM
			sif.strStreamFilePath = FilePath
			sif.ss.SD.nPriority = Me.PriorityID

			sif.ss.SD.guidPart = Me.GUIDVer.GUID

			' Lang is set before PartName and FileName are read, so each language entry gets the
			' values read under that language. Lang goes back to Core.DbLanguage afterwards.
			For Each l As Language In SupportedLanguages
				If sif.HasLang(l) Then
					Lang = l
					sif.ss.LD(l).strPartName = PartName
					sif.ss.LD(l).strPartFileName = FileName

				End If
			Next


			Lang = Core.DbLanguage


			' A temporary category holding only this document is used to load the stored defaults.
			' The document is then removed from it, and cat.Defaults is used below to flag default
			' values.
			cat = New Category
			cat.ID = ID_Cat
			cat.Add(Me)
			cat.DB_Load_Defaults()
			cat.Delete(Me.ID)


			For Each pvt In Me.Properties
				itemID = -1

				' Only SMAP, SMAPVAR and SMAPINT properties are transferred; all other classes are
				' skipped.
				Select Case pvt.SmapTyp
					Case PROP_CLASS.SMAP
					Case PROP_CLASS.SMAPVAR
					Case PROP_CLASS.SMAPINT

					Case Else
						Continue For
				End Select
				' A stream property is matched by GUID first, skipping the empty GUID. If that
				' fails, it is matched by name in the language table. Properties with no match are
				' not written.
				For i As Integer = 0 To sif.pm.pds.Type.Count - 1
					If sif.pm.pds.Type(i).guidProp = pvt.GUIDprop AndAlso pvt.GUIDprop <> AlleVia.Common.Streams.Guids.EMPTY_GUID Then
						itemID = sif.pm.pds.Type(i).iProp
						Exit For
					End If
				Next
				If itemID = -1 Then
					For i As Integer = 0 To sif.pm.pds.Lang.Count - 1
						If sif.pm.pds.Lang(i).strName = pvt.Name Then
							itemID = sif.pm.pds.Lang(i).iProp
							Exit For
						End If
					Next
				End If
				If itemID = -1 Then
					Continue For
				End If
				' Values go to part index 0. SMAPINT properties also write numVal(1) at value
				' index 1.
				sif.pm.AddVal(0, itemID, 0, pvt.numVal(0), pvt.strVal, pvt.ValFormat)

				For b As Integer = 0 To cat.Defaults.Count - 1
					Dim defval As I_Value = cat.Defaults(b)
					' A row is flagged bIsDef when the category defaults hold an entry for this
					' document and property.
					If defval.ID_Doc = Me.ID And defval.ID_Prop = pvt.Id_prop Then
						pr = sif.pm.pds.Part.FindByiPropiPart(itemID, 0)
						If Not pr Is Nothing Then
							pr.bIsDef = True
						End If
					End If
				Next
				If pvt.SmapTyp = PROP_CLASS.SMAPINT Then
					sif.pm.AddVal(0, itemID, 1, pvt.numVal(1), pvt.strVal, pvt.ValFormat)
				End If
			Next


			Return sif
		End Function

		''' <summary>
		''' A single form is shared by every generation and created on first use. Reading Visible
		''' serves only as a probe: if it throws, the form is replaced with a new one.
		''' </summary>
		Protected Shared ReadOnly Property genf As frmGenProgress
			Get
				If m_genf Is Nothing Then m_genf = New frmGenProgress()
				Try
					Dim vis As Boolean = m_genf.Visible
				Catch ex As Exception
					m_genf = New frmGenProgress()
				End Try

				Return m_genf
			End Get
		End Property

		''' <summary>
		''' Opens the mother file in CAD, applies the variant, material and properties, and saves it
		''' as the final file. Any exception is rethrown as GenCADFailedException carrying the
		''' original text. DisplayAlerts is switched back on in every case.
		''' </summary>
		Protected Shared Sub GenerateInCAD(si As AlleVia.Common.Streams.SMAPInfo, pm As PropMan, _
		 ByVal idVariant As Integer, _
		 ByVal strMotherName As String, ByVal strFinalName As String, _
		 cm As SMAP6.Base.Cad.CADClient, Optional ByVal bShowEdit As Boolean = False)
			Try

				genf.Advance("CAD")

				If Not cm.IsConnected() Then cm.Connect(False)
				If Not FileServer.FileExists(strMotherName) Then
					Throw New FileNotFoundException(strMotherName)
				End If
				' Creates the target folder beforehand so the later save-as has somewhere to
				' write.
				FileServer.CreateDirIfNotExist(FileServer.GetParentFolderName(strFinalName))

				cm.DisplayAlerts = False

				Dim bFileOpen As Boolean = False
				genf.Advance("GenStream")
				' A GenStream already attached to si is reused. Otherwise it is read from the
				' mother file. If that read fails, the variant is instead chosen as a CAD family
				' member, for example "V7" for idVariant 7.
				If si.gs Is Nothing Then
					si.gs = New Streams.GenStream
					Try
						si.gs.Read(strMotherName, False)
						bFileOpen = True
					Catch ex As Exception
						si.gs.Dispose()
						bFileOpen = False
					End Try
				Else
					bFileOpen = True
				End If

				genf.Advance(strMotherName)
				' The document is opened hidden whenever the CAD application itself is not
				' visible.
				cm.g_DocOpen(strMotherName, Not cm.Visible)
				MagicWait(5)

				genf.Advance("V" & idVariant)
				If bFileOpen = True Then
					ProcessCAD(si.gs.gds, idVariant, cm, si.stream.SH)
					If si.gs.gds.Vars.Rows.Count < 1 Then
						bFileOpen = False
					End If
				Else
					cm.g_SetFamilyMember("V" & idVariant, Nothing)
				End If

				genf.Advance("Auto")
				cm.g_UpdateVariables(Nothing)

				Try
					' The material comes from the stream property with this fixed GUID when
					' present, otherwise from pm's CAD material. Errors while setting it are
					' ignored.
					Dim index As Integer = si.pm.FindPropGUID("8d404aa55b144590b1c9d9791face516")
					If index >= 0 Then
						Dim pi As PropItem = si.pm.GetItem(index, 0, si.nAnyLang())
						cm.g_SetMaterial(pi.strDisplayValue(), Nothing, False)
					Else
						cm.g_SetMaterial(pm.Cad(CAD_ID.strMaterial), Nothing, False)
					End If
				Catch ex As Exception
				End Try
				MagicWait(5)
				Try
					cm.g_Fit(strMotherName)
				Catch ex As Exception
				End Try

				genf.Advance("FileProps")
				' Properties are written into the open document before it is saved, so they end up
				' in the final file.
				cm.WriteAllProps(strMotherName, pm, True, False)

				Try
					cm.g_SetLocale(System.Globalization.CultureInfo.CurrentCulture.LCID, Nothing)
				Catch ex As Exception
				End Try

				Try
					If bShowEdit Then cm.g_EditProperties(strMotherName)
				Catch ex As Exception
				End Try

				MagicWait(5)

				genf.Advance(strFinalName)
				' An existing final file has its read-only flag cleared so the save-as can
				' overwrite it.
				If FileServer.FileExists(strFinalName) Then
					Try
						FileServer.ClearReadOnly(strFinalName)
					Catch ex As Exception
					End Try
				End If

				' Only on the Windows platform, and only when files are not made read-only after
				' generation, is g_SetStatus called with 3.
				If Settings.TargetPlatform = WINDOWS Then
					If Not ReadOnlyAfterGenerate Then
						Try : cm.g_SetStatus(3, strMotherName)
						Catch ex As Exception
						End Try
					End If
				End If

				' Saves to the final name and closes the document, then checks that the file
				' really exists.
				cm.g_SaveAsClose(strMotherName, strFinalName)
				MagicWait(5)
				If Not FileServer.FileExists(strFinalName) Then
					Throw New FileNotFoundException(strFinalName)
				End If
			Catch ex As Exception
				Throw New GenCADFailedException(ex.ToString)
			Finally
				cm.DisplayAlerts = True
				MagicWait(5)
			End Try

		End Sub

		Public Shared Function GenerateFromSMAPInfo(ByVal si As SMAPInfo, pm As PropMan, _
		  ByVal idVariant As Integer, _
		 ByVal strMother As String, ByVal strTarget As String, _
		 lm As SMAP6.Base.LogMan, Optional cm As SMAP6.Base.Cad.CADClient = Nothing, Optional ByVal bShowProgress As Boolean = True, Optional ByVal bShowEdit As Boolean = False) As AlleVia.Common.Streams.SMAPInfo

			' The progress form is started with 13 steps; each Advance call below moves it on.
			genf.Start(SMAP6.Base.FileServer.GetFileName(strMother), 13, bShowProgress)

			Dim OldCultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture

			Dim strFinal As String
			Try
				Dim sif As SMAPInfo
				' For a multistream source, only the single stream for idVariant is split off.
				' Failures are rethrown as GenSMAPInfoCreationException.
				If si.nStreamType = AlleVia.Common.Streams.STREAM_TYPE.MULTISTREAM Then
					Try
						Dim ss As Streams.SingleStream = si.ms(idVariant)
						genf.Advance("SS[" & idVariant & "]")
						sif = ss.Separate
					Catch aex As Exception
						Throw New GenSMAPInfoCreationException(aex.ToString)
					End Try

				Else
					sif = si
				End If

				Dim tmp As String = ""
				Try
					' The log and progress text has the form "partname [stream path]". It falls
					' back to the path alone if the name can't be read.
					tmp = sif.ss.strAnyPartName() & " [" & si.strStreamFilePath & "]"
				Catch ex As Exception
					tmp = sif.strStreamFilePath
				End Try
				If Not lm Is Nothing Then lm.Log(tmp, MsgBoxStyle.Information, LogMan.LOG_MODE.LOG_ALL, Nothing)
				genf.Advance(tmp)
				genf.strPartName = sif.ss.strAnyPartName

				Try
					' Author is the Windows user name. Company is read from the registry's 64-bit
					' view under SE_KEY\CurrentVersion, with a fixed fallback when the key or
					' value is missing or empty.
					pm.NewStd(FILE_ID.strAuthor, SystemInformation.UserName)
				Catch ex As Exception
				End Try

				Try
					Dim company As String = ""
					Dim rk As RegistryKey = SMAP6.Base.RegServer.OpenSubKey(Registry.LocalMachine, SMAP6.Base.Core.SE_KEY + "\CurrentVersion", False, SMAP6.Base.RegServer.RegWow64Options.KEY_WOW64_64KEY)
					If Not rk Is Nothing Then company = CStr(rk.GetValue("Company", "Example Vendor Ltd"))
					If Len(company) = 0 Then company = "Example Vendor Ltd"
					If Not rk Is Nothing Then rk.Close()
					pm.NewStd(FILE_ID.strCompany, company)
				Catch ex As Exception
				End Try

				Try
					' For STANDARD, IDs up to PropCadStart() are standard file properties, and
					' larger IDs are mapped to a CAD_ID. For CUSTOM under STEP7 with "Part.Title":
					' if Part.Title, Revision.Title and Title are all equal, both titles are
					' overwritten with the part name. Otherwise only the empty ones are filled.
					' For example, "A", "B", "" sets only Title.
					Select Case WritePartNameIn
						Case NONE
						Case eWritePartNameIn.STANDARD
							If WritePartNameInStandard > 0 Then
								If WritePartNameInStandard <= PropCadStart() Then
									pm.NewStd(WritePartNameInStandard, sif.ss.strAnyPartName())
								Else
									Dim cid4 As CAD_ID = GetCADID(WritePartNameInStandard)
									pm.NewCad(cid4, sif.ss.strAnyPartName())
								End If
							End If
						Case eWritePartNameIn.CUSTOM
							If TargetPlatform = eTargetPlatform.STEP7 AndAlso WritePartNameInCustom = "Part.Title" Then
								Dim tmp1 As String = ""
								If pm.HasCustom("Part.Title") Then tmp1 = pm.Custom("Part.Title")

								Dim tmp2 As String = ""
								If pm.HasCustom("Revision.Title") Then tmp2 = pm.Custom("Revision.Title")

								Dim tmp4 As String = ""
								If pm.HasStd(FILE_ID.strTitle) Then tmp4 = pm.Std(FILE_ID.strTitle)

								If tmp1 = tmp2 AndAlso tmp1 = tmp4 Then
									pm.Custom("Revision.Title") = sif.ss.strAnyPartName()
									pm.Std(FILE_ID.strTitle) = sif.ss.strAnyPartName()
								Else
									If Len(tmp2) = 0 Then pm.Custom("Revision.Title") = sif.ss.strAnyPartName()
									If Len(tmp4) = 0 Then pm.Std(FILE_ID.strTitle) = sif.ss.strAnyPartName()
								End If
							End If
							pm.Custom(WritePartNameInCustom) = sif.ss.strAnyPartName()
					End Select
				Catch ex As Exception
					If Not lm Is Nothing Then lm.Log(ex, LogMan.LOG_MODE.LOG_ALL)
				End Try
				Try
					' The part version is stored as a custom property whose name is the localized
					' version string.
					pm.Custom(Singleton(Of LRS).Instance("strVersion", "#<strVersion>")) = sif.ss.SH.strPartVersion
				Catch ex As Exception
					If Not lm Is Nothing Then lm.Log(ex, LogMan.LOG_MODE.LOG_ALL)
				End Try

				Try
					' The material name, stripped by Core.RemoveWhiteSpace with the listed
					' characters and prefixed with "mtr", is used as a multilingual-string key.
					' When that key exists, the material is replaced by its text in the CAD
					' installation language.
					Dim strMat As String = "mtr" & Core.RemoveWhiteSpace(pm.Cad(CAD_ID.strMaterial).Trim, " _'-.,;|/\")
					If HasMulstr(strMat, DbLanguage) Then
						pm.Cad(CAD_ID.strMaterial) = GetMulStr(strMat, Base.Cad.CADClient.CADInstallLang).Trim
					End If
				Catch ex As Exception
				End Try

				strFinal = FileServer.GetLocalPath(strTarget)
				' On a plain file system, CAD may assign a document number and revision; Nothing
				' results leave pm unchanged. The mother file is then copied onto the target and
				' generated in place.
				Select Case FileServer.GetFileSystem(strTarget)
					Case FILE_SYSTEM.FILESYSTEM
						If cm Is Nothing Then cm = Base.Cad.CadServer.CADMan
						Dim docnum As String = ""
						Try
							docnum = pm.Cad(CAD_ID.strDocumentNumber)
						Catch ex As Exception
						End Try

						Dim docrev As String = ""
						Try
							docrev = pm.Cad(CAD_ID.strRevisionNumber)
						Catch ex As Exception
						End Try

						If cm.g_AssignDocNumRev(docnum, docrev) Then
							If docnum Is Nothing Then
							Else
								pm.Cad(CAD_ID.strDocumentNumber) = docnum
							End If
							If docrev Is Nothing Then
							Else
								pm.Cad(CAD_ID.strRevisionNumber) = docrev
							End If
						End If
						FileServer.Copy(strMother, strTarget, True)
						GenerateInCAD(sif, pm, idVariant, strTarget, strTarget, cm, bShowEdit)

					' For a server target, the file is generated from the mother straight to the
					' target and then checked out.
					Case FILE_SYSTEM.SERVER
						If cm Is Nothing Then cm = Base.Cad.CadServer.CADMan
						GenerateInCAD(sif, pm, idVariant, strMother, strTarget, cm, bShowEdit)
						FileServer.CheckOut(strTarget)

					Case FILE_SYSTEM.DATABASE
						' If the managed target is already checked out by the current user, its
						' stream is read back and returned without regenerating. Otherwise it is
						' downloaded for edit, and any failure in this step is ignored.
						If FileServer.CheckExistingManaged(strTarget) Then
							Try
								If FileServer.CheckOutState(strTarget) = FileServer.CHECK_OUT_STATE.OUT_MINE Then

									sif.Read(FileServer.DownloadForRead(strTarget), False, False, False)
									Return sif
								Else
									FileServer.DownloadForEdit(strTarget)
								End If
							Catch ex As Exception
							End Try
						End If
						Dim mustQuit As Boolean = False
						' A private CAD instance is created and quit afterwards when no client or
						' the global client was passed. ManagedMode is off for the generation and
						' then restored, also when generation fails.
						If cm Is Nothing OrElse cm Is Base.Cad.CadServer.CADMan Then
							cm = New Base.Cad.CADClient()
							cm.CAD_Create_Object(False)
							mustQuit = True
						End If
						Dim oldUnmanaged As Boolean = cm.ManagedMode
						cm.ManagedMode = False
						Try
							' Stale local copies are deleted first, so the existence check after
							' generation proves a new file was written.
							If FileServer.FileExists(strFinal) Then FileServer.DeleteFile(strFinal, True)
							Dim lcl = FileServer.GetCADPath(strTarget, False)
							If FileServer.FileExists(lcl) Then
								FileServer.DeleteFile(lcl, True)
							End If
						Catch ex As Exception
						End Try
						Try
							GenerateInCAD(sif, pm, idVariant, strMother, strFinal, cm, bShowEdit)
						Finally
							cm.ManagedMode = oldUnmanaged
							If mustQuit Then cm.Quit()
						End Try
				End Select
				If Not FileServer.FileExists(strFinal) Then
					Throw New FileNotFoundException(strFinal)
				End If

				' Invariant culture is used while the streams are written so their content does
				' not depend on the user's locale. The Finally block restores the previous
				' culture.
				System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.InvariantCulture

				genf.Advance("SmapInfo")
				' The stream description is written first, then the property values. Piping and BC
				' streams follow, each split to this variant when the mother file has one; errors
				' in either are ignored.
				sif.Write(strFinal, False, Nothing)

				pm.WriteFile(strFinal, False)

				genf.Advance("Piping")
				Try
					Dim pipings As New PipingStream()
					If pipings.HasStream(strMother) Then
						pipings.Read(strMother, False)
						Dim pp As PipingStream = pipings.Separate(idVariant)
						pp.Write(strFinal)
						pipings.Dispose()
						pp.Dispose()
					End If
				Catch ex As Exception
				End Try

				genf.Advance("BC")
				Try
					Dim bc As New BCStream()
					If bc.HasStream(strMother) Then
						bc.Read(strMother, False)
						Dim xbc As BCStream = bc.Separate(idVariant)
						xbc.Write(strFinal)
						bc.Dispose()
						xbc.Dispose()
					End If
				Catch ex As Exception
				End Try

				' Uploads the result and, if configured, marks it read-only.
				FileServer.UploadAfterEdit(strTarget, True, Settings.GenFolderManage)
				If ReadOnlyAfterGenerate Then
					FileServer.SetReadOnly(strTarget)
				End If

				GenerateFromSMAPInfo = sif

			Catch ex As Exception
				Try
					' On any failure the local target is deleted, ignoring errors, and the
					' exception is rethrown.
					If FileServer.FileExists(FileServer.GetLocalPath(strTarget)) Then FileServer.DeleteFile(FileServer.GetLocalPath(strTarget), True)
				Catch ex1 As Exception

				End Try
				Throw ex
			Finally
				System.Threading.Thread.CurrentThread.CurrentCulture = OldCultureInfo
				genf.Hide()
			End Try

		End Function

		''' <summary>
		''' Applies a variant's CAD data. Variable rows filtered by idVariant are set with compute
		''' delayed, then updated in one pass. Thread rows use the stream header's norm. Every DAS
		''' row is added with its dynamics filtered by idDAS. The row filters remain set on the
		''' tables' default views after return.
		''' </summary>
		Public Shared Sub ProcessCAD(gss As AlleVia.Common.Streams.Datasets.GenStreamSet, _
		 ByVal idVariant As Integer, cm As SMAP6.Base.Cad.CADClient, sh As AlleVia.Common.Streams.StreamHeader)
			With gss

				If Not cm Is Nothing Then
					cm.SetDelayCompute(True)
					.Vars.DefaultView.RowFilter = "idVariant=" & idVariant
					For Each drv As DataRowView In .Vars.DefaultView
						Dim r As Streams.Datasets.GenStreamSet.VarsRow = CType(drv.Row, Streams.Datasets.GenStreamSet.VarsRow)
						SetVar(r.strVariable, r.nValue, r.strUnit, cm)
						r = Nothing
					Next
					cm.g_UpdateVariables(Nothing)
					cm.SetDelayCompute(False)
				End If

				If Not cm Is Nothing Then
					.Threads.DefaultView.RowFilter = "idVariant=" & idVariant
					For Each drv As DataRowView In .Threads.DefaultView
						Dim r As Streams.Datasets.GenStreamSet.ThreadsRow = CType(drv.Row, Streams.Datasets.GenStreamSet.ThreadsRow)
						SetThread(r.strFeature, r.strValue, sh.nNormID, cm)
						r = Nothing
					Next
				End If

				If Not cm Is Nothing Then
					If Not cm Is Nothing Then
						For Each r As Streams.Datasets.GenStreamSet.DASRow In gss.DAS
							cm.g_AddVarDAS(r.strVariable, r.strName, Nothing)
							.Dynamics.DefaultView.RowFilter = "idDAS=" & r.idDAS
							For Each drv As DataRowView In .Dynamics.DefaultView
								Dim v As Streams.Datasets.GenStreamSet.DynamicsRow = CType(drv.Row, Streams.Datasets.GenStreamSet.DynamicsRow)
								cm.g_AddVarDynamic(r.strVariable, r.strName, v.strName, v.strValue, Nothing)
								v = Nothing
							Next
						Next
					End If
				End If
			End With
		End Sub

		''' <summary>
		''' Copies the property rows of one variant into pm through SetProp. A Nothing pm does
		''' nothing.
		''' </summary>
		Public Shared Sub ProcessProps(gss As AlleVia.Common.Streams.Datasets.GenStreamSet, _
		 ByVal idVariant As Integer, pm As PropMan)
			With gss

				If Not pm Is Nothing Then
					.Props.DefaultView.RowFilter = "idVariant=" & idVariant
					For Each drv As DataRowView In .Props.DefaultView
						Dim r As Streams.Datasets.GenStreamSet.PropsRow = CType(drv.Row, Streams.Datasets.GenStreamSet.PropsRow)
						SetProp(r.nClass, r.nFileID, r.strName, r.strValue, pm)
						r = Nothing
					Next
				End If
			End With
		End Sub

		Public Shared Sub SetVar(ByVal strName As String, ByVal nValue As Double, ByVal strUnit As String, cm As SMAP6.Base.Cad.CADClient)
			' '-' and '+' are removed from the unit, so "mm+" becomes "mm". CStr formats the value
			' with the current thread culture.
			If Not cm Is Nothing Then cm.g_VariableEdit(strName, CStr(nValue), strUnit.Replace("-", "").Replace("+", ""), Nothing)
		End Sub

		Public Shared Sub SetThread(ByVal strName As String, ByVal strDescription As String, ByVal norm As NORM_ID, cm As SMAP6.Base.Cad.CADClient)
			If Not cm Is Nothing Then cm.g_SetThreadDesc(strName, strDescription, norm, Nothing)
		End Sub

		''' <summary>
		''' Custom properties are set by name. Other classes are set by class and ID only when pm
		''' supports that class, and are silently dropped otherwise.
		''' </summary>
		Public Shared Sub SetProp(nClass As PROP_CLASS, ByVal id As Integer, ByVal strName As String, ByVal strValue As String, pm As PropMan)
			If Not pm Is Nothing Then
				Select Case nClass


					Case PROP_CLASS.CUSTOM
						pm.Custom(strName) = strValue
					Case Else
						If pm.IsClassSupported(nClass) Then
							pm.File(nClass, id) = strValue
						End If
				End Select
			End If
		End Sub


		Public Function GetDefaultLangPartName() As String
			Try
				Dim res As String = DBProp.GetDefLngPArtname(ID)
				' "#" from the database means no default-language name, so PartName is used.
				' PartName is also used when the query throws.
				If res = "#" Then
					Return Me.PartName
				Else
					Return res
				End If
			Catch ex As Exception
				Return Me.PartName
			End Try
		End Function
#End Region

#Region "Datenbankaktion"

		Public ReadOnly Property StreamFilenameWE() As String
			Get
				' With no stream file name set, both properties fall back to the document's own
				' file name.
				If m_StreamFN = "" Then Return FileNameWE Else Return FileServer.GetFileNameWithoutExtension(m_StreamFN)
			End Get
		End Property

		Public Property StreamFilename() As String
			Get
				If m_StreamFN = "" Then Return FileName Else Return m_StreamFN
			End Get
			Set(ByVal value As String)
				m_StreamFN = value
			End Set
		End Property
		Private m_StreamFN As String = ""


		Public Overrides Function DisplayRevision() As String
			Return DISPLAY_NONE
		End Function

		Protected Overrides Function DB_Update() As Boolean
			' An unset ID is looked up by file path. An ID that is still negative returns True
			' without any checks.
			If Me.ID <= 0 Then
				Dim TempID As Integer = DBDoc.Get_DocID_By_FilePath(Me.FilePath)


				If TempID > 0 Then
					Me.ID = TempID
				End If
			End If
			If Me.ID < 0 Then
				Return True
			End If
			Dim tempDoc As New StdDocument(Me.ID)

			' Stored missing with the file present becomes generated. With no file but a source
			' present, it becomes edit, is saved, and False is returned. With neither, False is
			' returned unchanged.
			If tempDoc.StatusID = docstat_missing Then
				If tempDoc.FileExists Then
					Me.StatusID = docstat_generated
				Else
					If FileServer.FileExists(Me.SourceFP) Then
						Me.StatusID = docstat_edit
						DBDoc.UpdateStatus(Me.ID, CInt(StatusID))
						Me.OnDataChange()
						DBDoc.onDocUpdated(Me)
						Return False
					Else
						Return False
					End If
				End If
			End If

			' A stored generated document whose file is gone becomes edit, or missing when
			' SourceFP is "#". The status is saved and False is returned. Otherwise loaded
			' property definitions are cleared so they reload, and True is returned.
			If tempDoc.FileExists = False And tempDoc.StatusID = docstat_generated Then
				If Me.SourceFP <> "#" Then
					Me.StatusID = STATUS.docstat_edit
				Else
					Me.StatusID = STATUS.docstat_missing
				End If
				DBDoc.UpdateStatus(Me.ID, CInt(StatusID))
				Me.OnDataChange()
				DBDoc.onDocUpdated(Me)
				Return False
			Else
				If m_dbPropsDefLoaded Then
					m_FilePropsloaded = False
					m_dbPropsDefLoaded = False
					Properties.Clear()
				End If
				Return True
			End If
		End Function

		Public Shared Function DB_GetDOCByGUID(ByVal guidD As String) As StdDocument
			Dim IDs As Integer()
			Dim doc As StdDocument


			' Only the first matching ID is used. The constructor already reads the record, and it
			' is then read again here.
			IDs = DBDoc.Get_DocIDs_By_GUID(guidD)


			If ((Not IDs Is Nothing) AndAlso IDs.Length > 0) Then

				doc = New StdDocument(IDs(0))
				doc.DB_Read(doc.ID)
				doc.DB_ReadPropVals()

				Return doc
			Else
				Return Nothing
			End If
		End Function


		<Obsolete("using PARTNAME & FILENAME to identify a document is not supported anymore from parts of version 6.5. Use std_GUIDVerID instead.")> _
		Public Shared Function DB_GetDOCByPartnameFilename(ByVal xPartname As String, ByVal xFilenameWE As String) As StdDocument
			Dim Ids As DataTable
			Dim doc As StdDocument


			' Takes the first row returned for the part name and file name.
			Ids = DBDoc.std_PartNameVerID(xPartname, xFilenameWE)


			If Not Ids Is Nothing AndAlso Ids.Rows.Count > 0 Then

				doc = New StdDocument(CInt(Ids.Rows(0).Item(0)))
				doc.DB_Read(doc.ID)
				doc.DB_ReadPropVals()

				Return doc
			Else
				Return Nothing
			End If
		End Function

		Public Shared Function DB_GetDOCByPartnameFilename(ByVal xPartname As String, ByVal xFilenameWE As String, ByVal ver As AlleVia.Common.SmapVersion) As StdDocument
			Dim Ids As DataTable, i As Integer
			Dim doc As StdDocument


			Ids = DBDoc.std_PartNameVerID(xPartname, xFilenameWE)

			If Not Ids Is Nothing AndAlso Ids.Rows.Count > 0 Then
				For i = 0 To Ids.Rows.Count - 1
					' Returns the first row whose "version" column equals ver.ToInteger(), or
					' Nothing when no row matches.
					If CInt(Ids.Rows(i).Item("version")) = ver.ToInteger Then
						doc = New StdDocument(CInt(Ids.Rows(i).Item(0)))
						doc.DB_Read(doc.ID)
						doc.DB_ReadPropVals()

						Return doc
					End If
				Next
				Return Nothing
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' reads the given stream and returns the STDDocument. The stream has to be processed.
		''' </summary>
		Public Shared Function GetStdDocFromStream(ByVal path As String) As StdDocument
			' Returns Nothing if reading fails or the item is not a StdDocument.
			Try
				Dim c As New Category()
				c.ReadSmapInfo(path, False, True, True, True)
				Return CType(c.Item(path), StdDocument)
			Catch ex As Exception
			End Try
		End Function


		Protected Overrides Sub ResolveNCF(ByVal val As String)
			Try
				' The base's NCFCannotResolveException is replaced by a new instance of the same
				' type, so callers see the type but not the base's exception object.
				MyBase.ResolveNCF(val)
			Catch ex As NCFCannotResolveException
				Throw New NCFCannotResolveException()
			End Try
		End Sub
#End Region

	End Class

End Namespace
