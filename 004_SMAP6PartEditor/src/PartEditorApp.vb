Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Base.EventMan
Imports SMAP6.Base.DB
Imports SMAP6.Base.Cad.Interop
Imports SMAP6.Document
Imports SMAP6.Base.Licensing


''' <summary>
''' PartEditorApp class represents the SMAP Part Editor Application.
''' </summary>
''' <remarks></remarks>
Public Class PartEditorApp
    Inherits SharedLogBase
    Implements IDisposable

#Region "VARIABLES/PROPERTIES"

    ' *** VARIABLES ***
    Private frm As frmMain
    ''' <summary>
    ''' Shared by every instance. Each constructor overwrites it, with Nothing when no license
    ''' is passed.
    ''' </summary>
    Public Shared lic As LicenseClient
    ''' <summary>
    ''' Shared, and replaced by each constructor. Each instance keeps its own listener in
    ''' m_logTrace, and Dispose unregisters that one.
    ''' </summary>
    Public Shared logTrace As LogTrace
    Private m_logTrace As LogTrace


    ' Current EditMode
    Private m_EditMode As EDIT_MODE = EDIT_MODE.EMPTY

    ' last edited category (only set for EDIT_MODE.EDIT_SMAP)
    Private m_lastCat As Category

#End Region

#Region "PUBLIC PROPERTIES"
    ''' <summary>
    ''' Gets the PartEditorForm.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Form As System.Windows.Forms.Form
        Get
            Return frm
        End Get
    End Property
#End Region

