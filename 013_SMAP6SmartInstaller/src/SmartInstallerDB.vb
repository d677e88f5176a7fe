' Reads category and document records from one or more LocalDB delivery databases and from one
' installed database, which is SQL Server or a Jet file opened through OleDb. It merges them into
' Category objects keyed by branch, each flagged as delivered, installed, updatable, holding
' invalid parts or fully generated. A constructor sets the shared database mode and then NewInit
' runs in order: open connections, read the delivered version, build the categories, and load the
' shared Filenames table. Each Category later fills its Documents on demand through LoadDocs, and
' each Document loads its own change list. The installed connection, the mode and the Filenames
' table are Shared, so every instance and the nested classes see the same ones.
Imports AlleVia.Common
Imports SE.CORE.Utilities
Imports SE.CORE.Document
Imports SE.CORE.Controls

Imports System.Data.SqlClient
Imports System.Data.OleDb

Imports SMAP6.Base.DB
Imports SMAP6.Utilities

Imports AlleVia.Base

Public Class SmartInstallerDB

#Region " TYPES "
    ''' <summary>
    ''' Holds one category's flags, as computed by the outer class, and its documents. It opens its
    ''' own SqlConnection list, one per delivery database name, and hands that list to every
    ''' Document it builds. The Old* and SetByUser properties are plain stored values with no logic
    ''' in this class.
    ''' </summary>
    Public Class Category
        Private _Branch As String
        Private _GUID As String
        Private _ForUpdate As Boolean
        Private _HasInvalidPart As Boolean
        Private _HasAllPartsGenerated As Boolean
        Private _Installed As Boolean
        Private _Delivered As Boolean
        Private _Documents As Hashtable
        Private _InstallationType As CatToInstal
        Private _OldInstallationType As CatToInstal
        Private _SetByUser As Boolean = False
        Private _OldSetByUser As Boolean = False
        Private _CancelGenerated As Boolean = False
        ''' <summary>
        ''' Holds one connection per delivery path, in the order given to the constructor. They are
        ''' created closed, and DataAdapter.Fill opens and closes a closed connection itself, so
        ''' FillDocs and Document.FillChanges work without an explicit Open.
        ''' </summary>
        Private ddblocalconn As List(Of SqlConnection)


#Region "Destructor"
        ''' <summary>
        ''' Closes and disposes the connections in list order. Any exception is swallowed and ends
        ''' the loop at that point.
        ''' </summary>
        Public Sub Dispose()
            Try
                For i As Integer = 0 To ddblocalconn.Count - 1
                    ddblocalconn(i).Close()
                    ddblocalconn(i).Dispose()
                Next
            Catch ex As Exception

            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Each connection string uses the LocalDB data source from
        ''' Executive.Access.GetLocalDbConnVersion, the catalog name normalized from the path, and
        ''' integrated security. It matches the format ConnectDB uses, so both reach the same
        ''' catalogs. No connection is opened here.
        ''' </summary>
        Public Sub New(ByVal ddbname As List(Of String))
            ddblocalconn = New List(Of SqlConnection)

            For idx As Integer = 0 To ddbname.Count - 1
                ddblocalconn.Add(New SqlConnection(String.Format("Data Source=" & Executive.Access.GetLocalDbConnVersion() & ";Initial Catalog={0};Integrated Security=True", Executive.LocalDbSupport.GetNormalizedNameFromPath(ddbname(idx)))))
            Next
        End Sub

        Public Property Branch() As String
            Get
                Return _Branch
            End Get
            Set(ByVal Value As String)
                _Branch = Value
            End Set
        End Property
        Public Property GUID() As String
            Get
                Return _GUID
            End Get
            Set(ByVal Value As String)
                _GUID = Value
            End Set
        End Property
        Public Property ForUpdate() As Boolean
            Get
                Return _ForUpdate
            End Get
            Set(ByVal Value As Boolean)
                _ForUpdate = Value
            End Set
        End Property
        Public Property HasInvalidPart() As Boolean
            Get
                Return _HasInvalidPart
            End Get
            Set(ByVal Value As Boolean)
                _HasInvalidPart = Value
            End Set
        End Property
        Public Property HasAllPartsGenerated() As Boolean
            Get
                Return _HasAllPartsGenerated
            End Get
            Set(ByVal Value As Boolean)
                _HasAllPartsGenerated = Value
            End Set
        End Property
        Public Property Installed() As Boolean
            Get
                Return _Installed
            End Get
            Set(ByVal Value As Boolean)
                _Installed = Value
            End Set
        End Property
        Public Property Delivered() As Boolean
            Get
                Return _Delivered
            End Get
            Set(ByVal Value As Boolean)
                _Delivered = Value
            End Set
        End Property
        Public Property Documents() As Hashtable
            Get
                Return _Documents
            End Get
            Set(ByVal Value As Hashtable)
                _Documents = Value
            End Set
        End Property
        Public Property InstallationType() As CatToInstal
            Get
                Return _InstallationType
            End Get
            Set(ByVal Value As CatToInstal)
                _InstallationType = Value
            End Set
        End Property
        Public Property OldInstallationType() As CatToInstal
            Get
                Return _OldInstallationType
            End Get
            Set(ByVal Value As CatToInstal)
                _OldInstallationType = Value
            End Set
        End Property
        Public Property SetByUser() As Boolean
            Get
                Return _SetByUser
            End Get
            Set(ByVal Value As Boolean)
                _SetByUser = Value
            End Set
        End Property

        Public Property OldSetByUser() As Boolean
            Get
                Return _OldSetByUser
            End Get
            Set(ByVal Value As Boolean)
                _OldSetByUser = Value
            End Set
        End Property


        Public Property CancelGenerated() As Boolean
            Get
                Return _CancelGenerated
            End Get
            Set(ByVal Value As Boolean)
                _CancelGenerated = Value
            End Set
        End Property

        ''' <summary>
        ''' Replaces Documents with a fresh table from FillDocs. It then collects, waits for
        ''' finalizers and collects again, so that objects finalized by the first pass can be
        ''' reclaimed by the second.
        ''' </summary>
        Public Sub LoadDocs(Optional ByVal ShowProgress As Boolean = True)
            _Documents = FillDocs(ShowProgress)
            GC.Collect(GC.MaxGeneration, GCCollectionMode.Forced)
            GC.WaitForPendingFinalizers()
            GC.Collect(GC.MaxGeneration, GCCollectionMode.Forced)
        End Sub

        ''' <summary>
        ''' Builds a Hashtable keyed by document GUID in two passes: delivered documents from every
        ''' delivery database first, then installed documents from the shared installed connection.
        ''' An installed row whose GUID is already present updates the existing Document instead of
        ''' adding one. A document found in both places therefore ends up with Delivered and
        ''' Installed both True. The progress form is shown only when ShowProgress is True.
        ''' </summary>
        Private Function FillDocs(Optional ByVal ShowProgress As Boolean = True) As Hashtable
            Dim ht As New Hashtable()
            Dim ds As New DataSet()
            ' These are the titles of the two progress phases, looked up by key through the LRS
            ' singleton.
            Dim TitleBagS As String = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("siDDBDocLoad", "#<siDDBDocLoad>")
            Dim TitleBagInstalledS As String = AlleVia.Common.Singleton(Of AlleVia.Common.LRS).Instance("siInstalledDocLoad", "#<siInstalledDocLoad>")
            Dim frmProgr As frmProgress = Nothing

            ' All delivery databases fill the same DataSet without a table name, so their rows
            ' append to one default table, ds.Tables(0). A database whose query raises is skipped
            ' silently.
            For idx As Integer = 0 To ddblocalconn.Count - 1
                Dim sqlComm As New SqlCommand()
                Dim da As New SqlDataAdapter()
                sqlComm.Connection = ddblocalconn(idx)
                sqlComm.CommandText = SelectDocByCatGUIDddb
                ' If(_GUID, String.Empty) sends an empty string when no category GUID is set,
                ' rather than a null parameter value.
                sqlComm.Parameters.AddWithValue("@CatGuid", If(_GUID, String.Empty))
                da.SelectCommand = sqlComm
                Try
                    da.Fill(ds)
                Catch ex As Exception
                End Try
            Next

            ' Tables.Count is 0 only when every fill raised. A query that returns no rows still
            ' adds an empty table.
            If ds.Tables.Count > 0 Then
                If ShowProgress Then
                    frmProgr = New frmProgress(TitleBagS, False, "")
                    ' The progress range is the delivered row count, and the loop reports 1-based
                    ' positions. With 40 rows, the last call reports 40.
                    frmProgr.NumericProgress(TitleBagS, ds.Tables(0).Rows.Count, False)
                    frmProgr.TopMost = True
                    frmProgr.Show()
                End If

                Application.DoEvents()
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    Dim row As DataRow = ds.Tables(0).Rows(i)
                    ' Each Document shares this Category's delivery connections, which its
                    ' FillChanges uses.
                    Dim doc As New Document(ddblocalconn)
                    Dim id_file As Integer = row("id_file")
                    doc.Multiparname = ""
                    If ShowProgress Then
                        frmProgr.ShowProgress(CStr(row("partname")), i + 1)
                    End If

                    ' An id_file of 0 or less skips the lookup, and Multiparname stays empty.
                    ' Otherwise the shared FileNames table filled by GetFilenames is filtered by
                    ' id_file, and the second column of the first match becomes Multiparname. For
                    ' example, id_file 7 builds the filter "id_file= '7'".
                    If id_file > 0 Then
                        If FileNames IsNot Nothing Then
                            Dim expression As String = "id_file= '" & id_file & "'"
                            Dim rows As DataRow() = FileNames.Select(expression)
                            If rows.Length > 0 Then
                                Dim docrow As DataRow = rows.GetValue(0)
                                doc.Multiparname = docrow(1)
                            End If
                        End If
                    End If

                    doc.Partname = row("partname")
                    doc.GUID = row("DocGuid")
                    doc.Delivered = True
                    doc.Installed = False
                    ' FillChanges loads the document's change list and returns True when any
                    ' change has IdChange 100. Such a document is flagged both Invalid and Remove.
                    doc.Invalid = doc.FillChanges
                    If doc.Invalid Then
                        doc.Remove = True
                    End If
                    ' A GUID found in two delivery databases makes Add raise. The exception is
                    ' swallowed, so the first occurrence is kept.
                    Try
                        ht.Add(doc.GUID, doc)
                    Catch ex As Exception
                    End Try
                Next
            End If

            ' In the second pass the installed database is queried through the provider-neutral
            ' interfaces: OleDb types in Access mode, SqlClient otherwise. The parameter is built
            ' with CreateParameter so that both providers accept it.
            ds = New DataSet()
            Dim sqlComm1 As System.Data.IDbCommand
            Dim da1 As System.Data.IDbDataAdapter
            If Active_DB = SmartInstallerDB.ActiveDB.Access Then
                sqlComm1 = New OleDbCommand()
                da1 = New OleDbDataAdapter()
            Else
                sqlComm1 = New SqlCommand()
                da1 = New SqlClient.SqlDataAdapter()
            End If
            sqlComm1.Connection = SmartInstallerDB._ConnInstalled
            ' The first query joins lngDoc. If it raises, ds keeps no table and the fallback below
            ' runs the query without that join.
            sqlComm1.CommandText = SelectDocByCatGUIDugs
            Dim prm1 As IDbDataParameter = sqlComm1.CreateParameter()
            prm1.ParameterName = "@CatGuid"
            prm1.Value = If(_GUID, String.Empty)
            sqlComm1.Parameters.Add(prm1)
            da1.SelectCommand = sqlComm1
            Try
                da1.Fill(ds)
            Catch ex As Exception

            End Try
            ' The fallback runs only when the first query produced no table at all. A successful
            ' query that returns zero rows does not trigger it.
            If ds.Tables.Count = 0 Then
                ds = New DataSet()
                Dim sqlComm2 As System.Data.IDbCommand
                Dim da2 As System.Data.IDbDataAdapter
                If Active_DB = SmartInstallerDB.ActiveDB.Access Then
                    sqlComm2 = New OleDbCommand()
                    da2 = New OleDbDataAdapter()
                Else
                    sqlComm2 = New SqlCommand()
                    da2 = New SqlClient.SqlDataAdapter()
                End If
                sqlComm2.Connection = SmartInstallerDB._ConnInstalled
                sqlComm2.CommandText = SelectDocByCatGUIDeds
                Dim prm2 As IDbDataParameter = sqlComm2.CreateParameter()
                prm2.ParameterName = "@CatGuid"
                prm2.Value = If(_GUID, String.Empty)
                sqlComm2.Parameters.Add(prm2)
                da2.SelectCommand = sqlComm2
                Try
                    da2.Fill(ds)
                Catch ex As Exception

                End Try
            End If

            If ds.Tables.Count > 0 Then
                If ShowProgress Then
                    ' The delivery-phase progress form is disposed and replaced by one titled for
                    ' the installed phase, with the installed row count as its range.
                    frmProgr.Dispose()
                    frmProgr = New frmProgress(TitleBagInstalledS, False, "")
                    frmProgr.NumericProgress(TitleBagInstalledS, ds.Tables(0).Rows.Count, False)
                    frmProgr.TopMost = True
                    frmProgr.Show()
                End If

                Application.DoEvents()
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    Dim row As DataRow = ds.Tables(0).Rows(i)

                    Dim doc As New Document(ddblocalconn)
                    doc.Partname = row("PartName")
                    doc.GUID = row("DocGuid")

                    ' Generated becomes True only when Status converts to 1. A null or non-numeric
                    ' Status leaves it False.
                    doc.Generated = False
                    Try
                        If CInt(row("Status")) = 1 Then
                            doc.Generated = True
                        End If
                    Catch ex As Exception

                    End Try

                    If ShowProgress Then
                        frmProgr.ShowProgress(doc.Partname, i + 1)
                    End If


                    ' DocVersion holds the integer version. When it is unreadable or 0, its text is
                    ' converted as a dotted version instead; an empty one stays 0.
                    Dim docVersion As Integer
                    docVersion = 0
                    Try
                        docVersion = row("DocVersion")
                    Catch ex As Exception

                    End Try
                    ' For example, a stored 42 is used as is. A text such as "3.1.2" fails the
                    ' integer conversion, leaving 0, and is then parsed by SmapVersion.
                    If docVersion = 0 AndAlso row("DocVersion").ToString.Length > 0 Then
                        docVersion = New SmapVersion(CStr(row("DocVersion"))).ToInteger
                    End If

                    doc.VersionInstalled = docVersion
                    doc.Delivered = False
                    doc.Installed = True
                    Try
                        ' When SourceFilePath is "#" or the document is generated, FilePath
                        ' becomes the installed path; otherwise SourceFilePath does. A null
                        ' SourceFilePath makes the string conversion raise, and InstalledMultipar
                        ' stays unset.
                        Dim multiparname As String = row("SourceFilePath")
                        If multiparname = "#" OrElse doc.Generated Then
                            doc.InstalledMultipar = row("FilePath")
                        Else
                            doc.InstalledMultipar = multiparname
                        End If
                    Catch ex As Exception
                    End Try
                    ' Add raises when the GUID is already present, either from the delivery pass
                    ' or from an earlier installed row; the lngDoc join can return one row per
                    ' language. The catch then merges this row into the existing Document instead.
                    ' It does not touch that Document's Delivered flag.
                    Try
                        ht.Add(doc.GUID, doc)
                    Catch ex As Exception
                        Dim docInMem As Document = ht(doc.GUID)
                        Dim docVersionMem As Integer
                        docVersionMem = 0
                        ' The version is derived again exactly as above, so the merged Document
                        ' receives the same integer a fresh one would.
                        Try
                            docVersionMem = row("DocVersion")
                        Catch ex2 As Exception
                        End Try

                        If docVersionMem = 0 AndAlso row("DocVersion").ToString.Length > 0 Then
                            docVersionMem = New SmapVersion(CStr(row("DocVersion"))).ToInteger
                        End If

                        'ovde smo, single pat ima vise dokumenata, proveravamo GUID-ove i prekopiramo sa pravo putanjom u ht tabelu.
                        Try
                            Dim multiparnameMem As String = row("SourceFilePath")
                            ' This test reads Generated from the Document just built for the
                            ' current row, not from the stored one.
                            If multiparnameMem = "#" OrElse doc.Generated Then
                                docInMem.InstalledMultipar = row("FilePath")
                            Else
                                docInMem.InstalledMultipar = multiparnameMem
                            End If
                        Catch ex4 As Exception

                        End Try
                        Try
                            If CInt(row("Status")) = 1 Then
                                ' Generated on the stored Document is only ever raised here, never
                                ' cleared. One generated row among several is enough to keep it
                                ' True.
                                docInMem.Generated = True
                            End If
                        Catch ex3 As Exception
                        End Try
                        ' The version of each later duplicate row overwrites the earlier one, so
                        ' the last row read decides VersionInstalled.
                        docInMem.VersionInstalled = docVersionMem
                        docInMem.Installed = True

                    End Try
                Next
            End If
            ' frmProgr stays Nothing when neither pass produced a table, so it is only disposed
            ' when a form was created.
            If ShowProgress Then
                If Not frmProgr Is Nothing Then
                    frmProgr.Dispose()
                End If
            End If
            Return ht
        End Function

    End Class

    Public Enum DocToInstall
        Add
        Update
        Remove
        NoChange
    End Enum

    ''' <summary>
    ''' The members take default ordinals counted from 0, which makes UpdateNew 6. Category stores
    ''' both a current and a previous value of this type.
    ''' </summary>
    Public Enum CatToInstal
        Update '0
        UpdateAdd
        Add
        Remove
        NoChange
        NoChangeForGenerated '5
        UpdateNew
    End Enum

    ''' <summary>
    ''' Only Access changes which command types are used: every check compares against Access, so
    ''' LocalDb and SqlServer both use SqlClient. ConnectDB builds a SQL Server connection only for
    ''' SqlServer; any other value, LocalDb included, opens the Jet file.
    ''' </summary>
    Public Enum ActiveDB
        LocalDb
        SqlServer
        Access
    End Enum


