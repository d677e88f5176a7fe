Option Compare Text

Imports System.Runtime.InteropServices
Imports AlleVia.Common.Streams

<ComClass(PFCOM.ClassId, PFCOM.InterfaceId, PFCOM.EventsId)>
Public Class PFCOM

    Implements IDisposable

    Public Const ClassId As String = "8CE681E2-476D-453C-917A-A0ECE16F4021"
    Public Const InterfaceId As String = "0573F703-87B6-4F69-A73E-4BA35A0B8F1D"
    Public Const EventsId As String = "BD8BECB7-18AD-4EC2-97A3-34610F3CAFCB"

#Region "Old PFCom class code"

    Const WM_CLOSE As Short = &H10S

    Private Shared bUseWrapper As Boolean
    Private Shared wrapperIsSmapX As Boolean
    Private Shared oWrapper As Object

    Shared Sub New()
        SMAP6.Base.Core.CommonInit()        'this is our entry point
        PF_WINDOW_CAPTION = SMAP6.PartFinderLib.PFForm.PF_CAPTION & " "
    End Sub

    Sub New()
        MyBase.New()
        Init()
    End Sub

    Private Shared Sub Init()
        Try
            bUseWrapper = False
            wrapperIsSmapX = False

            Dim wrapperPath As String = SMAP6.Base.RegServer.UseSmapX
            If wrapperPath IsNot Nothing Then
                If Not System.IO.File.Exists(wrapperPath) Then Return
                oWrapper = System.Activator.CreateInstance(System.Reflection.Assembly.LoadFrom(wrapperPath).GetType("AlleVia.SmapX.SolidEdge.Wrapper2020"))
                bUseWrapper = True
                wrapperIsSmapX = True
                Return
            End If
            wrapperPath = SMAP6.Base.RegServer.UseSmapPM
            If wrapperPath IsNot Nothing Then
                If Not System.IO.File.Exists(wrapperPath) Then Return
                oWrapper = System.Activator.CreateInstance(System.Reflection.Assembly.LoadFrom(wrapperPath).GetType("AlleVia.PartsManagement.SolidEdgeWrapper.Wrapper2020"))
                bUseWrapper = True
                Return
            End If
            If SMAP6.Base.RegServer.UseSmap9 Then
                Dim instPath As String = SMAP6.Base.RegServer.InstallPathSMAP
                If Not String.IsNullOrWhiteSpace(instPath) Then
                    wrapperPath = SMAP6.Base.FileServer.BuildPath(instPath, "SMAP.Wrapper.dll")
                    If SMAP6.Base.FileServer.FileExists(wrapperPath) Then
                        bUseWrapper = True
                        Try
                            oWrapper = System.Activator.CreateInstance(System.Reflection.Assembly.LoadFrom(wrapperPath).GetType("Minetra.SMAP.Wrapper.Wrapper2020"))
                        Catch ex As System.Exception
                            bUseWrapper = False
                        End Try
                    End If
                End If
            End If
            SMAP6.Base.Settings.LoadOEMSettings()
        Catch ex As System.Exception
        End Try
    End Sub
#End Region 'Old PFCom class code