#Region "CONSTRUCTOR / DISPOSE"
    ''' <summary>
    ''' Creates the new PartEditor Application.
    ''' </summary>
    ''' <param name="lic">License to be checked.</param>
    ''' <remarks></remarks>
    Public Sub New(Optional lic As LicenseClient = Nothing)
        frm = New frmMain
        lm = New MessageLogMan(True)
        logTrace = New LogTrace(lm)

        LogMan.strApp = "PartEditor v" & System.Windows.Forms.Application.ProductVersion
        PartEditorApp.lic = lic
        m_logTrace = logTrace
        Singleton(Of LangTrace).Instance.RegisterListener(m_logTrace)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The null check makes a second Dispose a no-op. Errors from the form's Dispose are
        ' ignored, so the listener is still unregistered.
        If frm IsNot Nothing Then
            Try
                frm.Dispose()
            Catch
            End Try
            frm = Nothing
            Singleton(Of LangTrace).Instance.UnregisterListener(m_logTrace)
        End If
    End Sub

#End Region

#Region "PUBLIC METHODS/OPERATORS"
    ''' <summary>
    ''' ...Shows the EditDialog to the user, for editing SMAP, PIPING and/or BC.
    '''    Returns the Status of the file.
    ''' </summary>
    ''' <param name="strPath"></param>
    ''' <param name="em"></param>
    ''' <param name="ePartType"></param>
    ''' <param name="strDisplayPath"></param>
    ''' <param name="bNewPart"></param>
    ''' <param name="nLengthUnit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Edit(ByVal strPath As String, Optional ByVal em As EDIT_MODE = EDIT_MODE.EDIT_ALL,
                         Optional ByVal nVariant As Integer = 0,
                         Optional ByVal pt As PART_TYPE = PART_TYPE.ANY, Optional strDisplayPath As String = Nothing,
                         Optional csCount As Integer = 1, Optional bNewPart As Boolean = False,
                         Optional ByVal nLengthUnit As UNIT = CType(-1, UNIT), Optional ByVal props As PropMan = Nothing) As EDIT_RESULT

        ' Created outside the Try, so it is disposed after the Catch even when reading fails.
        Dim rep = New EditReport(lm)

        Try
            If FileServer.FileExists(strPath) Then
                ' The managed path is resolved before the read-only and lock checks, and it is
                ' the path that is read and written.
                strPath = FileServer.GetManagedPath(strPath, True)

                ' ask the user if the file is read-only or locked
                While em > 0 AndAlso (FileServer.IsReadOnly(strPath) Or FileServer.IsLocked(strPath))
                    ' Only SMAP parts offer Retry, which re-checks the file; the loop ends
                    ' when the file becomes writable or the user cancels.
                    If pt = PART_TYPE.SMAP Then
                        If lm.Log(Singleton(Of LRS).Instance("peFileReadOnly", "#<peFileReadOnly>") & vbCrLf & vbCrLf & FileServer.GetDisplayPath(strPath), MsgBoxStyle.RetryCancel Or MsgBoxStyle.Critical, LogMan.LOG_MODE.ALL, Nothing) = MsgBoxResult.Retry Then Continue While
                        ' These early returns skip the Dispose after the Try block, so rep is
                        ' disposed here.
                        rep.Dispose()
                        Return EDIT_RESULT.NO_CHANGE
                    Else
                        If lm.Log(Singleton(Of LRS).Instance("peFileReadOnly", "#<peFileReadOnly>") & vbCrLf & vbCrLf & FileServer.GetDisplayPath(strPath), MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation, LogMan.LOG_MODE.ALL, Nothing) <> MsgBoxResult.Ok Then
                            rep.Dispose()
                            Return EDIT_RESULT.NO_CHANGE
                        End If
                        ' Other part types open read-only after OK. Exit While is needed
                        ' because the file is still locked and the loop would ask again.
                        em = EDIT_MODE.READ_ONLY
                        Exit While
                    End If
                End While

                With rep
                    ' Without a display path, the managed path is shown.
                    If strDisplayPath Is Nothing Then strDisplayPath = strPath
                    .strDisplayPath = FileServer.GetDisplayPath(strDisplayPath)
                    ' -1 means no unit was given, and it falls back to the default inch unit.
                    If nLengthUnit = CType(-1, UNIT) Then nLengthUnit = Core.DefaultInchUnit
                    .defLengthUnit = nLengthUnit
                    .Read(strPath, nVariant, props)

                    'reset guidPart if new part comes from elink or cadtool
                    If bNewPart AndAlso .ss IsNot Nothing Then .ss.SD.guidPart = AlleVia.Common.Streams.Guids.EMPTY_GUID

                    .SetMode(em, pt)
                    .ptype = pt
                    m_EditMode = em

                    ' *** fill the dialog with the relevant tabs *** 
                    .ClearControls()
                    ' The form itself is registered before the tab controls.
                    .AddEditControl(frm) ' add form itself
                    .AddEditControl(frm.fxgFileProps)

                    If (pt And PART_TYPE.SMAP) = PART_TYPE.SMAP Then
                        .AddEditControl(frm.fxgChars) ' characteristic
                    End If

                    If (pt And PART_TYPE.SMAP) = PART_TYPE.SMAP Then
                        .AddEditControl(frm.ctrEditHeader) ' header
                    End If

                    If (pt And PART_TYPE.FASTENER_SYSTEM) = PART_TYPE.FASTENER_SYSTEM Then
                        .AddEditControl(frm.ctrBC) ' fastener system
                    End If

                    If (pt And PART_TYPE.PIPING) = PART_TYPE.PIPING Then
                        .pipCSCount = csCount
                        .AddEditControl(frm.ctrPiping)
                    End If

                    If (pt And PART_TYPE.FRAME_PROFILE) = PART_TYPE.FRAME_PROFILE Then
                        .AddEditControl(frm.ctrFrameDesign)
                    End If
                End With

                ' DoEvents lets the closed dialog repaint before the wait cursor is set and
                ' the file is written.
                If frm.ShowDialog() = DialogResult.OK Then
                    System.Windows.Forms.Application.DoEvents()
                    System.Windows.Forms.Application.UseWaitCursor = True
                    Edit = rep.Write(strPath)
                Else
                    rep.OnRejectChanges()
                    Edit = EDIT_RESULT.NO_CHANGE
                End If
            Else
                lm.Log(Singleton(Of LRS).Instance("peFileNotExist", "#<peFileNotExist>") & vbCrLf & FileServer.GetDisplayPath(strPath), MsgBoxStyle.Critical, LogMan.LOG_MODE.ALL, Nothing)
                Edit = EDIT_RESULT.FAILED
            End If
        Catch ex As Exception
            Log(ex)
            Edit = EDIT_RESULT.FAILED
        End Try

        rep.Dispose()
        ' Runs on every path that reaches the end, so the wait cursor set before Write is
        ' always reset.
        System.Windows.Forms.Application.UseWaitCursor = False
    End Function

    ''' <summary>
    ''' ...Shows the EditDialog to the user, for editing SMAP, PIPING and/or BC.
    '''    Returns the Status of the file, the EditMode ...
    ''' </summary>
    ''' <param name="doc"></param>
    ''' <param name="em"></param>
    ''' <param name="pt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Edit(ByVal doc As DBDocument, Optional ByVal em As EDIT_MODE = EDIT_MODE.EDIT_ALL, Optional pt As PART_TYPE = PART_TYPE.ANY) As EDIT_RESULT
        ' A missing document fails without opening the dialog.
        If doc Is Nothing Then Return EDIT_RESULT.FAILED

        Try
            Dim st As STATUS = doc.StatusID
            If st = STATUS.GENERATED Then ' only BC, PIPING, Fastener
                em = EDIT_MODE.EDIT_NONGEN
                ' Generated documents are edited through their source file, with the
                ' document's variant and properties.
                Dim r As EDIT_RESULT = Edit(doc.SourceFP, em, doc.iVariant, pt, Nothing, 1, False, CType(-1, UNIT), doc.Properties)
                If r = EDIT_RESULT.VAL_CHANGE Then
                    Try
                        doc.DB_Update_PropVals()
                        doc.DB_Write_PropVals()
                        Return EDIT_RESULT.VAL_CHANGE
                    Catch ex As Exception
                        Log(ex)
                        Return EDIT_RESULT.FAILED
                    End Try
                End If
                ' Any other result is passed on, and the properties are not written back.
                Return r
            End If

            ' 20150528 not sure if needed
            If em > 15 AndAlso (doc.StatusID = STATUS.ADDED_TO_LIBRARY Or doc.StatusID = STATUS.ADDED_TO_CATALOG) Then
                ' Library and catalog documents are limited to EDIT_SMAP_NOCHAR when a higher
                ' mode is asked for.
                em = EDIT_MODE.EDIT_SMAP_NOCHAR
            End If

            Dim d As EDIT_RESULT = Edit(doc.FilePath, em, 0, pt, Nothing, 1, False, CType(-1, UNIT), Nothing)
            ' Negative results (no change, failed) are passed on.
            If d <= -1 Then Return d

            ' 20120727 always parse for version 5 parts (every part type holds the SMAP bit, so a
            ' SMAP part is told by the type itself)
            If doc.StatusID = STATUS.ADDED_TO_LIBRARY Or pt = PART_TYPE.SMAP Then
                d = EDIT_RESULT.NEW_CAT
            End If

            Select Case d
                Case EDIT_RESULT.VAL_CHANGE
                    Try
                        doc.Synchronize()
                        Return EDIT_RESULT.VAL_CHANGE
                    Catch ex As Exception
                        Log(ex)
                        Return EDIT_RESULT.FAILED
                    End Try
                Case EDIT_RESULT.NEW_CAT
                    Try
                        m_lastCat = New Category
                        m_lastCat.CheckVersion = frm.chkCheckVersion.Checked

                        ' reload and clear all properties
                        If doc.ID_Cat > 0 Then
                            m_lastCat.DB_Load(doc.ID_Cat)
                            m_lastCat.DeleteDefaults()
                            m_lastCat.Defaults.Clear() 'the real catalog deletes all characteristics
                            DBCat.RemoveCatProps(doc.ID_Cat)
                        End If
                        'read smap
                        Dim bShowUnregistered As Boolean = False
                        If m_lastCat.ReadSmapInfo(doc.FilePath, bShowUnregistered, False, True, True) = True Then
                            ' if version increased by import, reset the local version number
                            If doc.GUIDVer.Version.CompareTo(m_lastCat(-2).GUIDVer.Version) < 0 Then DBDoc.SetDocVersion(doc.ID, New SmapVersion(0))
                            ' Carries the existing document ID over to entry -2 and notifies
                            ' the category, so Synchronize works with the existing document
                            ' ID.
                            If doc.ID > 0 Then m_lastCat(-2).ID = doc.ID : m_lastCat.OnDocIDChanged(-2)
                            m_lastCat.Synchronize()
                            Return EDIT_RESULT.NEW_CAT
                        Else
                            ' Cleared on failure, so LastEditedCategory never returns a
                            ' half-read category.
                            m_lastCat = Nothing
                            Return EDIT_RESULT.FAILED
                        End If
                    Catch ex As Exception
                        Log(ex)
                        Return EDIT_RESULT.FAILED
                    End Try
                Case EDIT_RESULT.NO_CHANGE, EDIT_RESULT.FAILED
                    Return EDIT_RESULT.NO_CHANGE
            End Select

        Catch ex As Exception
            Log(ex)
            Return EDIT_RESULT.FAILED
        End Try
    End Function

    ''' <summary>
    ''' Opens the Edit Dialog for the singleparts in $\Users\..\E3D_or_T3D_ELink.
    ''' </summary>
    ''' <param name="strPath">the temporary singlepart path</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddSinglePart(ByRef strPath As String, Optional pt As PART_TYPE = PART_TYPE.ANY, Optional ByVal csCount As Integer = 0) As Boolean
        Try
            ' 1. copy to temp
            Dim ft As String = FileServer.BuildPath(FileServer.GetTempDirectory(), FileServer.GetFileName(strPath))
            ' Editing a copy in the temp folder leaves the source untouched. On a rejected or
            ' failed edit, only the copy is deleted.
            FileServer.Copy(strPath, ft, True)  ' copy to temp
            FileServer.ClearReadOnly(ft)
            If Settings.ManagedPlatform Then FileServer.mfm.ClearUID(New UriPath(ft), True)
            Dim n As Integer
            ' n receives the length unit that is passed to Edit as the dialog's default unit.
            Cad.CadServer.CADMan.CheckSelectSetFile(Cad.CheckSelectSetMode.PARTEDITOR, n)
            ' 2. open Edit Dialog
            Select Case Edit(ft, , 0, pt, FileServer.GetFileName(strPath), csCount, True, CType(n, UNIT))
                Case EDIT_RESULT.NEW_CAT, EDIT_RESULT.VAL_CHANGE
                    ' move to Settings.GenFolder since Elink parts only get awareness at further download
                    Dim dir As String = FileServer.BuildPath(Settings.GenFolder, "Custom_parts")
                    FileServer.CreateDirIfNotExist(dir)
                    ' strPath is ByRef, so the caller gets the final location in Custom_parts.
                    strPath = FileServer.BuildPath(dir, FileServer.GetFileName(ft))
                    If Settings.ManagedPlatform Then strPath = FileServer.BuildPath(dir, FileServer.GetFileNameWithoutExtension(ft) & "_1." & FileServer.GetExtensionName(ft))
                    ' On the managed platform the name already ends in "_1", so the first pass
                    ' tries "_1" again. Example: with a.prt and a_1.prt present, the loop
                    ' tries a_1.prt and then a_2.prt, and the file is moved to a_2.prt.
                    Dim i As Integer = 1
                    While FileServer.FileExists(strPath)
                        strPath = FileServer.BuildPath(dir, FileServer.GetFileNameWithoutExtension(ft) & "_" & i.ToString & "." & FileServer.GetExtensionName(ft))
                        i += 1
                    End While
                    FileServer.Move(ft, strPath)
                    Return True
                Case Else
                    FileServer.DeleteFile(ft, True)
                    Return False
            End Select
        Catch ex As Exception
            Log(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the current EditMode.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EditMode As EDIT_MODE
        Get
            Return m_EditMode
        End Get
    End Property

    ''' <summary>
    ''' Returns the last edited Category (only set for EDIT_MODE.EDIT_SMAP).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LastEditedCategory As Category
        Get
            Return m_lastCat
        End Get
    End Property
#End Region ' METHODS
End Class