#Region " DOC AND CHANGES CLASS"
    ''' <summary>
    ''' Holds one document's delivery and installed state. It keeps a reference to its owner's
    ''' delivery connection list, which only FillChanges uses.
    ''' </summary>
    Public Class Document
        Private _Partname As String
        Private _Multiparname As String
        Private _InstalledMultipar As String
        Private _GUID As String
        Private _CategoryGUID As String
        Private _Installed As Boolean
        Private _Generated As Boolean = False
        Private _Delivered As Boolean
        Private _Add As Boolean = False
        Private _Remove As Boolean = False
        Private _VersionInstalled As Integer = 0
        Private _Changes As Collection
        Private _Invalid As Boolean = False
        Private _ConnDeliveryDoc As List(Of SqlConnection)

        ''' <summary>
        ''' The list is stored by reference, so closing the owner's connections affects this
        ''' Document as well.
        ''' </summary>
        Public Sub New(ByVal ConnDelivery As List(Of SqlConnection))
            _ConnDeliveryDoc = ConnDelivery
        End Sub


        Public Property Partname() As String
            Get
                Return _Partname
            End Get
            Set(ByVal Value As String)
                _Partname = Value
            End Set
        End Property

        Public Property Multiparname() As String
            Get
                Return _Multiparname
            End Get
            Set(ByVal Value As String)
                _Multiparname = Value
            End Set
        End Property

        Public Property InstalledMultipar() As String
            Get
                Return _InstalledMultipar
            End Get
            Set(ByVal value As String)
                _InstalledMultipar = value
            End Set
        End Property

        Public Property GUID() As String
            Get
                Return _GUID
            End Get
            Set(ByVal Value As String)
                _GUID = Value
            End Set
        End Property
        Public Property CategoryGUID() As String
            Get
                Return _CategoryGUID
            End Get
            Set(ByVal Value As String)
                _CategoryGUID = Value
            End Set
        End Property
        Public Property Installed() As Boolean
            Get
                Return _Installed
            End Get
            Set(ByVal Value As Boolean)
                _Installed = Value
            End Set
        End Property
        Public Property Generated() As Boolean
            Get
                Return _Generated
            End Get
            Set(ByVal Value As Boolean)
                _Generated = Value
            End Set
        End Property
        Public Property Delivered() As Boolean
            Get
                Return _Delivered
            End Get
            Set(ByVal Value As Boolean)
                _Delivered = Value
            End Set
        End Property
        Public Property Add() As Boolean
            Get
                Return _Add
            End Get
            Set(ByVal Value As Boolean)
                _Add = Value
            End Set
        End Property
        Public Property Remove() As Boolean
            Get
                Return _Remove
            End Get
            Set(ByVal Value As Boolean)
                _Remove = Value
            End Set
        End Property
        Public Property VersionInstalled() As Integer
            Get
                Return _VersionInstalled
            End Get
            Set(ByVal Value As Integer)
                _VersionInstalled = Value
            End Set
        End Property
        Public Property Changes() As Collection
            Get
                Return _Changes
            End Get
            Set(ByVal Value As Collection)
                _Changes = Value
            End Set
        End Property
        Public Property Invalid() As Boolean
            Get
                Return _Invalid
            End Get
            Set(ByVal Value As Boolean)
                _Invalid = Value
            End Set
        End Property

        ''' <summary>
        ''' Runs SelectChanges against each delivery connection, with all rows appending to one
        ''' table. It builds a Change per row into a new Collection assigned to Changes. It returns
        ''' True if any row's IdChange is 100.
        ''' </summary>
        Public Function FillChanges() As Boolean
            Dim t1 As DateTime
            t1 = Now
            Dim x As TimeSpan
            x = Now - t1
            Dim HasInvalid As Boolean = False
            Dim coll As New Collection
            Dim ds As New DataSet()
            Dim sqlComm As New SqlCommand()
            Dim da As New SqlDataAdapter()
            x = Now - t1
            ' The parameter is added once, before the loop. Only the connection changes between
            ' databases, so the same command and value are reused.
            sqlComm.Parameters.AddWithValue("@DocGuid", If(_GUID, String.Empty))
            For idx As Integer = 0 To _ConnDeliveryDoc.Count - 1
                sqlComm.Connection = _ConnDeliveryDoc(idx)
                sqlComm.CommandText = SelectChanges
                da.SelectCommand = sqlComm
                Try
                    da.Fill(ds)
                Catch ex As Exception

                End Try
            Next
            x = Now - t1


            If ds.Tables.Count > 0 Then
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    Dim row As DataRow = ds.Tables(0).Rows(i)
                    Dim change As New Change()
                    change.Description = row("Description")
                    change.Priority = row("Priority")



                    ' Description, Priority and Version are converted outside any Try, so a null
                    ' in one of them raises out of FillChanges.
                    change.Version = New SmapVersion(CInt(row("Version")))
                    Try
                        ' IdChange is converted to Byte. A null or a value above 255 raises and is
                        ' swallowed, so such a row never sets HasInvalid.
                        Dim idchange As Byte = row("IdChange")
                        If idchange = 100 Then
                            HasInvalid = True
                        End If
                    Catch ex As Exception
                    End Try

                    Try
                        coll.Add(change)
                    Catch ex As Exception
                    End Try
                Next
            End If
            x = Now - t1
            _Changes = coll
            Return HasInvalid
        End Function

    End Class
    ''' <summary>
    ''' Holds one entry of a document's change list: its priority, description and SmapVersion.
    ''' </summary>
    Public Class Change
        Private _Priority As Byte
        Private _Description As String
        Private _Version As SmapVersion
        Public Property Priority() As Byte
            Get
                Return _Priority
            End Get
            Set(ByVal Value As Byte)
                _Priority = Value
            End Set
        End Property
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property
        Public Property Version() As SmapVersion
            Get
                Return _Version
            End Get
            Set(ByVal Value As SmapVersion)
                _Version = Value
            End Set
        End Property
    End Class
