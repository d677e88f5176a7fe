' Installs catalog categories from one or more source database files into the current database.
' Update checks the CAD version and the license, attaches each source file to the local SQL
' instance, builds a SmartInstallerDB, and gives each category an installation type based on the
' requested mode. SetDocumentsAction4WholeCategory then turns that type into Add or Remove flags
' on each document. Instalation runs FillAllDocuments, which resets the oDB add, remove and update
' collections and fills them from those flags, and then DocsExecution, which registers the add
' groups and deletes the removed documents. DocsExecution depends on the collections
' FillAllDocuments has just built, so the two must run in that order.
Imports System.Data.SqlTypes
Imports System.Data.SqlClient

Imports AlleVia.Common
Imports SMAP6.Base.DB
Imports SMAP6.Base
Imports SMAP6.Document

Imports SMAP6.Utilities

Public Class Updater
    ''' <summary>
    ''' Paths of the source database files. CheckDDBContent attaches each one, and DocsExecution
    ''' uses each file's parent folder to resolve bare multipar file names.
    ''' </summary>
    Private srcDDBList As List(Of String)
    ''' <summary>
    ''' When Nothing, Update sets it to "xse220_" plus Settings.DBName. FillAllDocuments compares
    ''' it, ignoring case, with that same default to decide whether installed documents are
    ''' reinstalled.
    ''' </summary>
    Private srcDbName As String
    ''' <summary>
    ''' When not Nothing, the progress form is created with logging turned on and writes to this
    ''' file.
    ''' </summary>
    Private logFile As String

    Public Sub New(ByVal srcDDBList As List(Of String), Optional ByVal srcDbName As String = Nothing, Optional ByVal logFile As String = Nothing)
        Me.srcDDBList = srcDDBList
        Me.srcDbName = srcDbName
        Me.logFile = logFile
    End Sub

    ''' <summary>
    ''' Only categories that are delivered, installed and flagged ForUpdate end up with type Update;
    ''' all other categories get NoChange.
    ''' </summary>
    Public Function UpdateNew() As Boolean
        Console.WriteLine("Running UpdateNew ..." & Environment.NewLine)
        Return Update(SmartInstallerDB.CatToInstal.UpdateNew)
    End Function

    ''' <summary>
    ''' Every category that is both delivered and installed is set to Update, whether or not it is
    ''' flagged ForUpdate.
    ''' </summary>
    Public Function UpdateAll() As Boolean
        Console.WriteLine("Running UpdateAll ..." & Environment.NewLine)
        Return Update(SmartInstallerDB.CatToInstal.Update)
    End Function

    ''' <summary>
    ''' Every delivered category is set to UpdateAdd, so categories that are not yet installed are
    ''' added as well.
    ''' </summary>
    Public Function AddAndUpdateAll() As Boolean
        Console.WriteLine("Running AddAndUpdateAll ..." & Environment.NewLine)
        Return Update(SmartInstallerDB.CatToInstal.UpdateAdd)
    End Function


    ''' <summary>
    ''' Returns False when the license or start check fails, and also when CheckCADVersion fails,
    ''' because Exit Function returns the default False. Once installation has been attempted it
    ''' returns True whatever Instalation reported.
    ''' </summary>
    Public Function Update(ByVal type As SmartInstallerDB.CatToInstal) As Boolean

        If Not Utilities.AppStarter.CheckCADVersion(True) Then Exit Function
        Dim lic = New Base.Licensing.LicenseClient
        Try
            ' The license is accepted if GetLicense succeeds for STANDARD or PROFESSIONAL, or if
            ' CatLicInfo returns a non-empty array. Any exception thrown while licensing counts as
            ' a refusal.
            If Not lic.GetLicense(New Base.Licensing.LIC_PRODUCTS() {Base.Licensing.LIC_PRODUCTS.STANDARD,
                                  Base.Licensing.LIC_PRODUCTS.PROFESSIONAL}, True) AndAlso
                   lic.CatLicInfo(True).Length = 0 Then Return False
        Catch ex As Exception
            Return False
        End Try
        If Not Utilities.AppStarter.StartCheck(lic, True, True, "DB Admin") Then
            Return False
        End If

        If srcDbName Is Nothing Then
            srcDbName = "xse220_" & Settings.DBName
        End If

        ' Its result is ignored. It runs before SmartInstallerDB is constructed, so each source
        ' file is already attached under its normalized name when the database object is built.
        CheckDDBContent()

        Dim oDB = New SmartInstallerDB(srcDDBList, Settings.DBServer, srcDbName, Settings.DBServerUser, Settings.DBServerPwd)
        For Each Category In oDB.Categories
            Dim oCat As DictionaryEntry = Category
            Dim cat As SmartInstallerDB.Category = oCat.Value
            If cat IsNot Nothing Then
                ' Every non-null category is reset to SetByUser, with CancelGenerated off and type
                ' Update, before the requested mode narrows it down.
                cat.SetByUser = True
                cat.CancelGenerated = False
                cat.InstallationType = SmartInstallerDB.CatToInstal.Update
                ' Example for UpdateAdd: a delivered category keeps UpdateAdd even if it is not
                ' installed, and an undelivered one becomes NoChange.
                Select Case type
                    Case SmartInstallerDB.CatToInstal.NoChange
                        cat.CancelGenerated = False
                        cat.InstallationType = type
                    Case SmartInstallerDB.CatToInstal.NoChangeForGenerated
                        cat.CancelGenerated = True
                        ' The Old fields keep the previous choice. Under CancelGenerated,
                        ' SetDocumentsAction4WholeCategory applies that saved choice to documents
                        ' that are not generated.
                        If cat.InstallationType <> SmartInstallerDB.CatToInstal.NoChangeForGenerated Then
                            cat.OldSetByUser = cat.SetByUser
                            cat.OldInstallationType = cat.InstallationType
                        End If
                        cat.InstallationType = type
                    Case SmartInstallerDB.CatToInstal.Update
                        If cat.Delivered And cat.Installed Then
                            cat.InstallationType = type
                        Else
                            cat.InstallationType = SmartInstallerDB.CatToInstal.NoChange
                        End If
                    Case SmartInstallerDB.CatToInstal.UpdateNew
                        If (cat.Delivered And cat.Installed And cat.ForUpdate) Then
                            cat.InstallationType = SmartInstallerDB.CatToInstal.Update
                        Else
                            cat.InstallationType = SmartInstallerDB.CatToInstal.NoChange
                        End If
                    Case SmartInstallerDB.CatToInstal.UpdateAdd
                        If cat.Delivered Then
                            cat.InstallationType = type
                        Else
                            cat.InstallationType = SmartInstallerDB.CatToInstal.NoChange
                        End If
                    Case SmartInstallerDB.CatToInstal.Remove
                        If cat.Installed Then
                            cat.InstallationType = type
                        Else
                            cat.InstallationType = SmartInstallerDB.CatToInstal.NoChange
                        End If
                End Select
            End If

            ' With Changed set, this recomputes the document flags only for categories whose
            ' documents are already loaded. Categories loaded later get their flags in
            ' FillAllDocuments.
            FillDocs(cat, False, False, True)
        Next

        Instalation(oDB)

        ' This runs once after installation, whatever result Instalation returned.
        DBCat.RemoveEmptyCats()

        Return True
    End Function


    ''' <summary>
    ''' Returns True only if both steps succeed. FillAllDocuments always returns True, so in
    ''' practice the result comes from DocsExecution.
    ''' </summary>
    Private Function Instalation(ByVal oDB As SmartInstallerDB) As Boolean
        If FillAllDocuments(oDB) Then
            If DocsExecution(oDB) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Private Function FillAllDocuments(ByVal oDB As SmartInstallerDB) As Boolean
        ' New collections are created on every call, so entries left over from an earlier run are
        ' never carried forward.
        oDB.AddDocuments = New Collection
        oDB.RemoveDocuments = New Collection
        oDB.UpdateDocuments = New Collection
        Dim prepareMsg As String = Singleton(Of LRS).Instance("siCatPrepare", "#<siCatPrepare>")

        Dim bReloadIfInstalled As Boolean = False
        Dim s As String = "xse220_" & Settings.DBName
        ' Example: srcDbName "XSE220_Main" with DBName "main" matches the default, so reloading
        ' stays off. Any other source name turns it on.
        If srcDbName.ToLower <> s.ToLower Then
            bReloadIfInstalled = True
        End If
        Dim i As Integer = 0
        For Each Category In oDB.Categories
            Dim oCat As DictionaryEntry = Category
            Dim cat As SmartInstallerDB.Category = oCat.Value

            Dim bIsLoaded As Boolean = False

            ' The vbCr moves back to the start of the line, so the "3 from 10" counter keeps
            ' overwriting itself on one console line.
            System.Console.Write(vbCr & (i + 1).ToString & " from " & oDB.Categories.Count.ToString)
            i += 1

            ' Documents are loaded only if they are not loaded yet and the category either has a
            ' type other than NoChange, has an invalid part, or is installed while reloading is
            ' on. In this expression And binds tighter than Or.
            If cat.Documents Is Nothing And (Not (cat.InstallationType = SmartInstallerDB.CatToInstal.NoChange) Or cat.HasInvalidPart Or bReloadIfInstalled And cat.Installed) Then
                ' A NoChangeForGenerated category whose saved type was NoChange is loaded only
                ' when it is installed with reloading on, or when it has an invalid part.
                If Not (cat.InstallationType = SmartInstallerDB.CatToInstal.NoChangeForGenerated) Or Not (cat.OldInstallationType = SmartInstallerDB.CatToInstal.NoChange) Then
                    cat.LoadDocs(False)
                    bIsLoaded = True
                ElseIf bReloadIfInstalled And cat.Installed OrElse cat.HasInvalidPart Then
                    cat.LoadDocs(False)
                    bIsLoaded = True
                End If
            End If

            If Not cat.Documents Is Nothing Then
                ' These documents were just loaded, so their flags were not computed by FillDocs
                ' in Update and must be computed here.
                If bIsLoaded Then SetDocumentsAction4WholeCategory(cat)

                For Each Doc In cat.Documents
                    Dim oDoc As DictionaryEntry = Doc
                    Dim document As SmartInstallerDB.Document = oDoc.Value
                    ' Add is checked before Remove. A document with neither flag is reinstalled
                    ' under its installed multipar only when the source is not the default
                    ' database.
                    If document.Add Then
                        Add2AddDocs(oDB, document)
                    ElseIf document.Remove Then
                        oDB.RemoveDocuments.Add(document, document.GUID)
                    ElseIf bReloadIfInstalled Then
                        If document.Installed Then
                            Add2AddDocsOld(oDB, document)
                        End If
                    End If
                Next
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Groups the GUIDs of documents to add under one Multipar per Multiparname. The Multipar is
    ''' stored in AddDocuments with its name as the key, so each name gets a single entry.
    ''' </summary>
    Private Sub Add2AddDocs(ByVal oDB As SmartInstallerDB, ByVal Document As SmartInstallerDB.Document)
        If oDB.AddDocuments.Contains(Document.Multiparname) Then
            For Each multi As Utilities.SMARTINSTALLER.Multipar In oDB.AddDocuments
                If multi.Name = Document.Multiparname Then
                    ' Adding a GUID that is already in the group throws. The exception is
                    ' swallowed, so each GUID is kept only once per group.
                    Try
                        multi.GUIDs.Add(Document.GUID, Document.GUID)
                    Catch ex As Exception

                    End Try
                    Exit For
                End If
            Next
        Else
            Dim multi As New Utilities.SMARTINSTALLER.Multipar
            multi.Name = Document.Multiparname
            multi.GUIDs.Add(Document.GUID, Document.GUID)
            oDB.AddDocuments.Add(multi, multi.Name)
        End If
    End Sub

    ''' <summary>
    ''' Same grouping as Add2AddDocs, but keyed by InstalledMultipar. It is used to reinstall
    ''' documents that are already installed when the source is not the default one.
    ''' </summary>
    Private Sub Add2AddDocsOld(ByVal oDB As SmartInstallerDB, ByVal Document As SmartInstallerDB.Document)
        If oDB.AddDocuments.Contains(Document.InstalledMultipar) Then
            For Each multi As Utilities.SMARTINSTALLER.Multipar In oDB.AddDocuments
                If multi.Name = Document.InstalledMultipar Then
                    Try
                        multi.GUIDs.Add(Document.GUID, Document.GUID)
                    Catch ex As Exception

                    End Try
                    Exit For
                End If
            Next
        Else
            Dim multi As New Utilities.SMARTINSTALLER.Multipar
            multi.Name = Document.InstalledMultipar
            multi.GUIDs.Add(Document.GUID, Document.GUID)
            oDB.AddDocuments.Add(multi, multi.Name)
        End If
    End Sub


    ''' <summary>
    ''' Handles each source file in turn. It resolves and registers the add groups, then runs the
    ''' removals. It returns False, and skips the remaining sources, as soon as a source file's
    ''' parent folder does not exist.
    ''' </summary>
    Private Function DocsExecution(ByVal oDB As SmartInstallerDB) As Boolean
        ' install docs from dictionary
        DB.Executive.MSSQL.Init()

        For l As Integer = 0 To srcDDBList.Count - 1
            If oDB.AddDocuments.Count > 0 Then
                Dim multiList As Collection = New Collection
                Dim stdFolderName As String = ""
                stdFolderName = FileServer.GetParentFolderName(srcDDBList(l))
                If Not FileServer.DirectoryExists(stdFolderName) Then Return False
                For Each multi As Utilities.SMARTINSTALLER.Multipar In oDB.AddDocuments
                    Dim multiName As String = ""
                    ' A name that contains a folder is kept as it is. A bare name is joined to the
                    ' source folder, for example "a.mpr" in folder "C:\Std" becomes
                    ' "C:\Std\a.mpr". Because Name is overwritten in place, later source files see
                    ' the already joined name.
                    If FileServer.GetFileName(multi.Name) <> multi.Name Then
                        multiName = multi.Name
                    Else
                        multiName = FileServer.BuildPath(stdFolderName, multi.Name)
                    End If
                    multi.Name = multiName
                    ' Groups whose file does not exist are left out without any message.
                    If FileServer.FileExists(multiName) Then
                        multiList.Add(multi)
                    End If
                Next
                DBCache.UseDB = False
                DBCache.UseDB = True
                Dim _log As Boolean = If(logFile IsNot Nothing, True, False)
                Dim frmProgress = New frmProgress(Singleton(Of LRS).Instance("DBA.SI.InstallProcess", "#<DBA.SI.InstallProcess>"), _log, logFile)
                If multiList.Count > 0 Then
                    frmProgress.Register_SMART(multiList, True, srcDDBList(l))
                    ' A failed registration is reported in a warning message box, and processing
                    ' then goes on with the removals and the next source.
                    If Not frmProgress.SmartInstallerResultOK Then
                        System.Windows.Forms.MessageBox.Show(Singleton(Of LRS).Instance("siOneofFilesNotinSTDfolder", "#<siOneofFilesNotinSTDfolder>"), Base.LogMan.strApp, System.Windows.Forms.MessageBoxButtons.OK, _
                                                 System.Windows.Forms.MessageBoxIcon.Exclamation)
                    End If
                End If
                ' Lets the UI process pending messages between source files.
                Application.DoEvents()
            End If
            '------------ Remove docs -------------------------
            For Each Document As SmartInstallerDB.Document In oDB.RemoveDocuments
                Dim doc As New DBDocument
                Dim id As Integer = -1
                ' The document is looked up by GUID together with the installed version. Only an
                ' id greater than 0 counts as found, and a failed delete is ignored so the
                ' remaining documents are still processed.
                id = DBDoc.Get_DocID_By_GUIDVer(Document.GUID, Document.VersionInstalled)
                If id > 0 Then
                    DBDoc.GetDoc(id, doc, Core.DocAll)
                    Try
                        doc.DB_Delete()
                    Catch ex As Exception

                    End Try
                End If
            Next
        Next


        Return True
    End Function

    ''' <summary>
    ''' For each source file it connects to master on the local instance. If a database with the
    ''' normalized name exists but its ROWS file is a different path, or the path cannot be read,
    ''' that database is taken offline and detached. The file is then attached through
    ''' AttachDbFilename. Any exception ends the loop and the function returns False.
    ''' </summary>
    Private Function CheckDDBContent() As Boolean
        Dim bOK = True

        Dim dbInstName As String = DB.Executive.Access.GetLocalDbConnVersion

        Try
            For i As Integer = 0 To srcDDBList.Count - 1
                Dim dbName As String = DB.Executive.LocalDbSupport.GetNormalizedNameFromPath(srcDDBList(i))
                ' Brackets the name as an identifier and doubles any "]" inside it, so "a]b"
                ' becomes "[a]]b]" and still reads as one name.
                Dim quotedDbName As String = "[" & dbName.Replace("]", "]]") & "]"

                Using sqlConn = New System.Data.SqlClient.SqlConnection("Data Source=" & dbInstName & ";Initial Catalog=master;Integrated Security=True")
                    Base.DB.Executive.LocalDbSupport.TryConnWithSqlLocalDB(sqlConn, False)
                    Using sqlCmd = New System.Data.SqlClient.SqlCommand
                        sqlCmd.Connection = sqlConn
                        sqlCmd.CommandText = "SELECT COUNT(*) FROM sys.databases WHERE name= @dbName"
                        sqlCmd.Parameters.AddWithValue("@dbName", dbName)
                        Dim dbExists = sqlCmd.ExecuteScalar
                        If Not dbExists Is Nothing AndAlso CType(dbExists, Integer) > 0 Then
                            sqlCmd.CommandText = (String.Format("select physical_name from {0}.sys.database_files where UPPER(type_desc) = 'ROWS'", quotedDbName))
                            Dim phName As Object = Nothing
                            Try
                                phName = sqlCmd.ExecuteScalar
                            Catch ex As Exception
                                phName = Nothing
                            End Try
                            ' The stored path and the source path are compared ordinally, ignoring
                            ' case.
                            If phName Is Nothing OrElse (Not phName Is Nothing AndAlso Not phName.ToString.Equals(srcDDBList(i), StringComparison.OrdinalIgnoreCase)) Then
                                Try
                                    ' ROLLBACK IMMEDIATE disconnects open sessions so the detach
                                    ' can go ahead. Errors from this step are ignored, and the
                                    ' attach is still attempted.
                                    sqlCmd.CommandText = (String.Format("ALTER DATABASE {0} SET OFFLINE WITH ROLLBACK IMMEDIATE;exec sp_detach_db @dbname = @dbName", quotedDbName))
                                    sqlCmd.ExecuteNonQuery()
                                Catch ex As Exception

                                End Try
                            End If

                        End If
                    End Using
                End Using

                If bOK Then
                    Dim sqlConnString As String

                    ' The attach connection names the catalog after the normalized name, so a
                    ' later check on the same file finds it under that name.
                    sqlConnString = String.Format("Data Source=" & dbInstName & ";AttachDbFilename={0};Initial Catalog={1};Integrated Security=True", srcDDBList(i), dbName)

                    Using sqlConn = New System.Data.SqlClient.SqlConnection(sqlConnString)
                        Base.DB.Executive.LocalDbSupport.TryConnWithSqlLocalDB(sqlConn, False)
                    End Using
                End If
            Next
        Catch ex As Exception
            bOK = False
        End Try

        Return bOK
    End Function

    ''' <summary>
    ''' Recomputes the flags only when documents are loaded and Changed is True. It never assigns a
    ''' return value, so it returns False.
    ''' </summary>
    Private Function FillDocs(ByVal Category As SmartInstallerDB.Category, ByVal Load As Boolean, ByVal Show As Boolean, ByVal Changed As Boolean) As Boolean
        Dim recalculating As Boolean = False
        If Not Category.Documents Is Nothing Then
            ' если надо - просчитываем
            If (Changed) Or recalculating Then
                SetDocumentsAction4WholeCategory(Category)
            End If
        End If
    End Function

    ''' <summary>
    ''' Invalid documents are always marked for removal. With CancelGenerated, generated documents
    ''' get both flags cleared, while other documents follow OldInstallationType and keep their
    ''' current flags when its condition fails. Without CancelGenerated, both flags are cleared
    ''' first and then set from InstallationType.
    ''' </summary>
    Private Sub SetDocumentsAction4WholeCategory(ByRef Category As SmartInstallerDB.Category)
        For Each Doc As Object In Category.Documents
            Dim oDoc As DictionaryEntry = Doc
            Dim document As SmartInstallerDB.Document = oDoc.Value
            If document.Invalid Then
                document.Remove = True
                document.Add = False
            Else
                If Category.CancelGenerated Then
                    If document.Generated Then
                        document.Remove = False
                        document.Add = False
                        Continue For
                    End If
                    Select Case Category.OldInstallationType
                        Case SmartInstallerDB.CatToInstal.UpdateAdd
                            If Not document.Delivered Then Continue For
                            'document exists for add
                            document.Add = True
                            document.Remove = False
                        Case SmartInstallerDB.CatToInstal.Update
                            Dim blnThereAreNewerVersions As Boolean = False
                            Try
                                For Each change As SmartInstallerDB.Change In document.Changes
                                    ' Example: installed version 3 with changes 2 and 4 counts as
                                    ' newer, because 4 > 3. An exception while reading the changes
                                    ' leaves the value False.
                                    If change.Version.ToInteger > document.VersionInstalled Then
                                        blnThereAreNewerVersions = True
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception

                            End Try

                            ' With OldSetByUser, an installed and delivered document is re-added
                            ' even if it has no newer change.
                            If document.Installed And document.Delivered And ((blnThereAreNewerVersions And Category.ForUpdate) Or (Category.OldSetByUser)) Then
                                'document exists for update
                                document.Add = True
                                document.Remove = False
                            Else
                                Continue For
                            End If
                        Case SmartInstallerDB.CatToInstal.Remove
                            If Not document.Installed Then Continue For
                            'document exists for remove
                            document.Remove = True
                            document.Add = False
                        Case Else
                            Continue For
                    End Select
                    Continue For
                End If

                ' Clearing the flags first means a document that meets no condition below ends up
                ' neither added nor removed.
                document.Add = False
                document.Remove = False

                Select Case Category.InstallationType
                    Case SmartInstallerDB.CatToInstal.UpdateAdd

                        If Not document.Delivered Then
                            ' if document not exists in base - do nothing
                            Continue For
                        Else
                            'document exists for add
                            document.Add = True
                            document.Remove = False
                        End If
                    Case SmartInstallerDB.CatToInstal.Update
                        Dim blnThereAreNewerVersions As Boolean = False
                        Try
                            For Each change As SmartInstallerDB.Change In document.Changes
                                If change.Version.ToInteger > document.VersionInstalled Then
                                    blnThereAreNewerVersions = True
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception

                        End Try


                        ' Here SetByUser plays the role that OldSetByUser plays above, so a
                        ' category chosen by the user updates every document that is both
                        ' installed and delivered.
                        If document.Installed And document.Delivered And ((blnThereAreNewerVersions And Category.ForUpdate) Or (Category.SetByUser)) Then
                            'document exists for update
                            document.Add = True
                            document.Remove = False
                        Else
                            Continue For
                        End If
                    Case SmartInstallerDB.CatToInstal.Remove
                        If document.Installed Then
                            'installed -> add to remove
                            document.Remove = True
                            document.Add = False
                        End If
                    ' Every other type, NoChange included, leaves both flags False.
                    Case Else

                        Continue For
                End Select
            End If
        Next
    End Sub
End Class