#Region "Local main starter and select procedures"
    Protected Function ensureSharedRes() As Boolean
        If bLoaded Then Return True

        If lic Is Nothing Then NewLicense()
        If Not SMAP6.Utilities.AppStarter.StartCheck(lic, True, True, PF_WINDOW_CAPTION) Then
            Return False
        End If
        SMAP6.PartFinderLib.PFCore.License = lic
        frmPF = New SMAP6.PartFinderLib.PFForm
        actSelect = New SMAP6.PartFinderLib.ActionSelect
        frmPF.ActionControl = actSelect
        bLoaded = True
        Return True
    End Function

    Private Shared PF_WINDOW_CAPTION As String
    Protected frmPF As SMAP6.PartFinderLib.PFForm
    Protected actSelect As SMAP6.PartFinderLib.ActionSelect
    Protected bLoaded As Boolean
    Protected mPFFilter() As String
    Protected bFilterChanged As Boolean

    Protected Function BeforeSelect() As Boolean
        If IsPFFilterEmpty() OrElse Not ensureSharedRes() Then
            Return False
        End If
        EnsurePFFilterSet()
        Return True
    End Function

    ''' <summary>
    ''' Открывает главное окно в режиме выбора документа.
    ''' </summary>
    ''' <returns>
    ''' код выбранного документа или -1, если документ не выбран или произошла ошибка.
    ''' </returns>
    ''' <remarks></remarks>
    Protected Function mSelect() As Integer
        Try
            frmPF.ShowDialog()
        Catch ex As System.Exception
            Return -1
        End Try

        'use the selected
        If actSelect.SelectedDocument Is Nothing Then
            Return -1
        End If
        Return actSelect.SelectedDocument.ID
    End Function

    ''' <summary>
    ''' Отборка компонента. Программа переходит в режим каталога, позволяющий
    ''' отобрать один компонент. Возвращаемое значение - код выбранного компонента.
    ''' Если компонент не отобран (отбор отменен) возвращается -1.
    ''' </summary>
    ''' <param name="filePath">Если определен, показывает полный путь к файлу и 
    ''' указывает программе перейти в режим каталога с предварительной настройкой
    ''' на этот файл. При этом в документе отобразятся все аналоги компонента filePath.
    ''' Если этот файл не является файлом Solid Edge, то предварительного отбора на него
    ''' не будет сделано. Присвоение пустой строки ("") не приведет к предварительному отбору. 
    ''' Этот параметр желательно всегда определять, передавая в него путь к компоненту
    ''' в модели Solid Edge.</param>
    ''' <returns>
    ''' Код выбранного документа, -1 если отбора не было или будет в результате ошибки исполнения.
    ''' </returns>
    ''' <remarks></remarks>
    <DispId(1)>
    Function SelectPart(Optional ByVal filePath As String = "") As Integer
        If bUseWrapper Then
            Try
                Return oWrapper.GetType().InvokeMember("SelectPart", System.Reflection.BindingFlags.InvokeMethod, Nothing, oWrapper, New Object() {filePath})
            Catch ex As System.Exception
                Return -1
            End Try
        End If
        If Not BeforeSelect() Then
            Return -1
        End If
        If filePath > "" Then
            Try
                Dim doc As SMAP6.Document.DBDocument = SMAP6.PartFinderLib.PFCore.FindDocument(SMAP6.Document.StdDocument.GetStdDocFromStream(filePath))
                actSelect.TrySelectDocument(doc)
            Catch ex As System.Exception
            End Try
        End If
        Return mSelect()
    End Function

    ''' <summary>
    ''' Отборка компонента. Программа переходит в режим каталога, позволяющий
    ''' отобрать один компонент. Возвращаемое значение - код выбранного компонента.
    ''' Если компонент не отобран (отбор отменен) возвращается -1.
    ''' </summary>
    ''' <param name="partID">Если определен, показывает код компонента и 
    ''' указывает программе перейти в режим каталога с предварительной настройкой
    ''' на этот код. При этом в документе отобразятся все аналоги компонента partID.
    ''' Присвоение параметру значения '0' приведет к выполнению команды отбора
    ''' без предварительного отбора.</param>
    ''' <returns>
    ''' Код выбранного документа, -1 если отбора не было или будет в результате ошибки исполнения.
    ''' </returns>
    ''' <remarks></remarks>
    <DispId(40)>
    Function SelectPart(ByVal partID As Integer) As Integer
        If bUseWrapper Then
            Try
                Return oWrapper.GetType().InvokeMember("SelectPart", System.Reflection.BindingFlags.InvokeMethod, Nothing, oWrapper, New Object() {partID})
            Catch ex As System.Exception
                Return -1
            End Try
        End If
        If Not BeforeSelect() Then
            Return -1
        End If
        If partID > 0 Then
            Try
                Dim doc As SMAP6.Document.DBDocument = New SMAP6.Document.StdDocument(partID)
                actSelect.TrySelectDocument(doc)
            Catch ex As System.Exception

            End Try
        End If
        Return mSelect()
    End Function

    Protected Function IsPFFilterEmpty() As Boolean
        If PFFilter Is Nothing Then
            Return False
        Else
            Return PFFilter.Length = 0 Or (PFFilter.Length = 1 AndAlso PFFilter(0) = "")
        End If
    End Function

    Protected Sub EnsurePFFilterSet()
        If bFilterChanged Then
            actSelect.DocGUIDFilter = mPFFilter
            actSelect.PFCore.EvalDocByFilter()
            bFilterChanged = False
        End If
    End Sub

    <DispId(3)>
    Property PFFilter() As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> String()
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.PFFilter
                Catch ex As System.Exception
                    Return Nothing
                End Try
            End If
            Return mPFFilter
        End Get
        Set(ByVal Value As String())
            If bUseWrapper Then
                Try
                    oWrapper.PFFilter = Value
                Catch ex As System.Exception
                End Try
            Else
                mPFFilter = Value
                bFilterChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Освобождает занимаемые приложением PartFinder ресурсы.
    ''' </summary>
    ''' <remarks></remarks>
    <DispId(8)>
    Public Sub Dispose() Implements IDisposable.Dispose

        'to make sure that Dispose is called and decrements the use count of the wrapper
        If bUseWrapper AndAlso wrapperIsSmapX Then
            Try
                oWrapper.Dispose()
            Catch ex As System.Exception
            End Try
        End If
        FreeAllLics()
        bLoaded = False
        actSelect = Nothing
        frmPF = Nothing
        SMAP6.Base.ConnectWebFileMan.DestoryResources()
        For Each Pair As KeyValuePair(Of String, UGSMultiPart) In multiPartCache.ToArray()
            FinishMultiPart(Pair.Key)
        Next
    End Sub
#End Region 'Local main starter and select procedures

#Region "Generation routines"
    Protected mCad As SMAP6.Base.Cad.CADClient
    Protected mCadUser As Object

    Protected Function getCAD() As SMAP6.Base.Cad.CADClient
        Try
            If mCad Is Nothing Then
                mCad = New SMAP6.Base.Cad.CADClient
                If mCadUser Is Nothing Then
                    mCad.CAD_Create_Object(False)
                Else
                    mCad.SetUpCADInstance(mCadUser)
                End If
            End If
        Catch ex As System.Exception
            CloseCAD()
        End Try
        Return mCad
    End Function

    ''' <summary>
    ''' Closes CAD, if possible. Can allow exception
    ''' </summary>
    Protected Sub CloseCAD()
        If mCad IsNot Nothing And mCadUser Is Nothing Then
            Try
                mCad.Quit()
            Catch ex As System.Exception
            End Try
        End If
        mCad = Nothing
    End Sub

    ''' <summary>
    ''' This routine does single generate by partID
    ''' </summary>
    ''' <param name="partID"></param>
    ''' <param name="cadVisible"></param>
    ''' <returns></returns>
    Protected Function mGenerate(ByVal partID As Integer,
                                ByVal cadVisible As Boolean, bShowEdit As Boolean) As String
        Try
            Dim doc As New SMAP6.Document.StdDocument(partID)
            If doc.ID <= 0 Then
                Return ""
            End If
            If doc.StatusID = SMAP6.Base.STATUS.NOT_GENERATED Then
                getCAD.Visible = cadVisible
                doc.Generate(SMAP6.Base.SharedLogBase.lm, True, getCAD)
                Return SMAP6.Base.FileServer.GetCADPath(doc.FilePath, False)
            Else
                Return SMAP6.Base.FileServer.GetCADPath(doc.FilePath, True)
            End If

        Catch ex As System.Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Генерация одного компонента.
    ''' </summary>
    ''' <param name="partID">Код компонента.</param>
    ''' <param name="CADVisible">Если True - при генерации открывается
    ''' 2D и 3D документы, False - документы не открываются, это
    ''' позволяет ускорить процесс генерации при массовом создании документации.
    ''' В этом случае открывать их придется при помощи API Solid Edge.</param>
    ''' <param name="DisplayPropertyDialog">при True окно параметров откроем для СЕ, если он видимый</param>
    ''' <returns>При вызове этой функции программа PF генерирует файлы и
    ''' возвращает полный путь к 3D файлу компонента.
    ''' В случае неудачи генерации возвращается пустая строка.</returns>
    ''' <remarks></remarks>
    <DispId(4)>
    Function GeneratePart(ByVal partID As Integer,
                          Optional ByVal CADVisible As Boolean = True,
                          <MarshalAs(UnmanagedType.IUnknown)> Optional ByRef cad As Object = Nothing,
                          Optional ByVal DisplayPropertyDialog As Boolean = False) As String
        If bUseWrapper Then
            Try
                Return oWrapper.GeneratePart(partID, CADVisible, cad)
            Catch ex As System.Exception
                Return ""
            End Try
        End If
        ensureDBConnect()
        If m_LastErr > 0 Then
            Return ""
        End If
        mCadUser = cad 'set or null
        Dim ret As String = mGenerate(partID, CADVisible, DisplayPropertyDialog)
        CloseCAD()
        mCadUser = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' Генерация одной или более деталей. Возвращаемое значение является массивом
    ''' путей к созданным 3D документам.
    ''' </summary>
    ''' <param name="partIDs">Массив кодов деталей. Хотя бы один элемент в массиве
    ''' должен присутствовать. </param>
    ''' <param name="cad">
    ''' Объект приложения Solid Edge, при помощи которого открываются создаваемые PF
    ''' документы.</param>
    ''' <param name="CADVisible">при True показывам СЕ в интерфейсе, при False скрываем окно СЕ</param>
    ''' <param name="DisplayPropertyDialog">при True окно параметров откроем для СЕ, если он видимый</param>
    ''' <returns>В случае неудачи генерации возвращаются пустые строки вместо путей файлам.</returns>
    ''' <remarks></remarks>
    <DispId(5)>
    Function GenerateParts(
                            <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_I4)> ByVal partIDs() As Integer,
                            <MarshalAs(UnmanagedType.IUnknown)> Optional ByRef cad As Object = Nothing,
                            Optional ByVal CADVisible As Boolean = True,
                            Optional ByVal DisplayPropertyDialog As Boolean = False) _
                          As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> String()


        If bUseWrapper Then
            Try
                Return oWrapper.GenerateParts(partIDs, cad, CADVisible)
            Catch ex As System.Exception
                Return CType(Array.CreateInstance(GetType(String), partIDs.Length), String())
            End Try
        End If
        Dim n As Integer = partIDs.GetUpperBound(0)
        Dim ret(n) As String

        ensureDBConnect()
        If m_LastErr > 0 Then
            Return ret
        End If

        mCadUser = cad 'set or null
        For i As Integer = 0 To n
            ret(i) = mGenerate(partIDs(i), CADVisible, DisplayPropertyDialog)
        Next

        CloseCAD()
        mCadUser = Nothing
        Return ret
    End Function

    ''' <summary>
    ''' tries to get UGS license for a given part does not check that can connect
    ''' only for current part
    ''' </summary>
    ''' <param name="partID"></param>
    ''' <returns></returns>
    <DispId(36)>
    Function GetLicense(partID As Integer) As LICENSE_RESULT

        If bUseWrapper Then
            Try
                Return oWrapper.GetLicense(partID)
            Catch ex As System.Exception
                Return LICENSE_RESULT.LIC_INVALID_DOC
            End Try
        End If
        ensureDBConnect()
        Dim doc As New SMAP6.Document.StdDocument(partID)
        If doc.ID_Cat < 0 Then Return LICENSE_RESULT.LIC_INVALID_DOC

        Dim cat As New SMAP6.Document.Category
        cat.DB_Load_Cat(doc.ID_Cat)
        Dim lp As SMAP6.Base.Licensing.LIC_PRODUCTS = SMAP6.Base.Licensing.LicenseClient.TranslateCatalogID2Product(cat.Catalog)
        If lp = Base.Licensing.LIC_PRODUCTS.PF OrElse lp = Base.Licensing.LIC_PRODUCTS.BC Then
            'return ok for backward compatibility, because no separate license is taken for PF
            Return LICENSE_RESULT.LIC_OK
        End If

        If Not catalogLics.Contains(CObj(lp)) Then
            Dim l As SMAP6.Base.Licensing.LicenseClient = New SMAP6.Base.Licensing.LicenseClient
            If l.GetLicense(lp, True) Then
                catalogLics.Add(lp, l)
            ElseIf lp = Base.Licensing.LIC_PRODUCTS.CATIA_PLT Then
                Return LICENSE_RESULT.LIC_ERROR_PL
            Else
                Return LICENSE_RESULT.LIC_ERROR_ML
            End If
        End If
        Return LICENSE_RESULT.LIC_OK


    End Function
    Protected catalogLics As New Hashtable
    Protected Sub FreeAllLics()
        For Each de As DictionaryEntry In catalogLics
            Dim l As SMAP6.Base.Licensing.LicenseClient = de.Value
            l.ReleaseLicense()
        Next
        catalogLics.Clear()
    End Sub
#End Region 'Generation routines

#Region "Methods for starting PF by external applications"
    Friend Shared PF_PROGID As String = "PartFinder.Application"

    Protected Shared pfApp As PartFinderAppLib.PartFinderApp = Nothing

    ''' <summary>
    ''' Показать приложение PF.
    ''' </summary>
    ''' <remarks></remarks>
    <DispId(6)>
    Sub Start()
        If bUseWrapper Then
            Try
                oWrapper.Start()
            Catch ex As System.Exception
            End Try
            Return
        End If
        If pfApp Is Nothing Then
            Try
                pfApp = CType(GetObject(, PF_PROGID), PartFinderAppLib.PartFinderApp)
            Catch ex As System.Exception
                pfApp = Nothing
            End Try
            If pfApp Is Nothing Then
                Dim f As New SplashForm
                f.Show()
                Try
                    pfApp = CType(CreateObject(PF_PROGID, ""), PartFinderAppLib.PartFinderApp)
                    f.Hide()
                    pfApp.Start()
                Catch ex As System.Exception
                    f.Hide()
                End Try

            Else
                pfApp.Show()
            End If
        Else
            pfApp.Show()
        End If
    End Sub

    ''' <summary>
    ''' Закрыть приложение PF.
    ''' </summary>
    ''' <remarks></remarks>
    <DispId(7)>
    Sub Close()
        If bUseWrapper Then
            Try
                oWrapper.Close()
            Catch ex As System.Exception
            End Try
        Else
            If Not pfApp Is Nothing Then
                pfApp.Quit()
            End If
        End If
    End Sub

#End Region  'Methods for starting PF by external applications