#End Region 'DOC AND CHANGES CLASS
#End Region 'TYPES

#Region " CONSTS "
    Private Const SelectCat As String = "SELECT * FROM Categories"

    ''' <summary>
    ''' Lists the delivered documents of one category, joined to PartNames for the part name.
    ''' DocVersion here comes from Documents.version.
    ''' </summary>
    Private Const SelectDocByCatGUIDddb As String = "SELECT id_file, Partname, Documents.aguid as DocGuid, Documents.version as DocVersion " & _
        " FROM Documents, Categories, PartNames WHERE Documents.id_cat = Categories.id_cat AND " & _
        " Documents.id_part = PartNames.id_part and Categories.aGUID=@CatGuid"
    ''' <summary>
    ''' Is the installed-database fallback without the lngDoc join. It also returns id_file.
    ''' </summary>
    Private Const SelectDocByCatGUIDeds As String = "SELECT id_file, Partname, Documents.aguid as DocGuid, Documents.version as DocVersion, SourceFilePath, FilePath, Status FROM Documents, Categories WHERE Documents.id_cat = Categories.id_cat AND Categories.aGUID=@CatGuid"
    ''' <summary>
    ''' Joins lngDoc, so a document with several lngDoc rows comes back once per row. FillDocs
    ''' merges those rows by GUID.
    ''' </summary>
    Private Const SelectDocByCatGUIDugs As String = "SELECT Partname, Documents.aGUID as DocGuid, Documents.version as DocVersion, SourceFilePath, FilePath, Status, id_lang" & _
        " FROM Documents, Categories, lngDoc WHERE Documents.id_cat = Categories.id_cat AND " & _
        "lngDoc.id_doc = Documents.id_doc AND Categories.aGUID=@CatGuid"

    ''' <summary>
    ''' FillDeliveredVersion reads this single value from each delivery database.
    ''' </summary>
    Private Const SelectDeliveredVersion As String = "SELECT Version FROM DBconfig"
    ''' <summary>
    ''' Returns one row per change recorded for the document with the given GUID, together with the
    ''' change's list entry.
    ''' </summary>
    Private Const SelectChanges As String = _
        "SELECT ChangeList.Description as Description, ChangeList.Priority as Priority, Changes.Version as Version, ChangeList.ID_change as IdChange " & _
        "FROM Documents, Changes, ChangeList WHERE " & _
        "Changes.id_doc = Documents.id_doc AND Changes.id_change = ChangeList.ID_change AND Documents.aGUID=@DocGuid"

    'Changes for all docs
    Private Const SelectChangesNew As String = "SELECT ChangeList.Description as Description, ChangeList.Priority as Priority, Changes.Version as Version, ChangeList.ID_change as IdChange, Documents.aGUID as aGUID FROM Documents, Changes, ChangeList WHERE Changes.id_doc = Documents.id_doc AND Changes.id_change = ChangeList.ID_change"
    Private Const SelectAllDocs As String = "SELECT * FROM Documents"


    ''' <summary>
    ''' Counts the documents whose version equals the highest version in the table. NewDocsCount
    ''' uses it.
    ''' </summary>
    Private Const SelectChangedDocs As String = "SELECT count(d.id_doc) cnt FROM Documents d where d.version = (Select max(d1.version) from Documents d1)"

    ''' <summary>
    ''' Uses LIKE, so any wildcards must already be in the caller's text. Rows are ordered by
    ''' category id and then file id.
    ''' </summary>
    Private Const SelectDocByPartName As String = "SELECT id_file, Partname, Documents.aguid as DocGuid, Documents.version as DocVersion, Documents.id_cat, Categories.aguid as CatGuid FROM Documents, Categories, PartNames WHERE Documents.id_cat = Categories.id_cat AND Documents.id_part = PartNames.id_part and PartNames.partname LIKE @PartName ORDER BY id_cat, id_file"

    Private Const UGSDB As String = "StandardParts.mdb"
