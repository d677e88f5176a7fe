' Writes document properties back to their storage and creates documents of mixed kinds. getNew
' picks a StdDocument or a DBDocument from the category, puts it in the collection and subscribes
' to its ID changes. File_WriteProps lets documents that are not in the SD_NEW status write their
' own properties. Documents in the SD_NEW status are grouped by source file: each file is
' downloaded for edit, the property rows of each of its variants are rebuilt, and the file is
' written and uploaded.
Imports AlleVia.Common.Streams
Imports SMAP6.Base

Namespace Document
Public Class MultiDocArray : Inherits DBDocArray
	''' <param name="id_cat">&lt;=0-база данных, 1-стандартный файл</param>
    Public Overrides Function getNew(ByVal id_cat As Integer) As I_SMAPDocument
        Dim rdoc As I_SMAPDocument = Nothing
        ' A positive category gives a StdDocument and zero or a negative one gives a DBDocument:
        ' id_cat 1 gives StdDocument and -3 gives DBDocument. Each document shares this array's
        ' Properties.
        Select Case id_cat
            Case Is > 0
                rdoc = New StdDocument(CType(Me.Properties, I_PropArray))
            Case Is = 0
                rdoc = New DBDocument(CType(Me.Properties, I_PropArray))
            Case Is < 0
                rdoc = New DBDocument(CType(Me.Properties, I_PropArray))
        End Select
        InnerAdd(rdoc)
        ' The document is already stored by InnerAdd before OnDocIDChanged is attached to its
        ' ID_Changed event.
        AddHandler rdoc.ID_Changed, AddressOf OnDocIDChanged
        Return rdoc
    End Function

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal online As Boolean)
        MyBase.New(online)
    End Sub

#Region "File Specific Part"
    Public Sub File_WriteProps()
		' список объектов которые следует обновить
        Dim lobj As New Collection
        ' список файлов
        Dim liFiles As New Collection
		'' начнем со сбора объектов
		For Each kvp As DictionaryEntry In Me
            Dim odoc As I_Document = CType(kvp.Value, I_Document)
            Select Case odoc.StatusID
                ' SD_NEW documents are held back and cast to StdDocument, while every other
                ' document is cast to FileDocument, and either cast throws InvalidCastException
                ' for any other type.
                Case STATUS.SD_NEW ' специальное состояние объекта; fUpload=False
                    lobj.Add(odoc)
                    '' список файлов которые следует обновить
                    Dim lFN As String = CType(odoc, StdDocument).SourceFP
                    ' Each path is also its own key, so a file shared by several variants is
                    ' processed once.
                    If Not liFiles.Contains(lFN) Then
                        liFiles.Add(lFN, lFN)
                    End If
                Case Else
                    CType(odoc, FileDocument).File_WriteProps()
            End Select
        Next
        For Each str As String In liFiles
            ' A failure on one file shows a message and moves on to the next file without
            ' uploading it.
            Try
                If FileServer.IsLocked(str) Then Throw New AccessDeniedException(str)
                Dim fn As String = FileServer.DownloadForEdit(str)
                Dim smi As AlleVia.Common.Streams.SMAPInfo = New AlleVia.Common.Streams.SMAPInfo
                smi.Read(fn, True, True, False)
                Dim pm As New PropMan
                pm.ReadFile(fn)
                For Each vd As StdDocument In lobj
                    If vd.SourceFP <> str Then Continue For
                    Dim dv As New DataView(smi.gs.gds.Props)
                    dv.RowFilter = "idVariant = " & vd.VariantID
                    ' Rows are deleted from the end, since each deletion shifts the later indexes
                    ' of the view.
                    For nRow As Integer = dv.Count - 1 To 0 Step -1 ' удаление всех свойств варианта
                        dv.Delete(nRow)
                    Next
                    dv.Dispose()
                    Dim icnt As Integer = 0
                    For Each pt As PropValTwin In vd.Properties
                        If (pt.SmapTyp = PROP_CLASS.CUSTOM) Or (pt.SmapTyp = PROP_CLASS.CAD) Or (pt.SmapTyp = PROP_CLASS.STANDARD) Then
                            ' пробуем найти это свойство-значение
                            Dim fhas As Boolean = True
                            ' A property gets a row only when pm has no entry for its Id_prop or
                            ' holds a different string. pm has id 5 = "A": a value "A" is skipped
                            ' and "B" is added.
                            If Not pm.Has(pt.Id_prop) Then
                                fhas = False
                            Else
                                If Not pm(pt.Id_prop).StrVal = pt.strVal Then
                                    fhas = False
                                End If
                            End If
                            If Not fhas Then
                                ' A CUSTOM property is stored by name with id 0, a CAD property
                                ' with its id measured from Core.PropCadStart, and a STANDARD
                                ' property with its own Id_prop.
                                Select Case pt.SmapTyp
                                    Case PROP_CLASS.CUSTOM
                                        smi.gs.gds.Props.AddPropsRow(icnt, vd.VariantID, CInt(pt.SmapTyp), 0, pt.Name, pt.strVal)
                                    Case PROP_CLASS.CAD
                                        smi.gs.gds.Props.AddPropsRow(icnt, vd.VariantID, CInt(pt.SmapTyp), pt.Id_prop - Core.PropCadStart, "", pt.strVal)
                                    Case PROP_CLASS.STANDARD
                                        smi.gs.gds.Props.AddPropsRow(icnt, vd.VariantID, CInt(pt.SmapTyp), pt.Id_prop, "", pt.strVal)
                                End Select
                                ' icnt numbers the rows added for the current variant from 0.
                                icnt += 1
                            End If
                        End If
                    Next
                Next
                ' The edited copy is saved locally first so the upload sends the rebuilt property
                ' rows.
                smi.gs.Write(fn)
                FileServer.UploadAfterEdit(str, False, Nothing)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, LogMan.strApp)
            End Try
        Next
	End Sub
#End Region
End Class
End Namespace
