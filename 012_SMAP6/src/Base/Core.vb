Imports AlleVia.Common
Imports AlleVia.Common.Streams

Namespace Base
    ''' <summary>Start-up and helpers that every part of the suite shares.</summary>
    Public Module Core
        ''' <summary>Registry key of the CAD system (below HKLM).</summary>
        Public Const SE_KEY As String = "SOFTWARE\Unigraphics Solutions\Solid Edge"
        ''' <summary>Default name of the SMAP folder below a drive root.</summary>
        Public Const ROOT_FOLDER As String = "SMAP6"
        ''' <summary>Part type (custom property value) of a frame-design profile.</summary>
        Public Const PARTTYPE_FRAME_PROFILE As Integer = 9
        Public ReadOnly DefaultInchUnit As UNIT = UNIT.INCH_UNIT

        Private m_Initialized As Boolean = False

        ''' <summary>
        ''' Runs once per process before any other call: names the application for messages and
        ''' logs and routes unhandled errors into the error log.
        ''' </summary>
        Public Sub CommonInit()
            If m_Initialized Then Return
            m_Initialized = True
            Dim entry As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly
            If String.IsNullOrEmpty(LogMan.strApp) AndAlso entry IsNot Nothing Then LogMan.strApp = entry.GetName.Name
            AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(s, e) ErrorLog.DefaultLog(e.ExceptionObject.ToString, ErrorLog.LogType.Error)
        End Sub

        ''' <summary>
        ''' Brings the window of another running instance with this caption to the front; returns
        ''' its handle, or 0 when there is none.
        ''' </summary>
        Public Function ActivateWindow(ByVal caption As String) As Integer
            Dim me_ As Process = Process.GetCurrentProcess
            For Each p As Process In Process.GetProcessesByName(me_.ProcessName)
                If p.Id <> me_.Id AndAlso p.MainWindowHandle <> IntPtr.Zero AndAlso p.MainWindowTitle = caption Then
                    Try
                        AppActivate(p.Id)
                    Catch ex As Exception
                    End Try
                    Return p.MainWindowHandle.ToInt32
                End If
            Next
            Return 0
        End Function

        ''' <summary>Lets the user choose a folder; returns String.Empty when cancelled.</summary>
        Public Function BrowseDir(ByVal hwndOwner As IntPtr, ByVal caption As String, ByVal initialDir As String, ByVal bNewFolderButton As Boolean) As String
            Using dlg As New FolderBrowserDialog
                dlg.Description = caption
                dlg.ShowNewFolderButton = bNewFolderButton
                If FileServer.DirectoryExists(initialDir) Then dlg.SelectedPath = FileServer.GetLocalPath(initialDir)
                Dim owner As IWin32Window = If(hwndOwner = IntPtr.Zero, Nothing, Control.FromHandle(hwndOwner))
                If dlg.ShowDialog(owner) <> DialogResult.OK Then Return String.Empty
                Return dlg.SelectedPath
            End Using
        End Function

        ''' <summary>The language texts and database values are shown in.</summary>
        Public Property DbLanguage As Language
            Get
                Dim l As Language = Singleton(Of LRS).Instance.Language
                If l = Language.Empty Then Return Settings.DefaultLanguage
                Return l
            End Get
            Set(value As Language)
                Singleton(Of LRS).Instance.Language = value
            End Set
        End Property

        Public Function LangToString(ByVal lang As Language) As String
            Return Singleton(Of LRS).Instance("lng" & LRS.LangToSymbol(lang), lang.ToString)
        End Function

        ''' <summary>Every document attribute, for reading whole documents.</summary>
        Public ReadOnly Property DocAll As DOCATTRIB()
            Get
                Return CType([Enum].GetValues(GetType(DOCATTRIB)), DOCATTRIB()).Distinct.ToArray
            End Get
        End Property

        ''' <summary>
        ''' Standard property ids: the file properties (FILE_ID) come first, the CAD properties
        ''' follow at PropCadStart + CAD_ID, the virtual ones at PropVirtualStart + VIRTUAL_ID.
        ''' </summary>
        Public Function PropCadStart() As Integer
            Return FILE_ID.MAX - 1
        End Function

        Public Function PropVirtualStart() As Integer
            Return PropCadStart() + [Enum].GetValues(GetType(CAD_ID)).Cast(Of Integer).Max
        End Function

        Public Function GetCADID(ByVal id_prop As Integer) As CAD_ID
            Return CType(id_prop - PropCadStart(), CAD_ID)
        End Function

        Public Function GetFilenameID() As Integer
            Return PropVirtualStart() + VIRTUAL_ID.filename
        End Function

        ''' <summary>Last part of a category path: "Screws\DIN\912" gives "912".</summary>
        Public Function GetLastCat(ByVal branch As String) As String
            Dim p As String = FileServer.TrimSlash(branch)
            Return p.Substring(p.LastIndexOfAny({"\"c, "/"c}) + 1)
        End Function

        Public Function RemoveWhiteSpace(ByVal s As String, ByVal chars As String) As String
            Return New String(s.Where(Function(c) chars.IndexOf(c) < 0).ToArray)
        End Function

        ''' <summary>The text of a translation key in lang; the key itself when none is known.</summary>
        Public Function GetMulStr(ByVal key As String, ByVal lang As Language) As String
            Return Singleton(Of LRS).Instance(key, key, lang)
        End Function

        Public Function HasMulstr(ByVal key As String, ByVal lang As Language) As Boolean
            Dim none As String = ChrW(1) & key
            Return Singleton(Of LRS).Instance(key, none, lang) <> none
        End Function

        ''' <summary>Lets the CAD system finish what it is doing: n rounds of message handling.</summary>
        Public Sub MagicWait(ByVal n As Integer)
            For i As Integer = 1 To n
                Application.DoEvents()
                System.Threading.Thread.Sleep(20)
            Next
        End Sub

        Public Function IsDBEmpty(ByVal value As Object) As Boolean
            Return value Is Nothing OrElse IsDBNull(value) OrElse (TypeOf value Is String AndAlso CStr(value).Length = 0)
        End Function

        Public Function Is_ProfilParttype(ByVal partType As String) As Boolean
            Return IsNumeric(partType) AndAlso CInt(partType) = PARTTYPE_FRAME_PROFILE
        End Function

        Public Function DefaultUnit(ByVal uc As UNIT_CLASS) As UNIT
            If uc = UNIT_CLASS.LENGTH Then Return UNIT.MM_UNIT
            Return UNIT.DEFAULT_UNIT
        End Function

        Public Function GuidToString(ByVal g As Guid) As String
            Return AlleVia.Common.Streams.Guids.GuidToString(g)
        End Function

        ''' <summary>Adds a cell style per property class to a grid (named as PROP_CLASS in capitals).</summary>
        Public Sub AddGridStyles(ByVal grid As Object)
            For Each pc As PROP_CLASS In [Enum].GetValues(GetType(PROP_CLASS))
                Dim name As String = pc.ToString.ToUpper
                If grid.Styles(name) Is Nothing Then
                    Dim st As Object = grid.Styles.Add(name)
                    Select Case pc
                        Case PROP_CLASS.STANDARD, PROP_CLASS.CAD
                            st.BackColor = SystemColors.Control
                        Case Else
                            st.BackColor = SystemColors.Window
                    End Select
                End If
            Next
        End Sub

        Public Function GetScreenRatioX() As Single
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return g.DpiX / 96.0F
            End Using
        End Function

        Public Function GetScreenRatioY() As Single
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return g.DpiY / 96.0F
            End Using
        End Function

        Public Function BigFontsEnabled() As Boolean
            Return GetScreenRatioX() > 1.0F
        End Function

        ''' <summary>The picture the shell shows for the file, sized w x h when both are given.</summary>
        Public Function ExtractPreview(ByVal path As String, ByVal w As Integer, ByVal h As Integer) As Bitmap
            If Not FileServer.FileExists(path) Then Return Nothing
            Using ico As Icon = Icon.ExtractAssociatedIcon(FileServer.GetLocalPath(path))
                If ico Is Nothing Then Return Nothing
                Dim bmp As Bitmap = ico.ToBitmap
                If w > 0 AndAlso h > 0 Then Return New Bitmap(bmp, w, h)
                Return bmp
            End Using
        End Function
    End Module
End Namespace