#Region "Application settings data"

    Protected Sub NewLicense()
        lic = New SMAP6.Base.Licensing.LicenseClient
    End Sub

    Protected lic As SMAP6.Base.Licensing.LicenseClient

    Private _Firm As String
    Private _DBName As String
    Private _AppDBName As String
    Private _DBType As String
    Private _SMAPFolder As String
    Private _WorkingFolder As String
    Private _StandardFolder As String
    Private _DisplayedPartName As String
    Private _Prefix As String
    Private _Suffix As String
    Private _CategoryDescriptionFolder As String
    Private _StandardPartsVersioningSubFolder As String
    Private _ParentPartsSubfolder As String
    Private _PreviewsSubfolder As String
    Private _GenFolder As String
    Private _UseBeforePlace As Boolean = False
    Private _UseIdenticalParts As Boolean = False
    Private _EmbedObjectInDraft As Boolean = True
    Private _UseCategoryDescription As Boolean = True
    Private _CopyToWorkingFolder As Boolean = False
    Private _AccessCopyToWorkingFolder As Boolean = True
    Private _CreatingOfFolders As Boolean = True
    Private _VersionOfStandardParts As String = "17.00"
    Private _ReadOnlyAfterGenerate As Boolean = True
    Private _PropertyForStoringPartName As Integer = 5
    Private _TargetPlatform As SMAP6.Base.Settings.eTargetPlatform

    Private Sub ParseSettings(settingsData As IEnumerable(Of KeyValuePair(Of String, Object)))
        If settingsData IsNot Nothing Then
            NewLicense()
            For Each s As KeyValuePair(Of String, Object) In settingsData
                Try
                    GetType(SMAP6.Base.Settings).GetProperty(s.Key).SetValue(Nothing, s.Value, Nothing)
                Catch ex As System.Exception
                End Try
            Next
            ApplySettings()
        End If
    End Sub
    ''' <summary>
    ''' Сохраняет настройки в реестре, секция NSService.
    ''' </summary>
    ''' <param name="ToRegistryOnly"></param>
    ''' <returns>
    ''' Значение возвращаемой функцией величины является битовой суммой
    ''' из приведенных ниже флагов. При возврате 0 настройки всех доступных папок
    ''' сохранены. Об ошибках работы с параметрами реестра вообще сигнализация не выполняется.
    ''' </returns>
    ''' <remarks>
    ''' Флаги:
    ''' 2 - не удалось создать папку SMAP.
    ''' 4 - не удалось сохранить одну или более настроек в базе данных.
    ''' 8 - не может открыть настройки в реестре.
    ''' 16 - не удалось сохранить настройки.
    ''' 32 - не удалось создать основную папку.
    ''' 64 - не удалось создать папку "Working folder".
    ''' 128 - не удалось создать папку "Standard parts".
    ''' 256 - не удалось создать папку "HTML".
    ''' 512 - не удалось создать одну или более подпапок в папке "Standard parts".
    ''' 1024 - не удалось создать подпапку с версией стандартных компонентов в папке стандартных компонентов.
    ''' 2048 - не создана папка "Parent_Parts" в папке версии стандартных компонентов.
    ''' 4096 - пути к двум или более папкам совпадают.
    ''' 2MB (2097152) - длина GenFolder больше 64 символов.
    ''' 4MB (4194304) - путь GenFolder недопустим.
    ''' 8MB (8388608) - не удалось создать папку GenFolder.
    ''' </remarks>
    <DispId(9)>
    Function SaveSettings(Optional ByVal ToRegistryOnly As Boolean = False) As Integer

        If bUseWrapper Then
            Try
                Return oWrapper.SaveSettings(ToRegistryOnly)
            Catch ex As System.Exception
                Return 2 'LOAD_SETTINGS_RESULT.ERR_WRITE_PERMISSION
            End Try
        End If
        If lic Is Nothing Then NewLicense()
        Dim ret As Integer = 0
        If ToRegistryOnly Then
            If _DBName Is Nothing Then _DBName = ""
            If _SMAPFolder Is Nothing Then _SMAPFolder = ""
            SMAP6.Base.RegServer.SaveMachineTopSetting("DBType", "2")
            lic.SMAPFolder = Me.SMAPFolder
            lic.SaveSMAPFolder()

            'formerly ToRegistryOnly makes no access to dB settings

            Return 0
        End If
        Dim sUNC As String
        Try
            sUNC = SMAP6.Base.FileServer.GetUNC(_SMAPFolder)
            _SMAPFolder = sUNC
        Catch ex As System.Exception
        End Try
        Try
            sUNC = SMAP6.Base.FileServer.GetUNC(_DBName)
            _DBName = sUNC
        Catch ex As System.Exception
        End Try
        Try
            sUNC = SMAP6.Base.FileServer.GetUNC(_StandardFolder)
            _StandardFolder = sUNC
        Catch ex As System.Exception
        End Try
        Try
            sUNC = SMAP6.Base.FileServer.GetUNC(_WorkingFolder)
            _WorkingFolder = sUNC
        Catch ex As System.Exception
        End Try
        Try
            sUNC = SMAP6.Base.FileServer.GetUNC(_CategoryDescriptionFolder)
            _CategoryDescriptionFolder = sUNC
        Catch ex As System.Exception
        End Try
        If Not SMAP6.Base.FileServer.DirectoryExists(_SMAPFolder) Then
            If _CreatingOfFolders Then
                Try
                    SMAP6.Base.FileServer.CreateDir(_SMAPFolder)
                Catch ex As Exception
                    ret = ret + 2
                    ret = ret + 32
                    Return ret
                End Try
            Else
                ret = ret + 2
                Return ret
            End If
        End If
        Dim s As New SMAP6.Base.Settings
        If Len(_Firm) <> 0 Then
            SMAP6.Base.Settings.Firm = _Firm
        Else
            _Firm = ""
            SMAP6.Base.Settings.Firm = _Firm
        End If

        Try
            SMAP6.Base.Settings.DBName = _DBName
            _DBType = "3"
            SMAP6.Base.DBCreator.ConnectDB(_DBServer, _DBName, _DBServerUser, _DBServerPwd, SMAP6.Document.Cache.StdProperties, TargetPlatform, False)
            If UCase(_DBName) <> UCase(LoadedDBName) Then
                SMAP6.Base.Settings.OldDBName = LoadedDBName
            End If
        Catch ex As System.Exception
            ret = ret + 4
        End Try
        SMAP6.Base.Settings.SMAPFolder = _SMAPFolder
        lic.SMAPFolder = _SMAPFolder
        lic.SaveSMAPFolder()
        SMAP6.Base.Settings.TargetPlatform = _TargetPlatform
        If (TargetPlatform = Base.Settings.eTargetPlatform.Teamcenter) OrElse
            (TargetPlatform = Base.Settings.eTargetPlatform.CATIA_ENOVIA) Then
            Dim tempPath As String = SMAP6.Base.FileServer.BuildPath(_SMAPFolder, "Working folder")
            _WorkingFolder = tempPath
        End If
        If Len(_WorkingFolder) <> 0 Then
            If Not SMAP6.Base.FileServer.DirectoryExists(_WorkingFolder) Then
                If _CreatingOfFolders Then
                    Try
                        SMAP6.Base.FileServer.CreateDir(_WorkingFolder)
                    Catch ex As Exception
                        ret = ret + 64
                    End Try
                End If
            End If
            SMAP6.Base.Settings.WorkingFolder = _WorkingFolder
        Else
            Dim tempPath As String = SMAP6.Base.FileServer.BuildPath(_SMAPFolder, "Working folder")
            _WorkingFolder = tempPath
            If _CreatingOfFolders Then
                Try
                    SMAP6.Base.FileServer.CreateDir(_WorkingFolder)
                Catch ex As Exception
                    ret = ret + 64
                End Try
            End If
            SMAP6.Base.Settings.WorkingFolder = _WorkingFolder
        End If
        If Len(_StandardFolder) <> 0 Then
            If Not SMAP6.Base.FileServer.DirectoryExists(_StandardFolder) Then
                If _CreatingOfFolders Then
                    Try
                        SMAP6.Base.FileServer.CreateDir(_StandardFolder)
                    Catch ex As Exception
                        ret = ret + 128
                    End Try
                End If
            End If
            SMAP6.Base.Settings.StandardFolder = _StandardFolder
        Else
            Dim tempPath As String = SMAP6.Base.FileServer.BuildPath(_SMAPFolder, "Standard parts")
            _StandardFolder = tempPath
            If _CreatingOfFolders Then
                Try
                    SMAP6.Base.FileServer.CreateDir(_StandardFolder)
                Catch ex As Exception
                    ret = ret + 128
                End Try
            End If
            SMAP6.Base.Settings.StandardFolder = _StandardFolder
        End If
        Select Case TargetPlatform
            Case Base.Settings.eTargetPlatform.CATIA
                GenFolder = StandardFolder
            Case Base.Settings.eTargetPlatform.Unigraphics
                If SMAP6.Base.FileServer.IsURL(SMAPFolder) Then
                    GenFolder = StandardFolder
                End If
            Case Base.Settings.eTargetPlatform.Teamcenter, Base.Settings.eTargetPlatform.CATIA_ENOVIA
                GenFolder = SMAP6.Base.FileServer.BuildPath(_SMAPFolder, "Teamcenter")
            Case Else
        End Select
        Dim len_GenFolder As Integer
        Dim genFolderInvalid As Boolean = False
        If Len(_GenFolder) <> 0 Then
            If SMAP6.Base.FileServer.IsURL(_GenFolder) Then
                len_GenFolder = Len(_GenFolder)
                If len_GenFolder > 64 Then
                    ret = ret + 4 * 512 * 1024
                    genFolderInvalid = True
                End If
                Dim pathError As String = Nothing
                If Not SMAP6.Base.FileServer.IsValidPath(_GenFolder, SMAP6.Base.Core.DbLanguage, pathError, 0, 0) Then
                    ret = ret + 4 * 1024 * 1024
                    genFolderInvalid = True
                End If
                If genFolderInvalid Then
                    Return ret
                End If
            End If
            If Not SMAP6.Base.FileServer.DirectoryExists(_GenFolder) Then
                If _CreatingOfFolders Then
                    Try
                        SMAP6.Base.FileServer.CreateDir(_GenFolder)
                    Catch ex As Exception
                        ret = ret + 8 * 1024 * 1024
                    End Try
                End If
            End If
            SMAP6.Base.Settings.GenFolder = _GenFolder
        Else
            ret = ret + 2 * 1024 * 1024 * 2
        End If
        If Len(_CategoryDescriptionFolder) <> 0 Then
            If Not SMAP6.Base.FileServer.DirectoryExists(_CategoryDescriptionFolder) Then
                If _CreatingOfFolders Then
                    Try
                        SMAP6.Base.FileServer.CreateDir(_CategoryDescriptionFolder)
                    Catch ex As Exception
                        ret = ret + 256
                    End Try
                End If
            End If
            SMAP6.Base.Settings.HTMLFolder = _CategoryDescriptionFolder
        Else
            Dim tempPath As String = SMAP6.Base.FileServer.BuildPath(_SMAPFolder, "HTML")
            _CategoryDescriptionFolder = tempPath
            If _CreatingOfFolders Then
                Try
                    SMAP6.Base.FileServer.CreateDir(_CategoryDescriptionFolder)
                Catch ex As Exception
                    ret = ret + 256
                End Try
            End If
            SMAP6.Base.Settings.HTMLFolder = _CategoryDescriptionFolder
        End If
        Dim tempString As String = SMAP6.Base.FileServer.BuildPath(_StandardFolder, "3D-Standard_Parts_V" & _VersionOfStandardParts)
        _StandardPartsVersioningSubFolder = tempString
        If _CreatingOfFolders Then
            Try
                SMAP6.Base.FileServer.CreateDir(_StandardPartsVersioningSubFolder)
            Catch ex As Exception
                ret = ret + 1024
            End Try
        End If
        tempString = SMAP6.Base.FileServer.BuildPath(_StandardPartsVersioningSubFolder, "Parent_Parts")
        _ParentPartsSubfolder = tempString
        If _CreatingOfFolders Then
            Try
                SMAP6.Base.FileServer.CreateDir(_ParentPartsSubfolder)
            Catch ex As Exception
                ret = ret + 2048
            End Try
        End If
        tempString = SMAP6.Base.FileServer.BuildPath(_StandardFolder, "Previews")
        _PreviewsSubfolder = tempString
        If _CreatingOfFolders Then
            Try
                SMAP6.Base.FileServer.CreateDir(_PreviewsSubfolder)
            Catch ex As Exception
                ret = ret + 512
            End Try
        End If
        If _CreatingOfFolders Then
            Try
                SMAP6.Base.FileServer.CreateDir(SMAP6.Base.FileServer.BuildPath(_StandardFolder, "Navigation"))
            Catch ex As Exception
                ret = ret + 512
            End Try
        End If
        If Len(_Prefix) <> 0 Then
            SMAP6.Base.Settings.SeparatorPrefix = _Prefix
        Else
            _Prefix = "-"
            SMAP6.Base.Settings.SeparatorPrefix = _Prefix
        End If
        If Len(_Suffix) <> 0 Then
            SMAP6.Base.Settings.SeparatorSuffix = _Suffix
        Else
            _Suffix = ""
            SMAP6.Base.Settings.SeparatorSuffix = _Suffix
        End If
        _UseBeforePlace = False
        SMAP6.Base.Settings.UseBeforePlace = False
        If _UseIdenticalParts Then
            SMAP6.Base.Settings.OverwritePartsMode = SMAP6.Base.Settings.eOverwritePartsMode.OverwriteIdenticalParts
        Else
            SMAP6.Base.Settings.OverwritePartsMode = SMAP6.Base.Settings.eOverwritePartsMode.DontOverwrite
        End If
        If _EmbedObjectInDraft Then
            SMAP6.Base.Settings.PlaceToDraftMode = SMAP6.Base.Settings.ePlaceToDraftMode.EmbedObject
        Else
            SMAP6.Base.Settings.PlaceToDraftMode = SMAP6.Base.Settings.ePlaceToDraftMode.LinkOLE
        End If
        SMAP6.Base.Settings.UseHTML = _UseCategoryDescription
        SMAP6.Base.Settings.CopyToWorkingFolder = _CopyToWorkingFolder
        SMAP6.Base.Settings.AccessCopyToWorkingFolder = _AccessCopyToWorkingFolder
        SMAP6.Base.Settings.WritePartNameInStandard = _PropertyForStoringPartName
        SMAP6.Base.Settings.ReadOnlyAfterGenerate = _ReadOnlyAfterGenerate
        Dim col As New Collection
        Try
            col.Add(_SMAPFolder, _SMAPFolder, Nothing, Nothing)
            col.Add(_StandardFolder, _StandardFolder, Nothing, Nothing)
            col.Add(_WorkingFolder, _WorkingFolder, Nothing, Nothing)
            col.Add(_CategoryDescriptionFolder, _CategoryDescriptionFolder, Nothing, Nothing)
        Catch ex As Exception
            ret = ret + 4 * 1024
            Return ret
        End Try
        Dim regKey As Microsoft.Win32.RegistryKey
        Try
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(SMAP6.Base.RegServer.MACHINE_SUB_KEY, True)
        Catch ex As Exception
            ret = ret + 8
        End Try
        If ret = 0 Then
            Try
                If SMAP6.Base.Settings.SaveSettings = False Then
                    ret = ret + 16
                    Return ret
                End If
            Catch ex As Exception
                ret = ret + 16
                Return ret
            End Try
            SMAP6.Base.RegServer.SaveMachineTopSetting("DBType", _DBType)
        End If
        Return ret
    End Function

    Protected LoadedDBName As String = ""
    Private bAddVersion As Boolean = True
    ''' <summary>
    ''' Загружает имя базы данных, настройки выводa в плоскoсть документа и другие настройки 
    ''' из NTService, SettingsTable. Если для работы требуется подключение к базе данных, то
    ''' также подключаетсяся к ней (с предварительным запросом имени пользователя и пароля). 
    ''' </summary>
    ''' <param name="SMAPFolder">Задает путь, используя значение которого может быть
    ''' определено расположение папки SMAP и, следовательно, загружены настройки
    ''' PF с NTService. Как правило не используется.</param>
    ''' <returns>
    ''' Значение возвращаемой функцией величины является битовой суммой
    ''' из приведенных ниже флагов. При возврате 0 настройки всех доступных папок
    ''' были успешно загружены. При возврате ненулевого значения возникли проблемы
    ''' соответствующего рода.
    ''' </returns>
    ''' <remarks>
    ''' Флаги:
    ''' 2 - не разрешена запись.
    ''' 4 - SMAP folder не найдена.
    ''' 8 - Working folder не найдена.
    ''' 16 - Standard folder не найдена.
    ''' 32768 - потеряна лицензия.
    ''' </remarks>
    <DispId(10)>
    Function LoadSettings(Optional ByVal SMAPFolder As String = "") As Integer
        Dim OldDBName As String = _DBName
        If OldDBName Is Nothing Then OldDBName = ""
        Dim aa As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim info As Object()
        info = aa.GetCustomAttributes(False)
        If bUseWrapper Then

            Try
                Dim wrapperRet As Integer = oWrapper.LoadSettings(SMAPFolder)
                If wrapperIsSmapX Then
                    ParseSettings(oWrapper.GetSettingsData)
                End If
                If OldDBName <> _DBName Then m_DBNameChanged = True
                Return wrapperRet
            Catch ex As System.Exception
                Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
                SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
                Return 2
            End Try


        End If
        Dim ret As Integer
        Dim s As New SMAP6.Base.Settings
        'check for licence
        If lic Is Nothing Then NewLicense()
        If Not String.IsNullOrWhiteSpace(SMAPFolder) Then
            lic.SMAPFolder = SMAPFolder
        End If
        Dim lr As SMAP6.Base.Settings.LOAD_SETTINGS_RESULT = SMAP6.Base.Settings.LoadSettings(lic, True, Nothing)
        ret = 0
        Select Case lr
            Case SMAP6.Base.Settings.LOAD_SETTINGS_RESULT.ERR_LOADING
                If Not SMAP6.Base.FileServer.DirectoryExists(SMAP6.Base.Settings.SMAPFolder) Then ret = ret + 4
                If Not SMAP6.Base.FileServer.DirectoryExists(SMAP6.Base.Settings.WorkingFolder) Then ret = ret + 8
                If Not SMAP6.Base.FileServer.DirectoryExists(SMAP6.Base.Settings.StandardFolder) Then ret = ret + 16
                ApplySettings()
            Case SMAP6.Base.Settings.LOAD_SETTINGS_RESULT.ERR_LICENSE
                ret = ret + 32768
                ApplySettings()
            Case SMAP6.Base.Settings.LOAD_SETTINGS_RESULT.ERR_WRITE_PERMISSION
                ret = ret + 2
            Case Else
                ApplySettings()
        End Select
        LoadSettings = ret
        If OldDBName <> _DBName Then
            m_DBNameChanged = True
        End If

    End Function

    Private Sub ApplySettings()
        _TargetPlatform = SMAP6.Base.Settings.TargetPlatform
        _GenFolder = SMAP6.Base.Settings.GenFolder
        _Firm = SMAP6.Base.Settings.Firm
        _DBName = SMAP6.Base.Settings.DBName
        _DBServer = SMAP6.Base.Settings.DBServer
        LoadedDBName = _DBName
        _AppDBName = SMAP6.Base.Settings.UGSAppDBName
        _DBServerUser = SMAP6.Base.Settings.DBServerUser
        _DBServerPwd = SMAP6.Base.Settings.DBServerPwd
        _DBType = "3"
        _SMAPFolder = SMAP6.Base.Settings.SMAPFolder
        _WorkingFolder = SMAP6.Base.Settings.WorkingFolder
        _StandardFolder = SMAP6.Base.Settings.StandardFolder
        _StandardPartsVersioningSubFolder = SMAP6.Base.FileServer.BuildPath(_StandardFolder, "3D-Standard_Parts_V" & _VersionOfStandardParts)
        _ParentPartsSubfolder = SMAP6.Base.FileServer.BuildPath(_StandardPartsVersioningSubFolder, "Parent_Parts")
        _PreviewsSubfolder = SMAP6.Base.FileServer.BuildPath(_StandardFolder, "Previews")
        _Prefix = SMAP6.Base.Settings.SeparatorPrefix
        _Suffix = SMAP6.Base.Settings.SeparatorSuffix
        _CategoryDescriptionFolder = SMAP6.Base.Settings.HTMLFolder
        _UseBeforePlace = False
        _UseIdenticalParts = SMAP6.Base.Settings.OverwritePartsMode = SMAP6.Base.Settings.eOverwritePartsMode.OverwriteIdenticalParts
        _EmbedObjectInDraft = SMAP6.Base.Settings.PlaceToDraftMode = SMAP6.Base.Settings.ePlaceToDraftMode.EmbedObject
        _UseCategoryDescription = SMAP6.Base.Settings.UseHTML
        _CopyToWorkingFolder = SMAP6.Base.Settings.CopyToWorkingFolder
        _AccessCopyToWorkingFolder = SMAP6.Base.Settings.AccessCopyToWorkingFolder
        _PropertyForStoringPartName = SMAP6.Base.Settings.WritePartNameInStandard
        _ReadOnlyAfterGenerate = SMAP6.Base.Settings.ReadOnlyAfterGenerate
    End Sub

    ' Legacy PF settings COM interface
    Friend Property TargetPlatform() As SMAP6.Base.Settings.eTargetPlatform
        Get
            Return _TargetPlatform
        End Get
        Set(ByVal value As SMAP6.Base.Settings.eTargetPlatform)
            _TargetPlatform = value
        End Set
    End Property
    Friend Property GenFolder() As String
        Get
            Return _GenFolder
        End Get
        Set(ByVal value As String)
            _GenFolder = value
        End Set
    End Property
    Friend Property IsLocalDBServer() As Boolean
        Get
            Return _IsLocalDBServer
        End Get
        Set(ByVal value As Boolean)
            _IsLocalDBServer = value
        End Set
    End Property
    Friend Property DBServerUser() As String
        Get
            Return _DBServerUser
        End Get
        Set(ByVal value As String)
            _DBServerUser = value
        End Set
    End Property
    Friend Property DBServerPwd() As String
        Get
            Return _DBServerPwd
        End Get
        Set(ByVal value As String)
            _DBServerPwd = value
        End Set
    End Property

    Private _IsLocalDBServer As Boolean = True
    Private _DBServerUser As String = ""
    Private _DBServerPwd As String = ""
    Private _DBServer As String = ""

    ''' <summary>
    ''' сервер, на котором расположена база данных (в Enterprise версии).
    ''' SER-6452
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(43)>
    ReadOnly Property DBServer() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.DBServer
                Catch ex As System.Exception
                    Return ""
                End Try
            End If
            Return _DBServer
        End Get
    End Property

    ''' <summary>
    ''' имя базы данных.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(11)>
    ReadOnly Property DBName() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.DBName
                Catch ex As System.Exception
                    Return ""
                End Try
            End If
            Return _DBName
        End Get
    End Property
    ''' <summary>
    ''' тип базы данных.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(13)>
    ReadOnly Property DBType() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.DBType
                Catch ex As System.Exception
                    Return ""
                End Try
            End If
            Return _DBType
        End Get
    End Property

    ''' <summary>
    ''' путь к основной папке PF.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(14)>
    Property SMAPFolder() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.SMAPFolder
                Catch ex As System.Exception
                    Return ""
                End Try
            End If
            Return _SMAPFolder
        End Get
        Set(ByVal Value As String)
            If bUseWrapper Then
                Try
                    oWrapper.SMAPFolder = Value
                Catch ex As System.Exception
                End Try
            Else
                _SMAPFolder = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' путь к папке рабочих файлов.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(15)>
    Property WorkingFolder() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.WorkingFolder
                Catch ex As System.Exception
                    Return ""
                End Try
            End If
            Return _WorkingFolder
        End Get
        Set(ByVal Value As String)
            If bUseWrapper Then
                Try
                    oWrapper.WorkingFolder = Value
                Catch ex As System.Exception
                End Try
            Else
                _WorkingFolder = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' путь к папке стандартных компонентов.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(16)>
    Property StandardFolder() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.StandardFolder
                Catch ex As System.Exception
                    Return ""
                End Try
            End If
            Return _StandardFolder
        End Get
        Set(ByVal Value As String)
            If bUseWrapper Then
                Try
                    oWrapper.StandardFolder = Value
                Catch ex As System.Exception
                End Try
            Else
                _StandardFolder = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' префикс имени файлов в папке стандартных компонентов.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(17)>
    Property Prefix() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.Prefix
                Catch ex As System.Exception
                    Return "#"
                End Try
            End If
            Return _Prefix
        End Get
        Set(ByVal Value As String)
            If bUseWrapper Then
                Try
                    oWrapper.Prefix = Value
                Catch ex As System.Exception
                End Try
            Else
                _Prefix = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' суффикс имени файлов в папке стандартных компонентов.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(18)>
    Property Suffix() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.Suffix
                Catch ex As System.Exception
                    Return ""
                End Try
            End If
            Return _Suffix
        End Get
        Set(ByVal Value As String)
            If bUseWrapper Then
                Try
                    oWrapper.Suffix = Value
                Catch ex As System.Exception
                End Try
            Else
                _Suffix = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' путь к папке HTML файлов, содержащих текст подсказки для категорий
    ''' стандартных компонентов.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(19)>
    Property CategoryDescriptionFolder() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.CategoryDescriptionFolder
                Catch ex As System.Exception
                    Return ""
                End Try
            End If
            Return _CategoryDescriptionFolder
        End Get
        Set(ByVal Value As String)
            If bUseWrapper Then
                Try
                    oWrapper.CategoryDescriptionFolder = Value
                Catch ex As System.Exception
                End Try
            Else
                _CategoryDescriptionFolder = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' подпапка с версией стандартных компонентов в рамках папки стандартных
    ''' компонентов.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(20)>
    ReadOnly Property StandardPartsVersioningSubFolder() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.StandardPartsVersioningSubFolder
                Catch ex As System.Exception
                    Return ""
                End Try
            End If
            Return _StandardPartsVersioningSubFolder
        End Get
    End Property
    ''' <summary>
    ''' подпапка, содержащая 2D документы параметров компонентов.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(21)>
    ReadOnly Property ParentPartsSubfolder() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.ParentPartsSubfolder
                Catch ex As System.Exception
                    Return ""
                End Try
            End If
            Return _ParentPartsSubfolder
        End Get
    End Property
    ''' <summary>
    ''' папка, куда помещаются изображения компонентов.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(22)>
    ReadOnly Property PreviewsSubfolder() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.PreviewsSubfolder
                Catch ex As System.Exception
                    Return ""
                End Try
            End If
            Return _PreviewsSubfolder
        End Get
    End Property
    ''' <summary>
    ''' настройка, указывающая на то, будут ли работать с идентичными деталями или
    ''' нет.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(23)>
    Property UseIdenticalParts() As Boolean
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.UseIdenticalParts
                Catch ex As System.Exception
                    Return False
                End Try
            End If
            Return _UseIdenticalParts
        End Get
        Set(ByVal Value As Boolean)
            If bUseWrapper Then
                Try
                    oWrapper.UseIdenticalParts = Value
                Catch ex As System.Exception
                End Try
            Else
                _UseIdenticalParts = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' настройка, указывающая на то, производится ли на чертеже встраивание
    ''' объектов или нет (связывание ОLЕ).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(24)>
    Property EmbedObjectInDraft() As Boolean
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.EmbedObjectInDraft
                Catch ex As System.Exception
                    Return False
                End Try
            End If
            Return _EmbedObjectInDraft
        End Get
        Set(ByVal Value As Boolean)
            If bUseWrapper Then
                Try
                    oWrapper.EmbedObjectInDraft = Value
                Catch ex As System.Exception
                End Try
            Else
                _EmbedObjectInDraft = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' настройка, указывающая на использование текста подсказки, расположенного
    ''' в HTML файле.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(25)>
    Property UseCategoryDescription() As Boolean
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.UseCategoryDescription
                Catch ex As System.Exception
                    Return False
                End Try
            End If
            Return _UseCategoryDescription
        End Get
        Set(ByVal Value As Boolean)
            If bUseWrapper Then
                Try
                    oWrapper.UseCategoryDescription = Value
                Catch ex As System.Exception
                End Try
            Else
                _UseCategoryDescription = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' настройка, указывающая на необходимость копирования файлов на рабочую
    ''' папку.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(26)>
    Property CopyToWorkingFolder() As Boolean
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.CopyToWorkingFolder
                Catch ex As System.Exception
                    Return False
                End Try
            End If
            Return _CopyToWorkingFolder
        End Get
        Set(ByVal Value As Boolean)
            If bUseWrapper Then
                Try
                    oWrapper.CopyToWorkingFolder = Value
                Catch ex As System.Exception
                End Try
            Else
                _CopyToWorkingFolder = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' настройка, указывающая на то, производится ли доступ к файлам в
    ''' Рабочей или Основной папках.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(27)>
    Property AccessCopyToWorkingFolder() As Boolean
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.AccessCopyToWorkingFolder
                Catch ex As System.Exception
                    Return True
                End Try
            End If
            Return _AccessCopyToWorkingFolder
        End Get
        Set(ByVal Value As Boolean)
            If bUseWrapper Then
                Try
                    oWrapper.AccessCopyToWorkingFolder = Value
                Catch ex As System.Exception
                End Try
            Else
                _AccessCopyToWorkingFolder = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' номер свойства, используемого для записи наименования компонента
    ''' (точнее его пути в Основной папке).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(28)>
    ReadOnly Property PropertyForStoringPartName() As Integer
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.PropertyForStoringPartName
                Catch ex As System.Exception
                    Return 10
                End Try
            End If
            Return _PropertyForStoringPartName
        End Get
    End Property

    ''' <summary>
    ''' настройка, указывающая на то, будут ли создаваться отсутствующие папки
    ''' при сохранении настроек.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(29)>
    Property CreatingOfFolders() As Boolean
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.CreatingOfFolders
                Catch ex As System.Exception
                    Return True
                End Try
            End If
            Return _CreatingOfFolders
        End Get
        Set(ByVal Value As Boolean)
            If bUseWrapper Then
                Try
                    oWrapper.CreatingOfFolders = Value
                Catch ex As System.Exception
                End Try
            Else
                _CreatingOfFolders = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' версия стандартных компонентов (для формирования имени подпапки 
    ''' '3D-Standard_Parts_V' + версия).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(30)>
    Property VersionOfStandardParts() As String
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.VersionOfStandardParts
                Catch ex As System.Exception
                    Return "6.00"
                End Try
            End If
            Return _VersionOfStandardParts
        End Get
        Set(ByVal Value As String)
            If bUseWrapper Then
                Try
                    oWrapper.VersionOfStandardParts = Value
                Catch ex As System.Exception
                End Try
            Else
                _VersionOfStandardParts = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' будет ли файл генерироваться только на чтение после generate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(31)>
    Property ReadOnlyAfterGenerate() As Boolean
        Get
            If bUseWrapper Then
                Try
                    Return oWrapper.ReadOnlyAfterGenerate
                Catch ex As System.Exception
                    Return True
                End Try
            End If
            Return _ReadOnlyAfterGenerate
        End Get
        Set(ByVal Value As Boolean)
            If bUseWrapper Then
                Try
                    oWrapper.ReadOnlyAfterGenerate = Value
                Catch ex As System.Exception
                End Try
            Else
                _ReadOnlyAfterGenerate = Value
            End If
        End Set
    End Property

    Private Sub ensureDBConnect()
        Try
            If lic Is Nothing Then LoadSettings()
            If Not SMAP6.Document.DBCache.UseDB Then
                m_LastErr = 0
                m_LastErrStr = ""
                SMAP6.Document.DBCache.UseDB = True
                m_DBNameChanged = False
            End If
        Catch ex As SMAP6.Base.DB.DBWrongVersionException
            m_LastErr = 1
            m_LastErrStr = ex.Message
        Catch ex As SMAP6.Base.DB.DBCannotConnectException
            m_LastErr = 2
            m_LastErrStr = ex.Message
        Catch ex As AlleVia.Common.MultiLangException
            m_LastErr = 2
            m_LastErrStr = ex.Message
        Catch ex As System.Exception
            m_LastErr = 2
            m_LastErrStr = ex.Message
        End Try
        If m_DBNameChanged Then
            Try
                SetupDBInfo()
                m_LastErr = 0
                m_LastErrStr = ""
            Catch ex As SMAP6.Base.DB.DBCannotConnectException
                If wrapperIsSmapX Then
                    SMAP6.Base.DBCreator.ConnectDB(_DBServer, _DBName, _DBServerUser, _DBServerPwd, SMAP6.Document.Cache.StdProperties, Nothing, False)
                    SetupDBInfo()
                Else
                    m_LastErr = 2
                    m_LastErrStr = ex.Message
                End If
            Catch ex As System.Exception
                Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
                SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
            End Try
        End If
    End Sub
    Private m_DBNameChanged As Boolean = False

    Private m_LastErr As Integer
    Private m_LastErrStr As String