#End Region 'CONSTS

#Region " INSTANCE VARIABLES "
    ''' <summary>
    ''' Keyed by branch, not by GUID. CreateCategories keeps the first category it meets for each
    ''' branch.
    ''' </summary>
    Private _Categories As New Hashtable
    Private _DeliveryDBPath As List(Of String)
    Private _OldDBPath As String

    ''' <summary>
    ''' Shared, so the most recently constructed instance sets the mode for all of them, including
    ''' Category.FillDocs.
    ''' </summary>
    Private Shared Active_DB As ActiveDB = ActiveDB.LocalDb

    Private _ConnDelivery As List(Of SqlConnection)
    ''' <summary>
    ''' One installed connection is shared by every instance. A second construction replaces it.
    ''' </summary>
    Private Shared _ConnInstalled As System.Data.IDbConnection

    Private _Add As New Collection
    Private _Remove As New Collection
    Private _Update As New Collection

    'SQL SERVER PARAMETERS
    Private _DBServer As String
    Private _DBName As String
    Private _DBUser As String
    Private _DBPwd As String

    Private _EmptyDBOrFreeContent As Boolean = False

    ''' <summary>
    ''' -1 means the count has not been computed yet; see AllDocsCount.
    ''' </summary>
    Private _AllDocsCount As Integer = -1

    Private _DeliveredVersion As SmapVersion

    ''' <summary>
    ''' Shared tables. GetFilenames appends to FileNames, Category.FillDocs reads it, and Dispose
    ''' clears both.
    ''' </summary>
    Private Shared FileNames As DataTable
    Private Shared DocChanges As DataTable
#End Region 'INSTANCE VARIABLES

#Region " CONSTRUCTOR "

#Region " ACCESS "
    Public Sub New(ByVal DeliveryDB As List(Of String), ByVal OldDB As String)

        ' Setting the mode before NewInit is what makes ConnectDB and the fill methods choose
        ' OleDb.
        _DeliveryDBPath = DeliveryDB
        _OldDBPath = OldDB
        ' In Access mode ConnectDB opens the installed database at OldDB through OleDb.
        Active_DB = ActiveDB.Access
        NewInit()

    End Sub
#End Region

#Region " SQLSERVER "
    ''' <summary>
    ''' The server, user and password are used only by ConnectDB to build the installed connection
    ''' string. The mode must be set before NewInit runs.
    ''' </summary>
    Public Sub New(ByVal DeliveryDB As List(Of String), ByVal DBServer As String, ByVal DBName As String, ByVal DBUser As String, ByVal DBPwd As String)

        _DeliveryDBPath = DeliveryDB
        _DBServer = DBServer
        _DBName = DBName
        _DBUser = DBUser
        _DBPwd = DBPwd

        Active_DB = ActiveDB.SqlServer
        NewInit()


    End Sub
#End Region


    ''' <summary>
    ''' The order matters. ConnectDB opens the connections the later steps use. FillCategories needs
    ''' both the delivery and the installed data. GetFilenames fills the shared table that
    ''' Category.LoadDocs reads later.
    ''' </summary>
    Private Sub NewInit()
        ConnectDB() 'Connect Delivery DBs
        FillDeliveredVersion() 'Fill delievered version
        FillCategories() 'Fill Categories
        GetFilenames()
    End Sub

#End Region 'CONSTRUCTOR

#Region " METHODS "
    ''' <summary>
    ''' Clears the shared tables, disposes each category's connections, then the delivery
    ''' connections, then the shared installed connection. Because FileNames and the installed
    ''' connection are shared, disposing one instance affects every other instance.
    ''' </summary>
    Public Sub Dispose()
        DocChanges = Nothing
        FileNames = Nothing
        Dim c As Category
        For Each c In _Categories.Values
            c.Dispose()
        Next
        Try
            For i As Integer = 0 To _ConnDelivery.Count - 1
                _ConnDelivery(i).Close()
                _ConnDelivery(i).Dispose()
            Next
        Catch ex As Exception

        End Try
        Try
            _ConnInstalled.Close()
            _ConnInstalled.Dispose()
        Catch ex As Exception

        End Try
    End Sub
#End Region 'METHODS

