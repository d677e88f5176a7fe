Imports System.IO
Imports AlleVia.Common

Namespace Base
    ''' <summary>
    ''' Path building, checks and file operations for the suite. Paths may be local, UNC or URLs;
    ''' on the file-system platform a managed (URL) path is its own local, data and CAD path.
    ''' </summary>
    Public NotInheritable Class FileServer
        ''' <summary>
        ''' Chooses the timestamp GetFileTime returns. GetFileTime treats every value other than
        ''' cTIME_CREATION and cTIME_ACCESS, cTIME_MODIFIED included, as the last write time.
        ''' </summary>
        Public Enum FILE_TIME
            cTIME_CREATION = 0
            cTIME_ACCESS = 1
            cTIME_MODIFIED = 2
        End Enum

        ''' <summary>
        ''' CheckOutState below returns NOT_MANAGED for every path, so callers here never see the
        ''' other three values.
        ''' </summary>
        Public Enum CHECK_OUT_STATE
            NOT_MANAGED = 0
            [IN] = 1
            OUT_MINE = 2
            OUT_OTHER = 3
        End Enum

        ''' <summary>Extension of the link part that stands for a non-CAD file.</summary>
        Public Const NCFExt As String = "par"
        Public Const LNKPrefix As String = "LNK_"
        Public Const DATPrefix As String = "DAT_"
        ''' <summary>
        ''' IsValidPath uses this limit when its nMaxLength is zero or negative.
        ''' </summary>
        Public Const MAX_PATH As Integer = 260
        ''' <summary>
        ''' IsValidPath rejects these characters and RepairName replaces them. The slash and
        ''' backslash are left out so that separators pass IsValidPath; RepairName turns them into
        ''' "_" with its own test.
        ''' </summary>
        Private Const INVALID_NAME_CHARS As String = "<>:""|?*"

        ''' <summary>File manager of the managed platform.</summary>
        Public Shared ReadOnly mfm As New ConnectWebFileMan

        ''' <summary>
        ''' The constructor is private so the class can't be instantiated, and every member is
        ''' Shared.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "paths"
        ''' <summary>Joins the names to the path with "\" ("/" for a URL).</summary>
        Public Shared Function BuildPath(ByVal path As String, ByVal ParamArray names As String()) As String
            ' Each name is appended in turn, so BuildPath("C:\a\", "\b", "c.txt") goes "C:\a\b"
            ' and then "C:\a\b\c.txt".
            For Each name As String In names
                ' An empty start takes the name as it is, without trimming its leading slashes, so
                ' BuildPath("", "\a") gives "\a".
                If String.IsNullOrEmpty(path) Then
                    path = name
                ElseIf Not String.IsNullOrEmpty(name) Then
                    path = TrimSlash(path) & If(IsURL(path), "/", "\") & name.TrimStart("\"c, "/"c)
                End If
            Next
            Return path
        End Function

        Public Shared Function TrimSlash(ByVal path As String) As String
            ' Nothing becomes an empty string. All trailing separators of either kind go, so "C:\"
            ' becomes "C:".
            If path Is Nothing Then Return String.Empty
            Return path.TrimEnd("\"c, "/"c)
        End Function

        Private Shared Function Native(ByVal path As String) As String
            ' Paths stay as they are where the platform separator is already "\", and URLs stay as
            ' they are because their "/" must not change. Elsewhere every "\" becomes the platform
            ' separator. Every file call in this class goes through this.
            If path Is Nothing OrElse IO.Path.DirectorySeparatorChar = "\"c OrElse IsURL(path) Then Return path
            Return path.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        Public Shared Function GetFileName(ByVal path As String) As String
            If String.IsNullOrEmpty(path) Then Return String.Empty
            ' LastIndexOfAny gives -1 when there is no separator, so Substring(0) returns the
            ' whole string. A trailing separator gives an empty name.
            Dim i As Integer = path.LastIndexOfAny({"\"c, "/"c})
            Return path.Substring(i + 1)
        End Function

        Public Shared Function GetFileNameWithoutExtension(ByVal path As String) As String
            Dim n As String = GetFileName(path)
            ' Only the last dot counts: "a.tar.gz" gives "a.tar", and ".cfg" gives an empty
            ' string.
            Dim i As Integer = n.LastIndexOf("."c)
            Return If(i < 0, n, n.Substring(0, i))
        End Function

        Public Shared Function GetExtensionName(ByVal path As String) As String
            Dim n As String = GetFileName(path)
            Dim i As Integer = n.LastIndexOf("."c)
            ' A name without a dot gives an empty extension, and "name." also gives an empty one.
            Return If(i < 0, String.Empty, n.Substring(i + 1))
        End Function

        Public Shared Function AddExtension(ByVal name As String, ByVal ext As String) As String
            If String.IsNullOrEmpty(ext) Then Return name
            ' A leading dot on ext is dropped, so ("part", ".par") and ("part", "par") both give
            ' "part.par". An empty ext returns name unchanged.
            Return name & "." & ext.TrimStart("."c)
        End Function

        Public Shared Function GetParentFolderName(ByVal path As String) As String
            If String.IsNullOrEmpty(path) Then Return String.Empty
            ' Trailing separators go first, so the parent of "C:\a\b\" is "C:\a". A root such as
            ' "C:\" trims to "C:", has no separator and gives an empty string.
            Dim p As String = TrimSlash(path)
            Dim i As Integer = p.LastIndexOfAny({"\"c, "/"c})
            Return If(i < 0, String.Empty, p.Substring(0, i))
        End Function

        ''' <summary>A category path ("Norms\DIN\912") as a relative folder path.</summary>
        Public Shared Function PathFromNorm(ByVal norm As String, ByVal bURL As Boolean) As String
            Dim sep As Char = If(bURL, "/"c, "\"c)
            ' Empty segments from doubled or edge separators are dropped and each segment is
            ' repaired. For example "\Norms//DIN\M6:20" gives "Norms\DIN\M6_20", or
            ' "Norms/DIN/M6_20" when bURL is set.
            Return String.Join(sep, norm.Split({"\"c, "/"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) RepairName(x)).ToArray)
        End Function

        ''' <summary>Replaces characters a file name can't hold by "_".</summary>
        Private Shared Function RepairName(ByVal name As String) As String
            Dim sb As New System.Text.StringBuilder(name)
            For i As Integer = 0 To sb.Length - 1
                ' Control characters and both slashes are replaced too, because the input is a
                ' single name and not a path.
                If INVALID_NAME_CHARS.IndexOf(sb(i)) >= 0 OrElse Char.IsControl(sb(i)) OrElse sb(i) = "/"c OrElse sb(i) = "\"c Then sb(i) = "_"c
            Next
            Return sb.ToString
        End Function

        Public Shared Function RepairPath(ByVal path As String) As String
            Dim root As String = String.Empty
            Dim rest As String = path
            ' The UNC prefix or drive part is set aside first, since repairing it would turn the
            ' drive colon into "_".
            If path.StartsWith("\\") Then
                root = "\\" : rest = path.Substring(2)
            ElseIf path.Length > 1 AndAlso path(1) = ":"c Then
                root = path.Substring(0, 2) : rest = path.Substring(2)
            End If
            ' Both kinds of slash split the rest and "\" joins it, so "C:\a?b/c" gives "C:\a_b\c".
            ' Empty segments are kept here, unlike in PathFromNorm.
            Return root & String.Join("\", rest.Split({"\"c, "/"c}).Select(Function(x) RepairName(x)).ToArray)
        End Function

        Public Shared Function GetTempDirectory() As String
            ' GetTempPath ends in a separator, which is dropped to match the other paths built
            ' here.
            Return TrimSlash(Path.GetTempPath())
        End Function

        ''' <summary>A path on a mapped drive in its UNC form; other paths as they are.</summary>
        Public Shared Function GetUNC(ByVal path As String) As String
            ' URLs, UNC paths and empty input are returned as they are; only drive-letter paths
            ' are examined.
            If String.IsNullOrEmpty(path) OrElse IsURL(path) OrElse path.StartsWith("\\") Then Return path
            If path.Length > 1 AndAlso path(1) = ":"c Then
                ' A drive that can't be queried is caught below, and the path is returned
                ' unchanged.
                Try
                    Dim drive As New DriveInfo(path.Substring(0, 2))
                    ' Only network drives are rewritten; local and removable drives fall through
                    ' and the path comes back as given.
                    If drive.DriveType = DriveType.Network Then
                        Return TrimSlash(drive.RootDirectory.FullName) & path.Substring(2)
                    End If
                Catch ex As Exception
                End Try
            End If
            Return path
        End Function

        Public Shared Function IsURL(ByVal path As String) As Boolean
            If String.IsNullOrEmpty(path) Then Return False
            ' Only http and https count, in any letter case. Other schemes, such as file:, are
            ' treated as plain paths.
            Return path.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse path.StartsWith("https://", StringComparison.OrdinalIgnoreCase)
        End Function

        Public Shared Function MakeURL(ByVal path As String) As String
            If String.IsNullOrEmpty(path) OrElse IsURL(path) Then Return path
            If path.StartsWith("\\") Then Return "http://" & path.Substring(2).Replace("\"c, "/"c)
            Return path
        End Function

        Public Shared Function GetFileSystem(ByVal path As String) As FILE_SYSTEM
            If IsURL(path) Then Return FILE_SYSTEM.URL
            Return FILE_SYSTEM.FILESYSTEM
        End Function

        ''' <summary>
        ''' Longest root folder a URL may have: half of the 256 characters a web store's address may
        ''' have, the other half being left to the folders and files the suite puts below it.
        ''' </summary>
        Public Shared Function URL_MAX_ROOT_LENGTH(ByVal platform As Settings.eTargetPlatform) As Integer
            ' The same length is returned for every platform value.
            Return 128
        End Function

        Public Shared Function IsValidPath(ByVal path As String) As Boolean
            ' Validates against MAX_PATH with no reserve in the database language, and the message
            ' is discarded.
            Return IsValidPath(path, Core.DbLanguage, Nothing, 0, 0)
        End Function

        ''' <summary>
        ''' A path is valid when it is not empty, not longer than nMaxLength (MAX_PATH when 0) less
        ''' nReserve characters kept for the names below it, and has no character a file name
        ''' can't hold. strError gets the message in lang.
        ''' </summary>
        Public Shared Function IsValidPath(ByVal path As String, ByVal lang As Language, ByRef strError As String, ByVal nMaxLength As Integer, ByVal nReserve As Integer) As Boolean
            strError = String.Empty
            Dim lrs As LRS = Singleton(Of LRS).Instance
            ' A zero or negative limit means MAX_PATH. With nReserve 60 the allowed length is 260
            ' - 60 = 200, so a 201-character path fails and the message names 200.
            If nMaxLength <= 0 Then nMaxLength = MAX_PATH
            ' The checks run in order (empty, then length, then characters) and only the first
            ' failure's message is returned.
            If String.IsNullOrWhiteSpace(path) Then
                strError = lrs("errPathEmpty", "The path is empty.", lang)
                Return False
            End If
            If path.Length > nMaxLength - nReserve Then
                strError = String.Format(lrs("errPathTooLong", "The path is longer than {0} characters.", lang), nMaxLength - nReserve)
                Return False
            End If
            Dim rest As String = path
            ' The UNC prefix and drive part are skipped so the drive's colon isn't reported; a ":"
            ' anywhere else fails.
            If path.StartsWith("\\") Then
                rest = path.Substring(2)
            ElseIf path.Length > 1 AndAlso path(1) = ":"c Then
                rest = path.Substring(2)
            End If
            For Each c As Char In rest
                ' Separators pass because INVALID_NAME_CHARS does not hold them.
                If INVALID_NAME_CHARS.IndexOf(c) >= 0 OrElse Char.IsControl(c) Then
                    strError = String.Format(lrs("errPathInvalidChar", "The path contains the character '{0}', which is not allowed.", lang), c)
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>As IsValidPath; a URL also needs a host and no spaces or backslashes.</summary>
        Public Shared Function IsValidURL(ByVal url As String, ByVal lang As Language, ByRef strError As String, ByVal nMaxLength As Integer, ByVal nReserve As Integer) As Boolean
            strError = String.Empty
            Dim u As Uri = Nothing
            ' The cheap tests run before parsing: a missing http(s) prefix, a space or a backslash
            ' fails at once. After that the text must parse as an absolute URI with a non-empty
            ' host.
            If Not IsURL(url) OrElse url.IndexOfAny({" "c, "\"c}) >= 0 OrElse Not Uri.TryCreate(url, UriKind.Absolute, u) OrElse String.IsNullOrEmpty(u.Host) Then
                strError = Singleton(Of LRS).Instance("errURLInvalid", "The address is not a valid URL.", lang)
                Return False
            End If
            Return IsValidPath(u.AbsolutePath, lang, strError, nMaxLength, nReserve)
        End Function
#End Region

#Region "managed platform"
        Public Shared Function GetLocalPath(ByVal path As String) As String
            Return Native(path)
        End Function

        Public Shared Function GetDataPath(ByVal path As String) As String
            Return Native(path)
        End Function

        Public Shared Function GetCADPath(ByVal path As String, ByVal bDownload As Boolean) As String
            ' With bDownload the path goes through DownloadForRead, which here also yields the
            ' native path, so both branches give the same result.
            If bDownload Then Return DownloadForRead(path)
            Return Native(path)
        End Function

        Public Shared Function GetDisplayPath(ByVal path As String) As String
            ' The path is returned without Native, so a display path keeps its "\" separators even
            ' where the platform uses another.
            Return path
        End Function

        Public Shared Function GetManagedPath(ByVal path As String, ByVal bCheck As Boolean) As String
            ' The path is returned untouched and bCheck is not read.
            Return path
        End Function

        Public Shared Function DownloadForRead(ByVal path As String) As String
            Return Native(path)
        End Function

        Public Shared Function DownloadForEdit(ByVal path As String) As String
            Return Native(path)
        End Function

        Public Shared Function UploadAfterEdit(ByVal path As String, ByVal bNew As Boolean, ByVal targetFolder As String) As Boolean
            ' Success here means only that a file exists at path; bNew and targetFolder are not
            ' read.
            Return FileExists(path)
        End Function

        Public Shared Sub SynchronizeManaged(ByVal path As String)
        End Sub

        Public Shared Function CheckExistingManaged(ByVal path As String) As Boolean
            Return FileExists(path)
        End Function

        ''' <summary>
        ''' Nothing happens here, and CheckOutState keeps returning NOT_MANAGED afterwards.
        ''' </summary>
        Public Shared Sub CheckOut(ByVal path As String)
        End Sub

        Public Shared Function CheckOutState(ByVal path As String) As CHECK_OUT_STATE
            Return CHECK_OUT_STATE.NOT_MANAGED
        End Function
#End Region

#Region "files"
        Public Shared Function FileExists(ByVal path As String) As Boolean
            ' Empty or Nothing answers False without touching the disk. File.Exists also answers
            ' False for a folder.
            If String.IsNullOrEmpty(path) Then Return False
            Return File.Exists(Native(path))
        End Function

        Public Shared Function DirectoryExists(ByVal path As String) As Boolean
            If String.IsNullOrEmpty(path) Then Return False
            Return Directory.Exists(Native(path))
        End Function

        Public Shared Sub CreateDir(ByVal path As String)
            ' CreateDirectory makes every missing parent and does nothing for a folder that
            ' already exists.
            Directory.CreateDirectory(Native(path))
        End Sub

        Public Shared Sub CreateDirIfNotExist(ByVal path As String)
            If Not DirectoryExists(path) Then CreateDir(path)
        End Sub

        Public Shared Function GetFiles(ByVal folder As String, ByVal pattern As String, Optional ByVal bSubFolders As Boolean = False) As String()
            ' A missing folder gives an empty array instead of DirectoryNotFoundException, and the
            ' returned paths are in native form.
            If Not DirectoryExists(folder) Then Return New String() {}
            Return Directory.GetFiles(Native(folder), pattern, If(bSubFolders, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
        End Function

        Public Shared Sub Copy(ByVal source As String, ByVal target As String, Optional ByVal bOverwrite As Boolean = False)
            ' The target's folder is created first. Without bOverwrite, an existing target makes
            ' File.Copy throw.
            CreateDirIfNotExist(GetParentFolderName(target))
            File.Copy(Native(source), Native(target), bOverwrite)
        End Sub

        Public Shared Sub Move(ByVal source As String, ByVal target As String)
            CreateDirIfNotExist(GetParentFolderName(target))
            ' File.Move fails on an existing target, so the target is deleted first, read-only or
            ' not, and the move then replaces it.
            If FileExists(target) Then DeleteFile(target, True)
            File.Move(Native(source), Native(target))
        End Sub

        ''' <summary>Deletes the file; bForce deletes a read-only file as well.</summary>
        Public Shared Sub DeleteFile(ByVal path As String, Optional ByVal bForce As Boolean = False)
            ' A missing file is not an error.
            If Not FileExists(path) Then Return
            ' File.Delete refuses a read-only file, so bForce clears the flag first.
            If bForce Then ClearReadOnly(path)
            File.Delete(Native(path))
        End Sub

        Public Shared Function IsReadOnly(ByVal path As String) As Boolean
            ' Returns False for a missing file, so ClearReadOnly and IsLocked skip such paths.
            Return FileExists(path) AndAlso (File.GetAttributes(Native(path)) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly
        End Function

        Public Shared Sub ClearReadOnly(ByVal path As String)
            ' Only the read-only bit is masked out; all other attributes stay.
            If IsReadOnly(path) Then File.SetAttributes(Native(path), File.GetAttributes(Native(path)) And Not FileAttributes.ReadOnly)
        End Sub

        Public Shared Sub SetReadOnly(ByVal path As String)
            If FileExists(path) Then File.SetAttributes(Native(path), File.GetAttributes(Native(path)) Or FileAttributes.ReadOnly)
        End Sub

        ''' <summary>True when another process holds the file so that it can't be opened for writing.</summary>
        Public Shared Function IsLocked(ByVal path As String) As Boolean
            ' A read-only file returns False before the test, because opening it for writing would
            ' fail with UnauthorizedAccessException and be counted as a lock.
            If Not FileExists(path) OrElse IsReadOnly(path) Then Return False
            Try
                ' FileShare.None makes the open fail while any other handle is open, and the
                ' stream is closed again at once.
                Using fs As New FileStream(Native(path), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                End Using
                Return False
            Catch ex As IOException
                ' Any IOException from the open is taken as a lock.
                Return True
            Catch ex As UnauthorizedAccessException
                Return True
            End Try
        End Function

        Public Shared Function GetFileTime(ByVal path As String, ByVal ft As FILE_TIME) As Date
            Select Case ft
                Case FILE_TIME.cTIME_CREATION
                    ' Times come back in local time. For a missing file the File methods return a
                    ' placeholder time rather than throwing.
                    Return File.GetCreationTime(Native(path))
                Case FILE_TIME.cTIME_ACCESS
                    Return File.GetLastAccessTime(Native(path))
                Case Else
                    Return File.GetLastWriteTime(Native(path))
            End Select
        End Function

        Public Shared Sub ReadXML(ByVal ds As DataSet, ByVal path As String, ByVal mode As XmlReadMode)
            ' The read goes through DownloadForRead, so the source path is resolved the same way
            ' as every other read.
            ds.ReadXml(DownloadForRead(path), mode)
        End Sub

        Public Shared Sub WriteXML(ByVal ds As DataSet, ByVal path As String, ByVal mode As XmlWriteMode)
            CreateDirIfNotExist(GetParentFolderName(path))
            ' The parent folder is created before writing, as in Copy and WriteBitmap.
            ds.WriteXml(Native(path), mode)
        End Sub

        ''' <summary>Reads the image without keeping the file open; Nothing when there is none.</summary>
        Public Shared Function ReadBitmap(ByVal path As String) As Bitmap
            If Not FileExists(path) Then Return Nothing
            ' Disposing the loaded image closes the file, while the Bitmap copy made inside the
            ' Using block outlives it.
            Using img As Image = Image.FromFile(Native(path))
                Return New Bitmap(img)
            End Using
        End Function

        Public Shared Sub WriteBitmap(ByVal bmp As Image, ByVal path As String, ByVal format As Imaging.ImageFormat)
            CreateDirIfNotExist(GetParentFolderName(path))
            bmp.Save(Native(path), format)
        End Sub

        ''' <summary>Lets the user pick a folder; returns False when cancelled.</summary>
        Public Shared Function Browse(ByVal owner As IWin32Window, ByRef folder As String, ByVal caption As String) As Boolean
            Using dlg As New FolderBrowserDialog
                dlg.Description = caption
                ' A missing start folder leaves the dialog's own default selection.
                If DirectoryExists(folder) Then dlg.SelectedPath = folder
                ' On cancel, folder keeps the value it came in with.
                If dlg.ShowDialog(owner) <> DialogResult.OK Then Return False
                folder = dlg.SelectedPath
                Return True
            End Using
        End Function
#End Region
    End Class
End Namespace