#End Region

#Region "Constants for methods below"

    ''' <summary>
    ''' Параметр SortBy функции GetDocByGUID.
    ''' </summary>
    ''' <remarks></remarks>
    Enum DocSortBy
        FilePath
        PartName
        Priority
        Status
        SourceFilePath
        aGUID
    End Enum

    Enum PropAttrIndex
        GUID
        Name
        StrValue
        NumValue0
        NumValue1
        PropType
        Variable
    End Enum
    ''' <summary>
    ''' Типы создаваемых свойств.
    ''' </summary>
    ''' <remarks></remarks>
    Enum PropTypeEnum
        CAD = 350
        CUSTOM = 400
        SMAP = 10
        SMAPINT = 30
        DAS = 2000
        PIPING = 1000
        SMAPVECT = 40
        SMAPVAR = 20
        STANDARD = 300
        BC = 1100
        VIRTUAL = 500
    End Enum

    ''' <summary>
    ''' указывает на результат, возвращаемый функцией GetLicense.
    ''' </summary>
    ''' <remarks></remarks>
    Enum LICENSE_RESULT
        LIC_INVALID_DOC = -1
        LIC_OK = 0
        LIC_ERROR_ML = 1
        LIC_ERROR_PL = 2
    End Enum

#End Region 'Constants for methods below