#Region " PROPERTIES "
    Public ReadOnly Property Categories() As Hashtable
        Get
            Return _Categories
        End Get
    End Property
    ''' <summary>
    ''' Setting this after construction does not reconnect; ConnectDB reads the list only during
    ''' NewInit.
    ''' </summary>
    Public Property DBPath() As List(Of String)
        Get
            Return _DeliveryDBPath
        End Get
        Set(ByVal Value As List(Of String))
            _DeliveryDBPath = Value
        End Set
    End Property
    Public ReadOnly Property DeliveredVersion() As SmapVersion
        Get
            Return _DeliveredVersion
        End Get
    End Property
    Public ReadOnly Property EmptyDBOrFreeContent() As Boolean
        Get
            Return _EmptyDBOrFreeContent
        End Get
    End Property
    Public Property AddDocuments() As Collection
        Get
            Return _Add
        End Get
        Set(ByVal Value As Collection)
            _Add = Value
        End Set
    End Property
    Public Property RemoveDocuments() As Collection
        Get
            Return _Remove
        End Get
        Set(ByVal Value As Collection)
            _Remove = Value
        End Set
    End Property
    Public Property UpdateDocuments() As Collection
        Get
            Return _Update
        End Get
        Set(ByVal Value As Collection)
            _Update = Value
        End Set
    End Property

    ''' <summary>
    ''' Computed on first read and cached. It sums, per delivery database, the documents that have
    ''' no change with id 100.
    ''' </summary>
    Public ReadOnly Property AllDocsCount() As Integer
        Get
            If _AllDocsCount = -1 Then
                _AllDocsCount = 0
                For idx As Integer = 0 To _ConnDelivery.Count - 1
                    Using cmd As New SqlClient.SqlCommand()
                        cmd.Connection = _ConnDelivery(idx)
                        cmd.CommandText = "SELECT Count(d.id_doc) AS Suma FROM Documents d where d.id_doc not in(select distinct(id_doc) from Changes where id_change = 100)"
                        Try
                            _AllDocsCount += CInt(cmd.ExecuteScalar())
                        Catch ex As Exception
                            ' A failing database resets the running total to 0, and later
                            ' databases keep adding to it. For example, counts 10, then a failure,
                            ' then 5 give 5.
                            _AllDocsCount = 0
                        End Try
                    End Using
                Next
            End If
            Return _AllDocsCount
        End Get
    End Property

    ''' <summary>
    ''' Recomputed on every read, with no cache. Counts 3 and 4 give 7, but any failing database
    ''' makes the property return 0 rather than a partial sum.
    ''' </summary>
    Public ReadOnly Property NewDocsCount() As Integer
        Get
            Dim sum As Integer = 0
            For idx As Integer = 0 To _ConnDelivery.Count - 1
                Using cmd As New SqlClient.SqlCommand()
                    cmd.Connection = _ConnDelivery(idx)
                    cmd.CommandText = SelectChangedDocs
                    Try
                        sum += CInt(cmd.ExecuteScalar())
                    Catch ex As Exception
                        Return 0
                    End Try
                End Using
            Next
            Return sum

        End Get
    End Property

#End Region 'PROPERTIES