#Region "Document information"

    Private Function GetStringFromDoc(ByVal d As SMAP6.Document.DBDocument, ByVal c As SMAP6.Document.Category,
    Optional ByVal includeCatSpec As Boolean = False) As String()

        Dim retVal(8 + CInt(IIf(includeCatSpec, 1, 0))) As String
        retVal(0) = d.ID
        retVal(1) = d.GUIDVer.GUID
        retVal(2) = SMAP6.Base.FileServer.GetCADPath(d.FilePath, True)
        retVal(3) = d.SourceFP
        retVal(4) = d.PartName
        retVal(5) = d.PriorityID
        retVal(6) = d.StatusID
        If Not c Is Nothing Then
            retVal(7) = c.Branch
            retVal(8) = c.Norma
            If includeCatSpec Then
                retVal(9) = c.Specification
            End If
        End If

        Return retVal
    End Function

    Private Sub SetupDBInfo()

        SMAP6.Base.DB.Administrative.DBInfo.SetNewDBInfo(_DBServer, _DBName, SMAP6.Base.DB.Executive.DBType.SqlServer, _DBServerUser, _DBServerPwd)
        SMAP6.Base.DB.Administrative.UseNewDBInfo()

        m_DBNameChanged = False

    End Sub

    <DispId(32)>
    ReadOnly Property LastError() As Integer
        Get
            If bUseWrapper Then
                Return oWrapper.LastError
            End If
            Return m_LastErr
        End Get
    End Property

    <DispId(33)>
    ReadOnly Property LastErrorDescription() As String
        Get
            If bUseWrapper Then
                Return oWrapper.LastErrorDescription
            End If
            Return m_LastErrStr
        End Get
    End Property
    ''' <summary>
    ''' Для пакетного генерирования по GUID компонентов и вариантов исполнения требуется знать
    ''' соответствующие коды документов. SEI-9951
    ''' </summary>
    ''' <param name="guidArr">массив строк с GUID компонентов</param>
    ''' <param name="cats">массив строк с вериантами исполнения компонентов. Он не должен быть меньше, чем массив GUID.
    ''' </param>
    ''' <param name="SortBy">используется как правило 0 (DocSortBy.FilePath).
    '''  0    - FilePath - по пути к рабочей папке; 
    '''  1    - PartName - по имени(наименованию) компонента; 
    '''  2    - Priority - по приоритету; 
    '''  3    - Status   - по статусу выпуска
    '''  4    - SourceFilePath  - по пути к основной папке
    '''</param>
    ''' <returns>
    '''возращает двумерный массив строк, большее измерение элементов массива
    '''хранит информацию по одному из документов,
    '''что находится по переданному GUID или не по одному(дубликаты).
    '''В меньшем измерении содержится информация о найденном документе.
    '''Массив отсортирован согласно переданному SortBy аргументу.
    '''Возвращает Nothing, если произошла ошибка.
    ''' </returns>
    ''' <remarks></remarks>
    <DispId(34)>
    Function GetDocByGUID(<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByVal guidArr() As String, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByVal cats() As String, ByVal SortBy As Integer) _
     As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> String(,)

        Dim sSortBy As DocSortBy, ex1 As System.Exception

        Try
            sSortBy = SortBy
        Catch ex As System.Exception
            ex1 = ex
            sSortBy = DocSortBy.FilePath
        End Try
        If bUseWrapper Then
            Try
                Return oWrapper.GetDocByGUID(guidArr, cats, sSortBy.ToString)
            Catch ex As System.Exception
                Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
                SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
            End Try
            Exit Function
        End If

        ensureDBConnect()
        Try
            Return SMAP6.Base.DB.DBDoc.GetDocs(guidArr, cats, sSortBy.ToString)
        Catch ex As System.Exception
            Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
            SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
        End Try
    End Function

    ''' <summary>
    ''' Для пакетного генерирования требуется знать соответствующие коды документов.
    ''' </summary>
    ''' <param name="id">код документа согласно его ID в базах данных.</param>
    ''' <returns>
    ''' возращает массив строк, содержащий информацию о компоненте, только для заданного кода:
    ''' 0 - ID кода, 
    ''' 1 - StandardGUID, 
    ''' 2 - FilePath,
    ''' 3 - PartSourceFilePath,
    ''' 4 - PartName, 
    ''' 5 - PriorityId,
    ''' 6 - Status,
    ''' 7 - CategoryBranch,
    ''' 8 - CategoryNorma, 
    ''' 9 - CategorySpecification.
    ''' </returns>
    ''' <remarks>
    ''' Возвращает пустой массив, если деталь не найдена по переданному номеру.
    ''' </remarks>
    <DispId(35)>
    Function GetDocByID(ByVal id As Integer) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> String()
        If bUseWrapper Then
            Try
                Return oWrapper.GetDocByID(id)
            Catch ex As System.Exception
                Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
                SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
            End Try
            Exit Function
        End If

        ensureDBConnect()
        Dim doc As New SMAP6.Document.DBDocument
        doc.DB_Read(id)
        If doc.ID < 0 Then
            Dim res(-1) As String
            Return res
        End If
        Dim Cat As New SMAP6.Document.Category, ret() As String
        Cat.DB_Load_Cat(doc.ID_Cat)
        ret = GetStringFromDoc(doc, Cat, True)
        Return ret
    End Function
    ''' <summary>
    ''' информация о документе, из которого был сгенерирован файл
    ''' </summary>
    ''' <param name="filePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(44)>
    Function FindOriginDoc(ByVal filePath As String) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> String()

        If bUseWrapper Then
            Try
                Return oWrapper.FindOriginDoc(filePath)
            Catch ex As System.Exception
                Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
                SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
            End Try
            Exit Function
        End If

        ensureDBConnect()
        Dim doc As SMAP6.Document.DBDocument
        Try
            doc = SMAP6.PartFinderLib.PFCore.FindDocument(SMAP6.Document.StdDocument.GetStdDocFromStream(filePath))
        Catch ex As System.Exception
            Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
            SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
            Dim res(-1) As String
            Return res
        End Try
        If doc Is Nothing OrElse doc.ID < 0 Then
            Dim res(-1) As String
            Return res
        End If
        Dim cat As New SMAP6.Document.Category, ret() As String
        cat.DB_Load_Cat(doc.ID_Cat)
        ret = GetStringFromDoc(doc, cat, False)
        Return ret
    End Function

    ''' <summary>
    ''' Возвращает двумерный массив с информацией по свойствам детали.
    ''' </summary>
    ''' <param name="id">Код документа согласно его ID в базах данных.</param>
    ''' <returns>
    ''' Информация по одному свойству передается следующим образом:
    ''' 0 - GUID 
    ''' 1 - Name, 
    ''' 2 - StrValue, 
    ''' 3 - NumValue[0],
    ''' 4 - NumValue[1],
    ''' 5 - PropType,
    ''' 6 - для SmapVariable имя переменной.
    ''' </returns>
    ''' <remarks></remarks>
    <DispId(39)>
    Function GetDocPropsByID(ByVal id As Integer) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> String(,)

        If bUseWrapper Then
            Try
                Return oWrapper.GetDocPropsByID(id)
            Catch ex As System.Exception
                Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
                SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
            End Try
            Exit Function
        End If
        ensureDBConnect()
        Dim doc As New SMAP6.Document.DBDocument
        If id < 0 Then
            Dim res(-1, -1) As String
            Return res
        End If
        doc.DB_Read(id)
        If doc.ID < 0 Then
            Dim res(-1, -1) As String
            Return res
        End If
        doc.DB_ReadAll()
        'GUID, Name, StrValue, NumVal(0), NumVal(1), SmapTyp, Variable

        Dim count As Integer = System.Enum.GetValues(GetType(PropAttrIndex)).Length - 1
        Dim res1(count, 9) As String
        Dim ind As Integer
        For Each twin As SMAP6.Base.PropValTwin In doc.Properties
            If (ind > res1.GetUpperBound(1)) Then
                ReDim Preserve res1(count, (ind * 2 - 1))
            End If
            res1(0, ind) = twin.GUIDprop
            res1(1, ind) = twin.Name
            res1(2, ind) = twin.strVal
            res1(3, ind) = Convert.ToString(twin.numVal(0), System.Globalization.CultureInfo.InvariantCulture)
            res1(4, ind) = Convert.ToString(twin.numVal(1), System.Globalization.CultureInfo.InvariantCulture)
            res1(5, ind) = Convert.ToString(CInt(twin.SmapTyp), System.Globalization.CultureInfo.InvariantCulture)
            If twin.SmapTyp = PROP_CLASS.SMAPVAR Then
                res1(6, ind) = SMAP6.Document.DBCache.CatProp.Item(doc.ID_Cat, twin.Id_prop).Variable
            End If
            ind += 1
        Next twin

        ReDim Preserve res1(count, ind - 1)
        Return res1

    End Function
#End Region

#Region "TeamCenter functions"
    Enum TC_RESULT
        FOUND
        NO_STREAM
        NOT_IN_DB
        NOT_GENERATED
        NO_TC_ID
    End Enum

    ''' <summary>
    ''' Возвращает тройку ID документов из TeamCenter по передаваемому пути к файлу.
    ''' Если файл не является сгенерированной деталью, возвращается NO_STREAM.
    ''' Если деталь не найдена в базе, возвращается NOT_IN_DB.
    ''' Если файл не найден, то возвращается NOT_GENERATED.
    ''' FOUND, если найден, и информация будет сохранена в параметры по ссылке;
    ''' если информация не будет найдена, то NO_TC_ID.
    ''' функция переделана SEI-9947
    ''' </summary>
    ''' <param name="path"></param>
    ''' <param name="ItemID"></param>
    ''' <param name="RevID"></param>
    ''' <param name="ItemName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(37)>
    Function GetTeamCenterID(ByVal path As String, ByRef ItemID As String, ByRef RevID As String, ByRef ItemName As String) As TC_RESULT
        If bUseWrapper Then
            Try
                Return oWrapper.GetTeamCenterID(path, ItemID, RevID, ItemName)
            Catch ex As System.Exception
                Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
                SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
                Return TC_RESULT.NO_TC_ID
            End Try
        End If
        ensureDBConnect()
        Dim info As New SMAPInfo
        Try
            info.Read(SMAP6.Base.FileServer.DownloadForRead(path), True, False, False)
        Catch ex As System.Exception
            Return TC_RESULT.NO_STREAM
        End Try
        If info.nStreamType <> STREAM_TYPE.SINGLESTREAM Then
            Return TC_RESULT.NO_STREAM
        End If
        Dim docID As Integer
        docID = -1
        Try
            docID = SMAP6.Base.DB.DBDoc.Get_DocID_By_GUIDVer(New SMAP6.Base.GUIDVer(info.ss.SD.guidPart, New AlleVia.Common.SmapVersion(info.ss.SH.strPartVersion)))
        Catch ex As Exception
            Return TC_RESULT.NOT_IN_DB
        End Try
        If docID < 0 Then
            Return TC_RESULT.NOT_IN_DB
        End If
        Dim doc As New SMAP6.Document.DBDocument
        doc.DB_Read(docID)
        Dim locPrt As String = SMAP6.Base.FileServer.GetLocalPath(doc.FilePath)
        If Not SMAP6.Base.FileServer.FileExists(locPrt) Then
            Return TC_RESULT.NOT_GENERATED
        End If
        Try
            Dim pm As New SMAP6.Document.PropMan
            SMAP6.Base.Cad.CadServer.CADMan.ReadAllProps(pm, locPrt, True, True)
            ItemID = pm.Cad(CAD_ID.strDocumentNumber)
            RevID = pm.Cad(CAD_ID.strRevisionNumber)
            ItemName = pm.Cad(CAD_ID.strDescription)
        Catch ex As System.Exception
            Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
            SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
            Return TC_RESULT.NO_TC_ID
        End Try
        If Len(ItemID) = 0 Or Len(RevID) = 0 Or Len(ItemName) = 0 Then
            Return TC_RESULT.NO_TC_ID
        End If
        Return TC_RESULT.FOUND
    End Function

#End Region 'TeamCenter functions

#Region "IsStandardPart"

    Enum SP_RESULT
        NOT_STANDARD
        MULTI_PART
        GENERATED_PART
    End Enum
    ''' <summary>
    ''' SEI-9950
    ''' Сообщает, является ли деталь типовой,
    ''' сгенерированной или нетиповой деталью
    ''' </summary>
    ''' <param name="FullFilePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(38)>
    Public Function IsStandardPart(ByVal FullFilePath As String) As SP_RESULT
        Try
            Dim st As New AlleVia.Common.Streams.SMAPInfo
            st.Read(SMAP6.Base.FileServer.DownloadForRead(FullFilePath), True, True, False)
            Select Case st.nStreamType
                Case AlleVia.Common.Streams.STREAM_TYPE.SINGLESTREAM
                    Return SP_RESULT.GENERATED_PART
                Case AlleVia.Common.Streams.STREAM_TYPE.MULTISTREAM
                    Return SP_RESULT.MULTI_PART
            End Select
        Catch ex As System.Exception
            Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
            SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
        End Try
        Return SP_RESULT.NOT_STANDARD
    End Function
#End Region

#Region "One time License and GUID aggregating"
    Private lm As New SMAP6.Base.MemoryLogMan

    <DispId(45)>
    Function AssignCharGUID(
                            <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByVal names() As String,
                            <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_INT)> ByVal langs() As Integer,
                            ByVal nPropClass As Integer,
                            ByVal nUnitClass As Integer,
                            ByRef guidChar As String) As Boolean

        ensureDBConnect()
        SMAP6.Base.SharedLogBase.lm = lm
        Return SMAP6.GUIDS.DataGuide.dg.AssignCharGUID(names, langs, CType(nPropClass, AlleVia.Common.Streams.PROP_CLASS), CType(nUnitClass, AlleVia.Common.Streams.UNIT_CLASS), guidChar)
    End Function

    <DispId(46)>
    Function AssignCatGUID(
                            <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByVal names() As String,
                            <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_INT)> ByVal langs() As Integer,
                            <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> ByVal guidChar() As String,
                            partVer As Integer,
                           ByRef guidCat As String) As Boolean
        ensureDBConnect()
        SMAP6.Base.SharedLogBase.lm = lm
        Return SMAP6.GUIDS.DataGuide.dg.AssignCatGUID(names, langs, guidChar, partVer, guidCat)
    End Function

    <DispId(47)>
    Function AssignPartGUID(
                           guidCat As String,
                           partVer As Integer,
                           ByRef guidPart As String) As Boolean
        ensureDBConnect()
        SMAP6.Base.SharedLogBase.lm = lm
        Return SMAP6.GUIDS.DataGuide.dg.AssignPartGUID(guidCat, partVer, guidPart)
    End Function

    <DispId(48)>
    Function AssignPropGUID(
                           ByVal strName As String,
                           ByVal nPropClass As Integer,
                           ByRef guidCustom As String) As Boolean
        ensureDBConnect()

        Return SMAP6.GUIDS.DataGuide.dg.AssignCustomGUID(strName, guidCustom)

    End Function
#End Region

#Region "HighPrecedence object aggregating"
    Private multiPartCache As New Dictionary(Of String, UGSMultiPart)

    <DispId(49)>
    Sub FinishRegisterFile(localPath As String)
        If bUseWrapper AndAlso multiPartCache.ContainsKey(localPath) Then
            FinishMultiPart(localPath)
        End If
    End Sub

    ''' <summary>
    ''' Allows to create a single register object
    ''' </summary>
    ''' <param name="localPath">Path to object source in Working Folder</param>
    ''' <param name="variant">Guid.Empty for a single part</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(50)>
    Function RegisterFile(localPath As String, [variant] As Guid) As Boolean

        If Not bUseWrapper Then Return False
        ensureDBConnect()
        Dim doc As UGSDocument = Nothing
        If [variant].Equals(Guid.Empty) Then 'always for current language
            doc = CreateSinglePart(localPath)
        Else
            Dim part As UGSMultiPart = AcquireMultiPart(localPath)
            If part IsNot Nothing AndAlso part.Contains([variant]) Then
                doc = part([variant])
            End If
        End If
        Return SynchronizeDocument(doc)

    End Function

    <DispId(51)>
    Function UnRegisterFile(guid As Guid) As Boolean
        If Not bUseWrapper Then Return False
        ensureDBConnect()
        Dim guidStr As String = SMAP6.Base.Core.GuidToString(guid)
        Try
            SMAP6.Base.UGS.cs_Remove(guidStr)
            SMAP6.Base.UGS.FW_Remove(guidStr)
            SMAP6.Base.UGS.BC_Remove(guidStr)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function SynchronizeDocument(document As SMAP6.Base.I_Document) As Boolean
        If document Is Nothing Then Return False
        Try
            CType(document, SMAP6.Document.DBDocument).Synchronize()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Private Function CreateSinglePart(localPath As String) As UGSDocument
        Dim doc As UGSDocument
        Try
            Dim ism As New UGSMultiPart
            Dim isGen As Boolean
            ism.ReadSmapInfo(localPath, isGen, False, True, True)
            doc = ism(localPath)
        Catch ex As Exception
            Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
            SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
            Return Nothing
        End Try
        Return doc
    End Function

    ''' <summary>
    ''' simply creates a multimodel object and reads the data
    ''' </summary>
    ''' <param name="localPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AcquireMultiPart(localPath As String) As UGSMultiPart
        If multiPartCache.ContainsKey(localPath) Then Return multiPartCache(localPath)
        Dim part As UGSMultiPart

        Try
            Dim ism As New UGSMultiPart
            Dim isGen As Boolean
            ism.ReadSmapInfo(localPath, isGen, False, False, True)
            multiPartCache.Add(localPath, ism)
            part = ism
        Catch ex As Exception
            Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
            SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
            Return Nothing
        End Try

        Return part
    End Function

    Private Sub FinishMultiPart(localPath As String)
        multiPartCache(localPath).Clear()
        multiPartCache(localPath).Dispose()
        multiPartCache.Remove(localPath)
    End Sub