#Region " DATABASE METHODS "
#Region "FRIEND ITEMS"

    ''' <summary>
    ''' Opens every delivery connection and creates four indexes in each database when they are
    ''' missing, then opens the installed connection. None of this is inside a Try, so any failure
    ''' to open or to create an index raises out of the constructor.
    ''' </summary>
    Private Function ConnectDB() As Boolean

        ' An existing list is kept, so a repeated call appends further connections rather than
        ' replacing them.
        If _ConnDelivery Is Nothing Then
            _ConnDelivery = New List(Of SqlConnection)
        End If

        'SqlConnection:
        For idx = 0 To DBPath.Count - 1
            Dim connString As String = String.Format("Data Source=" & Executive.Access.GetLocalDbConnVersion() & ";Initial Catalog={0};Integrated Security=True", Executive.LocalDbSupport.GetNormalizedNameFromPath(DBPath(idx)))
            _ConnDelivery.Add(New SqlClient.SqlConnection(connString))

            Dim currentIndex As Integer = _ConnDelivery.Count - 1
            _ConnDelivery(currentIndex).Open()

            'dodat Index za Changes tabelu
            Using cmd As New SqlClient.SqlCommand()
                cmd.Connection = _ConnDelivery(currentIndex)
                ' Each IF NOT EXISTS guard lets the command run on every start without error once
                ' the index exists. The indexes cover the joins used here: Changes by id_doc,
                ' Documents by id_cat and by aGUID, and PartNames by id_part.
                cmd.CommandText = "IF NOT EXISTS(SELECT * FROM sys.indexes WHERE object_id = object_id('dbo.Changes') AND NAME ='Changes_IX1') " & _
                    "CREATE NONCLUSTERED INDEX [Changes_IX1] ON [dbo].[Changes] ([id_doc] ASC ) " & _
                    "INCLUDE ([Version],[id_change]) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON)" & _
                    " ON [PRIMARY];"
                cmd.ExecuteNonQuery()

                cmd.CommandText = "IF NOT EXISTS(SELECT * FROM sys.indexes WHERE object_id = object_id('dbo.Documents') AND NAME ='Documents_IX1') " & _
                    "CREATE NONCLUSTERED INDEX [Documents_IX1] " & _
                    "ON [dbo].[Documents] ([id_cat] Asc ) " & _
                    "INCLUDE ( " & vbTab & _
                    "[aGUID],[version], [id_file],[id_part]) " & _
                    "WITH (PAD_INDEX = OFF, " & _
                    "STATISTICS_NORECOMPUTE = OFF, " & _
                    "SORT_IN_TEMPDB = OFF, " & _
                    "DROP_EXISTING = OFF, " & _
                    "ONLINE = OFF, " & _
                    "ALLOW_ROW_LOCKS = ON, " & _
                    "ALLOW_PAGE_LOCKS = ON) " & _
                    "ON [PRIMARY];"
                cmd.ExecuteNonQuery()

                cmd.CommandText = "IF NOT EXISTS(SELECT * FROM sys.indexes WHERE object_id = object_id('dbo.Documents') AND NAME ='Documents_IX2') " & _
                    "CREATE NONCLUSTERED INDEX [Documents_IX2] ON [dbo].[Documents] ([aGUID] Asc)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, SORT_IN_TEMPDB = OFF, DROP_EXISTING = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY];"
                cmd.ExecuteNonQuery()

                cmd.CommandText = "IF NOT EXISTS(SELECT * FROM sys.indexes WHERE object_id = object_id('dbo.PartNames') AND NAME ='PartNames_IX1') " & _
                    "CREATE NONCLUSTERED INDEX [PartNames_IX1] " & _
                    "ON [dbo].[PartNames] ([id_part] Asc ) " & _
                    "INCLUDE ( " & vbTab & _
                    "[partname]) " & _
                    "WITH (PAD_INDEX = OFF, " & _
                    "STATISTICS_NORECOMPUTE = OFF, " & _
                    "SORT_IN_TEMPDB = OFF, " & _
                    "DROP_EXISTING = OFF, " & _
                    "ONLINE = OFF, " & _
                    "ALLOW_ROW_LOCKS = ON, " & _
                    "ALLOW_PAGE_LOCKS = ON) " & _
                    "ON [PRIMARY];"
                cmd.ExecuteNonQuery()

            End Using

        Next


        'OleDbConnection and SqlCConnection:
        Dim sConn As String = ""

        ' A local server uses Windows authentication. Any other server gets the user and password
        ' in the string. Both have pooling off, and the instance name is normalized by
        ' Administrative.
        If Active_DB = ActiveDB.SqlServer Then

            If Administrative.IsLocalServer(_DBServer, _DBUser, _DBPwd) Then
                sConn = "Data Source=" & Administrative.GetNormalizedLocalInstanceString(_DBServer) & ";Initial Catalog=" & _DBName & ";Packet Size=4096;Pooling=false;Trusted_Connection=True;Connection Timeout=60"
            Else
                sConn = "Persist Security Info=False;User ID=" & _DBUser & ";Password=" & _DBPwd & ";Initial Catalog=" & _DBName & ";Data Source=" & Administrative.GetNormalizedLocalInstanceString(_DBServer) & ";Packet Size=4096;Pooling=false;"
            End If

            _ConnInstalled = New SqlClient.SqlConnection(sConn)

        Else
            ' This branch is taken in Access mode and also for the LocalDb value.
            _ConnInstalled = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _OldDBPath)
        End If

        _ConnInstalled.Open()
        Return True
    End Function

    ''' <summary>
    ''' Five fills put the tables Delivery, Invalid, OldDB, DeliveryDocs and OldDBDocs into one
    ''' DataSet. A result table keyed by category GUID then receives delivery rows first and
    ''' installed rows second. The invalid and all-generated sets are computed, update flags are
    ''' set, and categories are built. FindInvalids and the later steps read the Delivered and
    ''' Installed columns written by the two insert steps, so the order must stay as it is.
    ''' </summary>
    Private Sub FillCategories()
        Dim dsDelivery As New DataSet()

        FillDelivery(dsDelivery) 'fill Delivery categories
        FillInvalid(dsDelivery) 'fill Invalid categories
        FillOldDB(dsDelivery) 'fill installed categories
        FillDeliveryDocs(dsDelivery) 'fill latest doc from delivery
        FillOldDBDocs(dsDelivery) 'fill latest doc from installation

        Dim ResultTable As DataTable = CreateResultTable(dsDelivery)
        InsertDelivery2Result(ResultTable, dsDelivery)
        Dim FreeContent As Boolean
        InsertOldDB2Result(ResultTable, dsDelivery, FreeContent)
        Dim InvalidCats As New Hashtable()
        FindInvalids(ResultTable, dsDelivery, InvalidCats)
        Dim CatsWithAllPartsGenerated As New Hashtable()
        FindCategoriesWithAllPartsGenerated(ResultTable, CatsWithAllPartsGenerated)
        ForUpdateParts(ResultTable, dsDelivery)
        CreateCategories(ResultTable, InvalidCats, CatsWithAllPartsGenerated)
        ' FreeContent starts True and drops to False on any scatalog other than "888", so an
        ' installed database without categories also counts. For example, rows with "888" and "12"
        ' leave the flag False unless the table is empty.
        If dsDelivery.Tables("OldDB").Rows.Count = 0 Or FreeContent Then
            _EmptyDBOrFreeContent = True
        End If
    End Sub

    ''' <summary>
    ''' Appends each delivery database's Filenames rows into one shared table, created on first use.
    ''' The schema comes from the first fill. A second construction without Dispose appends the rows
    ''' again.
    ''' </summary>
    Private Sub GetFilenames()
        For idx As Integer = 0 To _ConnDelivery.Count - 1
            ' Create and instantiate a new DataSet.
            Dim dataSet As New DataSet
            ' Instantiate the SQLCommand and SQLDataAdapter.
            Dim mySQLCommand As New SqlCommand
            Dim mySQLDataAdapter As New SqlDataAdapter

            ' Define the connection.
            mySQLCommand.Connection = _ConnDelivery(idx)
            mySQLCommand.CommandText = String.Format("SELECT * FROM Filenames")
            ' Point the mySQLDataAdapter.SelectCommand property at the
            ' mySQLCommand command object.
            mySQLDataAdapter.SelectCommand = mySQLCommand
            Try
                If FileNames Is Nothing Then
                    FileNames = New DataTable
                End If
                mySQLDataAdapter.Fill(FileNames)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Works the same way as GetFilenames, but fills the shared DocChanges table with every
    ''' document's changes through SelectChangesNew.
    ''' </summary>
    Private Sub GetChanges()
        For idx As Integer = 0 To _ConnDelivery.Count - 1
            ' Create and instantiate a new DataSet.
            Dim dataSet As New DataSet
            ' Instantiate the SQLCommand and SQLDataAdapter.
            Dim mySQLCommand As New SqlCommand
            Dim mySQLDataAdapter As New SqlDataAdapter

            ' Define the connection.
            mySQLCommand.Connection = _ConnDelivery(idx)
            mySQLCommand.CommandText = String.Format(SelectChangesNew)
            ' Point the mySQLDataAdapter.SelectCommand property at the
            ' mySQLCommand command object.
            mySQLDataAdapter.SelectCommand = mySQLCommand
            Try
                If DocChanges Is Nothing Then
                    DocChanges = New DataTable
                End If
                mySQLDataAdapter.Fill(DocChanges)
            Catch ex As Exception
            End Try
        Next
    End Sub
   
    ''' <summary>
    ''' Every database appends to the table named Delivery. DISTINCT applies per database only, so a
    ''' GUID held by two databases appears twice; InsertDelivery2Result skips the repeat.
    ''' </summary>
    Private Sub FillDelivery(ByVal ds As DataSet)
        For idx As Integer = 0 To _ConnDelivery.Count - 1
            Dim strSql As String = ""
            Dim cmd As New SqlCommand
            Dim da As New SqlDataAdapter
            strSql = "SELECT DISTINCT Categories.aGUID as CatGuid, Categories.branch as CatBranch "
            strSql += "FROM Categories "
            cmd.Connection = _ConnDelivery(idx)
            cmd.CommandText = strSql
            da.SelectCommand = cmd
            Try
                da.Fill(ds, "Delivery")
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Adds, per database, the categories that hold any document with a change id of 100. The same
    ''' GUID can appear once per database.
    ''' </summary>
    Private Sub FillInvalid(ByVal ds As DataSet)

        For idx As Integer = 0 To _ConnDelivery.Count - 1
            Dim strSql As String = ""
            Dim cmd As New SqlCommand
            Dim da As New SqlDataAdapter
            strSql = "SELECT DISTINCT Categories.aGUID "
            strSql += "FROM Categories, Documents, Changes "
            strSql += "WHERE Changes.id_change = 100 AND Categories.id_cat = Documents.id_cat AND Documents.id_doc = Changes.id_doc "
            cmd.Connection = _ConnDelivery(idx)
            cmd.CommandText = strSql
            da.SelectCommand = cmd
            Try
                da.Fill(ds, "Invalid")
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Fill without a table name adds a table at the end of the collection, which is then renamed
    ''' to OldDB. If the query raises, the rename is skipped as well.
    ''' </summary>
    Private Sub FillOldDB(ByVal ds As DataSet)
        Dim strSql As String = ""
        Dim sqlComm As System.Data.IDbCommand
        Dim da As System.Data.IDbDataAdapter
        If Active_DB = SmartInstallerDB.ActiveDB.Access Then
            sqlComm = New OleDbCommand()
            da = New OleDbDataAdapter()
        Else
            sqlComm = New SqlCommand()
            da = New SqlClient.SqlDataAdapter()
        End If
        strSql = "SELECT Categories.aGUID as CatGuid, Categories.branch as CatBranch, Categories.scatalog as scatalog "
        strSql += "FROM Categories "
        sqlComm.Connection = _ConnInstalled
        sqlComm.CommandText = strSql
        da.SelectCommand = sqlComm
        Try
            da.Fill(ds)
            ds.Tables(ds.Tables.Count - 1).TableName = "OldDB"
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The version per document is the highest Changes.Version within its category, not
    ''' Documents.version. Documents without any Changes row are absent.
    ''' </summary>
    Private Sub FillDeliveryDocs(ByVal ds As DataSet)
        For idx As Integer = 0 To _ConnDelivery.Count - 1
            Dim strSql As String = ""
            Dim cmd As New SqlCommand
            Dim da As New SqlDataAdapter
            strSql = "SELECT DISTINCT Categories.aGUID AS CatGuid, Documents.aGUID AS DocGuid, Max(Changes.Version) AS DocVersion "
            strSql += "FROM Categories, Documents, Changes "
            strSql += "WHERE Categories.id_cat = Documents.id_cat And Documents.id_doc = Changes.id_doc "
            strSql += "GROUP BY Categories.aGUID, Documents.aGUID "
            cmd.Connection = _ConnDelivery(idx)
            cmd.CommandText = strSql
            da.SelectCommand = cmd
            Try
                da.Fill(ds, "DeliveryDocs")
            Catch ex As Exception
                ex.ToString()
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Takes the installed version straight from Documents.version. It may be stored as dotted
    ''' text, which ForUpdateParts handles.
    ''' </summary>
    Private Sub FillOldDBDocs(ByVal ds As DataSet)
        Dim strSql As String = ""
        Dim sqlComm As System.Data.IDbCommand
        Dim da As System.Data.IDbDataAdapter
        If Active_DB = SmartInstallerDB.ActiveDB.Access Then
            sqlComm = New OleDbCommand()
            da = New OleDbDataAdapter()
        Else
            sqlComm = New SqlCommand()
            da = New SqlClient.SqlDataAdapter()
        End If
        strSql = "SELECT Categories.aGUID as CatGuid, Documents.aGUID as DocGuid, Documents.version as DocVersion "
        strSql += "FROM Categories, Documents "
        strSql += "WHERE Categories.id_cat = Documents.id_cat"
        sqlComm.Connection = _ConnInstalled
        sqlComm.CommandText = strSql
        da.SelectCommand = sqlComm
        Try
            da.Fill(ds)
            ds.Tables(ds.Tables.Count - 1).TableName = "OldDBDocs"
        Catch ex As Exception
            ex.ToString()
        End Try
    End Sub

    ''' <summary>
    ''' The primary key on aGuid is what allows Rows.Contains and Rows.Find in the following steps.
    ''' The table is added to the DataSet as Result.
    ''' </summary>
    Private Function CreateResultTable(ByVal ds As DataSet) As DataTable
        Dim ResultTable As New DataTable("Result")
        ResultTable.Columns.Add("aGuid", Type.GetType("System.String"))
        ResultTable.Columns.Add("Branch", Type.GetType("System.String"))
        ResultTable.Columns.Add("Delivered", Type.GetType("System.Boolean"))
        ResultTable.Columns.Add("Installed", Type.GetType("System.Boolean"))
        ResultTable.Columns.Add("ForUpdate", Type.GetType("System.Boolean"))
        ResultTable.Columns.Add("HasInvalidPart", Type.GetType("System.Boolean"))
        Dim PKColumn(0) As DataColumn
        PKColumn(0) = ResultTable.Columns("aGuid")
        ResultTable.PrimaryKey = PKColumn
        ds.Tables.Add(ResultTable)
        Return ResultTable
    End Function
    ''' <summary>
    ''' aGuid is the primary key of the result table, so a category GUID that several delivery
    ''' DBs hold gets one row, from the first of them.
    ''' </summary>
    Private Sub InsertDelivery2Result(ByVal tblResult As DataTable, ByVal ds As DataSet)

        For Each drDel As DataRow In ds.Tables("Delivery").Rows
            If tblResult.Rows.Contains(drDel.Item("CatGuid")) Then Continue For
            Dim newRow As DataRow = tblResult.NewRow()
            newRow.Item("aGuid") = drDel.Item("CatGuid")
            newRow.Item("Branch") = drDel.Item("CatBranch")
            newRow.Item("Installed") = False
            newRow.Item("ForUpdate") = False
            newRow.Item("HasInvalidPart") = False
            newRow.Item("Delivered") = True
            tblResult.Rows.Add(newRow)
        Next
    End Sub
#End Region 'FRIEND

    ''' <summary>
    ''' Categories found only in the installed database get a new row with Delivered False.
    ''' Categories already present get Installed set to True. A category in both therefore has
    ''' Delivered and Installed True.
    ''' </summary>
    Private Sub InsertOldDB2Result(ByVal tblResult As DataTable, ByVal ds As DataSet, ByRef bIsFreeContent As Boolean)

        bIsFreeContent = True
        For Each drOldDB As DataRow In ds.Tables("OldDB").Rows
            If CStr(drOldDB!scatalog) <> "888" Then 'bugfix 5574
                bIsFreeContent = False
            End If
            If tblResult.Rows.Contains(drOldDB.Item("CatGuid")) = False Then
                Dim newRow As DataRow = tblResult.NewRow()
                newRow.Item("aGuid") = drOldDB.Item("CatGuid")
                newRow.Item("Branch") = drOldDB.Item("CatBranch")
                newRow.Item("Delivered") = False
                newRow.Item("ForUpdate") = False
                newRow.Item("HasInvalidPart") = False
                newRow.Item("Installed") = True
                tblResult.Rows.Add(newRow)
            Else 'Installed = True, postavi na True
                tblResult.Rows.Find(drOldDB.Item("CatGuid")).Item("Installed") = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Loops over every delivery database and every invalid GUID from all of them, setting
    ''' HasInvalidPart on the result row. For a category delivered but not installed, it counts the
    ''' distinct documents in that database and those with change 100. If the two counts are equal
    ''' and above 0, the GUID goes into InvalidCats, and CreateCategories then leaves that category
    ''' out. For example, 4 and 4 excludes the category, while 4 and 3 keeps it with HasInvalidPart
    ''' set.
    ''' </summary>
    Private Sub FindInvalids(ByVal tblResult As DataTable, ByVal ds As DataSet, ByRef InvalidCats As Hashtable)

        Dim i As Integer
        Dim Count As Integer
        If ds.Tables.Contains("Invalid") Then
            InvalidCats = New Hashtable()
            For i = 0 To _ConnDelivery.Count - 1
                Dim strSql As String = ""
                Dim idCat As Integer
                Dim aGuid As String
                Dim bDelivered As Boolean
                Dim bInstalled As Boolean
                Dim cmd As New SqlCommand
                Dim da As New SqlDataAdapter
                Dim drRes As DataRow
                For Each drInv As DataRow In ds.Tables("Invalid").Rows
                    aGuid = drInv(0)
                    drRes = tblResult.Rows.Find(aGuid)
                    bDelivered = CType(drRes("Delivered"), Boolean)
                    bInstalled = CType(drRes("Installed"), Boolean)
                    drRes("HasInvalidPart") = True
                    ' And evaluates both sides, which is harmless here because both are already
                    ' Booleans read from the row.
                    If bInstalled = False And bDelivered = True Then
                        Dim CountAll As Integer = -1
                        Dim CountInvalid As Integer = -2
                        Dim ds2 As New DataSet
                        ' The command is reused for each GUID, so its parameters are cleared
                        ' before the single @CatGuid is added again.
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@CatGuid", aGuid)
                        strSql = "SELECT DISTINCT Documents.aGUID "
                        strSql += "FROM Categories, Documents "
                        strSql += "WHERE Categories.id_cat = Documents.id_cat AND Categories.aGUID = @CatGuid "
                        cmd.Connection = _ConnDelivery(i)
                        cmd.CommandText = strSql
                        da.SelectCommand = cmd
                        Try
                            da.Fill(ds2, "DocCount")
                            CountAll = ds2.Tables("DocCount").Rows.Count
                        Catch ex As Exception
                        End Try

                        strSql = "SELECT DISTINCT Documents.aGUID "
                        strSql += "FROM Categories, Documents, Changes "
                        strSql += "WHERE Categories.id_cat = Documents.id_cat AND Documents.id_doc = Changes.id_doc "
                        strSql += "AND Categories.aGUID = @CatGuid AND Changes.id_change=100 "
                        cmd.Connection = _ConnDelivery(i)
                        cmd.CommandText = strSql
                        da.SelectCommand = cmd
                        Try
                            da.Fill(ds2, "InvDocCount")
                            CountInvalid = ds2.Tables("InvDocCount").Rows.Count
                        Catch ex As Exception
                        End Try
                        ' The start values -1 and -2 differ, so a query that raised can never
                        ' produce a match. A category missing from this database counts 0 and is
                        ' not added.
                        If CountAll > 0 AndAlso CountAll = CountInvalid Then
                            InvalidCats(aGuid) = aGuid
                        End If
                     End If
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' For each installed category, counts the distinct installed documents and those with status
    ''' 1. When the counts are equal and above 0, the GUID is added; for example, 5 and 5 adds it.
    ''' Result-table GUIDs are unique, so Add never meets a duplicate key.
    ''' </summary>
    Private Sub FindCategoriesWithAllPartsGenerated(ByVal tblResult As DataTable, ByRef GeneratedCats As Hashtable)
        Dim strSql As String = ""
        Dim sqlComm As System.Data.IDbCommand
        Dim da As System.Data.IDbDataAdapter
        If Active_DB = SmartInstallerDB.ActiveDB.Access Then
            sqlComm = New OleDbCommand()
            da = New OleDbDataAdapter()
        Else
            sqlComm = New SqlCommand()
            da = New SqlClient.SqlDataAdapter()
        End If
        Dim CountAllInstall As Integer
        Dim CountGenerated As Integer
        GeneratedCats = New Hashtable()
        For Each dr As DataRow In tblResult.Rows
            Dim aGuid As String = dr("aGUID")
            Dim bInstalled As Boolean = CType(dr("Installed"), Boolean)
            If bInstalled = True Then
                CountAllInstall = -1
                CountGenerated = -2
                Dim ds As New DataSet
                sqlComm.Parameters.Clear()
                ' The parameter is recreated after Clear, and the second query reuses it through
                ' the same command.
                Dim prm As IDbDataParameter = sqlComm.CreateParameter()
                prm.ParameterName = "@CatGuid"
                prm.Value = aGuid
                sqlComm.Parameters.Add(prm)
                strSql = "SELECT DISTINCT Documents.aGUID "
                strSql += "FROM Categories, Documents "
                strSql += "WHERE Categories.id_cat = Documents.id_cat AND Categories.aGUID = @CatGuid "
                sqlComm.Connection = _ConnInstalled
                sqlComm.CommandText = strSql
                da.SelectCommand = sqlComm
                Try
                    da.Fill(ds)
                    CountAllInstall = ds.Tables(0).Rows.Count
                Catch ex As Exception
                End Try
                strSql = "SELECT DISTINCT Documents.aGUID "
                strSql += "FROM Categories, Documents "
                strSql += "WHERE Categories.id_cat = Documents.id_cat AND Documents.status = " & 1
                strSql += " AND Categories.aGUID = @CatGuid "
                sqlComm.Connection = _ConnInstalled
                sqlComm.CommandText = strSql
                da.SelectCommand = sqlComm
                ' A new DataSet ensures that Tables(0) holds this query's result and not the
                ' previous count.
                ds = New DataSet
                Try
                    da.Fill(ds)
                    CountGenerated = ds.Tables(0).Rows.Count
                Catch ex As Exception
                End Try
                If CountAllInstall > 0 AndAlso CountAllInstall = CountGenerated Then
                    GeneratedCats.Add(aGuid, aGuid)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Links delivered and installed documents by GUID through a relation created without
    ''' constraints, so missing or duplicate GUIDs on either side are allowed. A category is marked
    ''' ForUpdate when the same document, in the same category, has a higher delivered version than
    ''' installed. For example, delivered 12 against installed 10 marks it, and both versions must
    ''' be non-empty.
    ''' </summary>
    Private Sub ForUpdateParts(ByVal tblResult As DataTable, ByVal ds As DataSet)
        ds.Relations.Clear()
        ' Both DeliveryDocs and OldDBDocs must exist here. Earlier relations are dropped first so
        ' the name can be added again.
        ds.Relations.Add("relDocGuid", ds.Tables("DeliveryDocs").Columns("DocGuid"), ds.Tables("OldDBDocs").Columns("DocGuid"), False)
        Dim objRel As DataRelation = ds.Relations("relDocGuid")
        For Each drDel As DataRow In objRel.ParentTable.Rows
            Dim drOlds() As DataRow = drDel.GetChildRows("relDocGuid")
            For Each drOld As DataRow In drOlds
                ' An installed version containing a dot is parsed by SmapVersion, any other
                ' non-empty value is used as an integer, and an empty one stays 0.
                Dim iVersion As Integer = 0
                'prv slucaj vremeni PRIV
                If InStr(drOld("DocVersion").ToString, ".") > 0 Then
                    iVersion = New SmapVersion(CStr(drOld("DocVersion"))).ToInteger
                ElseIf drOld("DocVersion").ToString.Length > 0 Then
                    iVersion = drOld("DocVersion")
                End If

                If CStr(drDel("CatGuid")) = CStr(drOld("CatGuid")) And (drDel("DocVersion").ToString.Length > 0 AndAlso drOld("DocVersion").ToString.Length > 0 AndAlso CType(drDel("DocVersion"), Integer) > iVersion) Then
                    tblResult.Rows.Find(drDel.Item("CatGuid")).Item("ForUpdate") = True
                End If
            Next
        Next
    End Sub