#End Region
    '''<summary>
    ''' Для пакетной работы по объектам плагинов:
    ''' возвращает полный локальный путь к объекту по его пути в Рабочей папке.
    ''' </summary>
    ''' <param name="filePath">путь любого стандартного объекта в Рабочей папке стандартных объектов.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(41)>
    Shared Function GetLocalPath(ByVal filePath As String) As String
        Return SMAP6.Base.FileServer.GetLocalPath(filePath)
    End Function

    ''' <summary>
    ''' By Design is used to get LaunchX app data *.lnk file PreviewPicturePath Attribute
    ''' </summary>
    ''' <param name="SQL"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DispId(42)>
    Function SelectFromAppDB(ByVal SQL As String) As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)> Object(,)

        If Not SQL.ToLower.StartsWith("select") Then Return Nothing
        ' Only a query: a statement that writes or runs code is refused, whatever separates its
        ' words.
        If System.Text.RegularExpressions.Regex.IsMatch(SQL, "\b(update|insert|create|delete|drop|alter|truncate|merge|into|exec|execute|grant|revoke|deny|backup|restore|dbcc|shutdown|kill)\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase) OrElse
            SQL.ToLower.Contains("alanguage") OrElse
            SQL.ToLower.Contains("catdefault") OrElse
            SQL.ToLower.Contains("categories") OrElse
            SQL.ToLower.Contains("cats_prop") OrElse
            SQL.ToLower.Contains("documents") OrElse
            SQL.ToLower.Contains("int_vals") OrElse
            SQL.ToLower.Contains("links") OrElse
            SQL.ToLower.Contains("lngcat") OrElse
            SQL.ToLower.Contains("lngdoc") OrElse
            SQL.ToLower.Contains("lngprop") OrElse
            SQL.ToLower.Contains("paths") OrElse
            SQL.ToLower.Contains("priority") OrElse
            SQL.ToLower.Contains("prop_vals") OrElse
            SQL.ToLower.Contains("properties") Then Return Nothing

        If bUseWrapper AndAlso Not wrapperIsSmapX Then
            Try
                Return CType(oWrapper.SelectFromAppDB(SQL), Object(,))
            Catch ex As System.Exception
                Dim DebugErrorMsg As String = "PFCOM:Exception [" & ex.ToString & "]"
                SMAP6.Base.ErrorLog.DefaultLog(DebugErrorMsg, SMAP6.Base.ErrorLog.LogType.Debug)
            End Try
            Exit Function
        End If

        ensureDBConnect()

        Dim dt As System.Data.DataTable = Nothing
        If Not SMAP6.Base.DB.Administrative.RunSQLQuery(SQL, dt) OrElse dt Is Nothing Then
            Return Nothing
        End If
        Dim iRow As Integer = dt.Rows.Count - 1
        Dim iCol As Integer = dt.Columns.Count - 1
        Dim res(iRow, iCol) As Object
        For i As Integer = 0 To iRow
            Dim row As System.Data.DataRow = dt.Rows(i)
            For ic As Integer = 0 To iCol
                res(i, ic) = row.Item(ic)
            Next
        Next
        Return res
    End Function

End Class