#Region " CREATE CATEGORY "

    ''' <summary>
    ''' Builds a Category for every result row not in InvalidCats, copying the flags and marking
    ''' HasAllPartsGenerated from the generated set. Each Category opens its own connections from
    ''' the delivery paths.
    ''' </summary>
    Private Sub CreateCategories(ByVal tblResult As DataTable, ByVal InvalidCats As Hashtable, ByVal CatsWithAllPartsGenerated As Hashtable)
        For idx As Integer = 0 To tblResult.Rows.Count - 1
            Dim dr As DataRow = tblResult.Rows(idx)
            Dim aGuid As String = dr("aGUID")
            If InvalidCats.Contains(aGuid) = False Then
                Dim newCat As Category = New Category(_DeliveryDBPath)
                newCat.Branch = dr("Branch")
                newCat.GUID = aGuid
                newCat.Delivered = dr("Delivered")
                newCat.Installed = dr("Installed")
                newCat.ForUpdate = dr("ForUpdate")
                newCat.HasInvalidPart = dr("HasInvalidPart")
                newCat.HasAllPartsGenerated = False
                If CatsWithAllPartsGenerated.ContainsKey(aGuid) Then
                    newCat.HasAllPartsGenerated = True
                End If
                ' Categories are keyed by branch. When two GUIDs share a branch, the earlier
                ' result row wins, and delivery rows were inserted before installed-only ones.
                If _Categories.ContainsKey(newCat.Branch) = False Then
                    _Categories.Add(newCat.Branch, newCat)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads DBconfig.Version from each delivery database in order, so the last database's value is
    ''' kept. For databases A then B, B's version is used.
    ''' </summary>
    Private Sub FillDeliveredVersion()

        For idx As Integer = 0 To _ConnDelivery.Count - 1
            Dim dataSet As New DataSet
            Dim mySQLCommand As New SqlCommand
            Dim mySQLDataAdapter As New SqlDataAdapter

            mySQLCommand.Connection = _ConnDelivery(idx)
            mySQLCommand.CommandText = SelectDeliveredVersion
            mySQLDataAdapter.SelectCommand = mySQLCommand
            Try
                mySQLDataAdapter.Fill(dataSet)
            Catch ex As Exception
            End Try
            ' A failed read leaves no table, and this access then raises, which stops
            ' construction.
            Dim row As DataRow = dataSet.Tables(0).Rows(0)
            Dim ver As New SmapVersion(CInt(row("Version")))
            _DeliveredVersion = ver
        Next

    End Sub

#End Region 'CREATE CATEGORY 

#Region "ESS QUERY"

    ''' <summary>
    ''' Matches part names with LIKE across every delivery database into one merged table, and turns
    ''' each row into a Document carrying its category GUID. The dictionary key is the Document
    ''' object itself, and Document does not override Equals. Add therefore never meets a duplicate,
    ''' so the same GUID from two databases gives two entries.
    ''' </summary>
    Public Function QueryDocs(ByVal partQuery As String, ByVal wholeWord As Boolean, ByVal caseSens As Boolean) As Dictionary(Of Document, String)
        Dim coll As New Dictionary(Of Document, String)
        Dim ds As New DataSet()

        For idx As Integer = 0 To _ConnDelivery.Count - 1
            Dim Command As New SqlCommand()
            Dim DataAdapter As New SqlDataAdapter()
            Command.Connection = _ConnDelivery(idx)
            Command.CommandText = SelectDocByPartName
            Command.Parameters.AddWithValue("@PartName", If(partQuery, String.Empty))
            DataAdapter.SelectCommand = Command
            Try
                DataAdapter.Fill(ds)
            Catch ex As Exception
            End Try
        Next

        ' The merged rows are read from Tables(0) because every Fill appended to the same default
        ' table.
        If ds.Tables.Count > 0 Then
            For i = 0 To ds.Tables(0).Rows.Count - 1
                Dim row As DataRow = ds.Tables(0).Rows(i)
                Dim doc As New Document(_ConnDelivery)
                Dim id_file As Integer = row("id_file")
                doc.Partname = row("partname")
                doc.GUID = row("DocGuid")
                doc.CategoryGUID = row("CatGuid")
                Try
                    ' Here VersionInstalled carries the delivered version from Documents.version.
                    ' When it is unreadable or 0, its text is converted as a dotted version instead.
                    doc.VersionInstalled = row("DocVersion")
                Catch ex As Exception
                End Try
                ' For example, a stored 0 or an unreadable text such as "2.0.1" falls back to
                ' SmapVersion parsing of the column's text.
                If doc.VersionInstalled = 0 Then
                    Dim sver As New SmapVersion(CStr(row("DocVersion")))
                    doc.VersionInstalled = sver.ToInteger
                End If
                Try
                    coll.Add(doc, doc.GUID)
                Catch ex As Exception
                End Try
            Next
        End If
        Return coll
    End Function

#End Region 'ESS QUERY
#End Region 'DATABASE METHODS

End Class
