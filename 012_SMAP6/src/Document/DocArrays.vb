' Holds documents in keyed collections and generates file names from wildcard templates. DocArray
' and FileDocArray keep each document in two Hashtables, one keyed by the ID as text and one by
' FilePath, and hand out negative IDs for new documents counting down from -2. FileDisplayArray is
' itself a Hashtable keyed by DisplayPath, with its own counter starting at -1, and its subclasses
' only change the document type that getNew creates. FileGener checks that a start value fits a
' template, then steps the template's wildcard positions like an odometer with Resolve until a
' name is free in the database, on disk or in a list of forbidden names.
Imports SMAP6.Base.DB
Imports SMAP6.Base
Imports SMAP6.Base.Config
Imports System.Windows.Forms
Imports AlleVia.Common.Streams
Namespace Document


    ''' <summary>
    ''' Both Hashtables must hold the same documents, and Add, Delete and Clear update them
    ''' together. A document's keys are taken when it is added, so changing its ID or FilePath
    ''' afterwards leaves it under the old keys.
    ''' </summary>
    Public MustInherit Class DocArray
        Implements I_DocArray, IDisposable
        Public DocbyID As New Hashtable
        Public DocbyName As New Hashtable
        Protected Properties As New PropsDict
        ''' <summary>
        ''' Start of the countdown for new IDs. Clear resets MaxID to this value, so the IDs -2, -3
        ''' and so on are handed out again after a Clear.
        ''' </summary>
        Public Const MaxID_Min As Integer = -2
        Protected MaxID As Integer = MaxID_Min
        ''' <summary>
        ''' Every stored value is cast to Document, so storing any other I_Document makes this cast
        ''' throw.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            For Each d As DictionaryEntry In DocbyID
                CType(d.Value, Document).Dispose()
            Next
        End Sub
        Public Overridable Sub Add(ByVal value As I_Document) Implements I_DocArray.Add
            ' Hashtable.Add throws on an existing key, so a second document with the same ID or
            ' the same path is rejected. If only the path is the duplicate, the ID entry has
            ' already been added by then.
            DocbyID.Add(value.ID.ToString, value)
            DocbyName.Add(value.FilePath, value)
        End Sub
        ''' <summary>
        ''' Each document's property binding is released before the tables are emptied, and the
        ''' shared definitions in Properties are cleared too.
        ''' </summary>
        Public Overridable Sub Clear() Implements I_DocArray.Clear
            For Each d As DictionaryEntry In DocbyID
                CType(d.Value, Document).Clear()
            Next
            DocbyID.Clear()
            DocbyName.Clear()
            Properties.Clear()
            MaxID = MaxID_Min
        End Sub
        ''' <summary>
        ''' The new document shares this array's property definitions and gets the next negative ID,
        ''' but it is not stored. The caller must pass it to Add once its FilePath is set.
        ''' </summary>
        Public Overridable Function getNew() As I_Document Implements I_DocArray.getNew
            Dim d As New Document(Me.Properties)
            InnerAdd(d)
            Return d
        End Function
        ''' <summary>
        ''' Example: on a fresh array the first call gives ID -2 and the second gives -3.
        ''' </summary>
        Protected Sub InnerAdd(ByVal d As I_Document)
            d.ID = MaxID
            MaxID -= 1
        End Sub
        Default Public ReadOnly Property Item(ByVal id As Integer) As I_Document Implements I_DocArray.Item
            Get
                ' IDs are stored as text, so the lookup converts the number the same way. An
                ' unknown key gives Nothing from the Hashtable.
                Return DocbyID.Item(id.ToString)
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal Filepath As String) As I_Document Implements I_DocArray.Item
            Get
                Return DocbyName.Item(Filepath)
            End Get
        End Property

        ''' <summary>
        ''' The document is looked up first because its path is needed to remove the second entry.
        ''' </summary>
        Public Overridable Sub Delete(ByVal id As Integer) Implements I_DocArray.Delete
            Dim ld As I_Document
            If DocbyID.Contains(id.ToString) Then
                ld = DocbyID.Item(id.ToString)
            End If
            DocbyID.Remove(id.ToString)
            DocbyName.Remove(ld.FilePath)
            ld = Nothing
        End Sub
        ''' <summary>
        ''' Mirror of Delete by ID: here the path entry leads to the ID key.
        ''' </summary>
        Public Overridable Sub Delete(ByVal Filepath As String) Implements I_DocArray.Delete
            Dim ld As I_Document
            If DocbyName.Contains(Filepath) Then
                ld = DocbyName.Item(Filepath)
            End If
            DocbyID.Remove(ld.ID.ToString)
            DocbyName.Remove(Filepath)
            ld = Nothing
        End Sub
        Public Function Contains(ByVal ID As Integer) As Boolean Implements I_DocArray.Contains
            Return DocbyID.Contains(ID.ToString)
        End Function
        Public Function Contains(ByVal FilePath As String) As Boolean Implements I_DocArray.Contains
            Return DocbyName.Contains(FilePath)
        End Function

        Public ReadOnly Property Count() As Integer Implements I_DocArray.Count
            Get
                Return DocbyID.Count
            End Get
        End Property

        ''' <summary>
        ''' Items come out as DictionaryEntry values from the ID table, with the ID text as Key and
        ''' the document as Value, not as I_Document.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements I_DocArray.GetEnumerator
            Return New DocDictEnumerator(Me)
        End Function

        ''' <summary>
        ''' Walks a snapshot taken at construction, so documents added or removed later are not
        ''' seen. Reset restarts the same snapshot.
        ''' </summary>
        Public Class DocDictEnumerator
            Implements IEnumerator
            Private index As Integer = -1
            Private owner As DocArray
            Private ve As IDictionaryEnumerator
            Public Sub New(ByVal aowner As DocArray)
                owner = aowner
                ' A copy is walked, so a document re-keyed while it is visited (OnDocIDChanged) does not end the walk.
                ve = New Hashtable(owner.DocbyID).GetEnumerator()
            End Sub
            Public ReadOnly Property Current() As Object Implements IEnumerator.Current
                Get
                    Return ve.Current
                End Get
            End Property
            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                Return ve.MoveNext()
            End Function
            Public Sub Reset() Implements IEnumerator.Reset
                ve.Reset()
            End Sub
        End Class

    End Class

    Public Class FileDocArray
        Inherits DocArray
        ''' <summary>
        ''' Same as the base method, but creates a FileDocument.
        ''' </summary>
        Public Overrides Function getNew() As I_Document
            Dim d As New FileDocument(Me.Properties)
            InnerAdd(d)
            Return d
        End Function

    End Class
    ''' <summary>
    ''' Keys come from DisplayPath, not FilePath, so two documents with the same path but different
    ''' display text can be stored side by side.
    ''' </summary>
    Public Class FileDisplayArray
        Inherits Hashtable
        Implements I_DocArray
        Dim max As Integer = -1
        ''' <summary>
        ''' The value must also implement I_DocDisplay, or DirectCast throws.
        ''' </summary>
        Public Overloads Sub Add(ByVal value As I_Document) Implements I_DocArray.Add
            MyBase.Add(DirectCast(value, I_DocDisplay).DisplayPath, value)
        End Sub

        Public Overloads Function Contains(ByVal displaypath As String) As Boolean Implements I_DocArray.Contains
            Return MyBase.Contains(displaypath)
        End Function
        ''' <summary>
        ''' Overridden by subclasses to choose which document class getNew creates.
        ''' </summary>
        Protected Overridable Function getDoc() As I_Document
            Return New FileDocument
        End Function
        ''' <summary>
        ''' IDs start at -1 and go down per instance, independent of DocArray's counter. The new
        ''' document is not stored until Add is called.
        ''' </summary>
        Public Overloads Function getNew() As I_Document Implements I_DocArray.getNew
            Dim d As I_Document = getDoc()
            d.ID = max
            max -= 1
            Return d
        End Function

        Public Overloads ReadOnly Property Item(ByVal DisplayPath As String) As I_Document Implements I_DocArray.Item
            Get
                Return DirectCast(MyBase.Item(DisplayPath), I_Document)
            End Get
        End Property
        Public Overloads Overrides Sub Clear() Implements I_DocArray.Clear
            MyBase.Clear()
        End Sub
        Public Function ContainsID(ByVal ID As Integer) As Boolean
        End Function
        Private Overloads Function Contains(ByVal ID As Integer) As Boolean Implements I_DocArray.Contains
            Return ContainsID(ID)
        End Function

        Public Overloads Sub Delete(ByVal id As Integer) Implements I_DocArray.Delete
            'nothing
        End Sub
        ''' <summary>
        ''' Removing a key that is not there does nothing, as Hashtable.Remove allows.
        ''' </summary>
        Public Overloads Sub Delete(ByVal DisplayPath As String) Implements I_DocArray.Delete
            MyBase.Remove(DisplayPath)
        End Sub

        Public Overloads ReadOnly Property Item(ByVal id As Integer) As I_Document Implements I_DocArray.Item
            Get
            End Get
        End Property
        Public Overrides ReadOnly Property Count() As Integer Implements I_DocArray.Count
            Get
                Return MyBase.Count
            End Get
        End Property
    End Class
    Public Class DBDisplayArray
        Inherits FileDisplayArray
        Protected Overrides Function getDoc() As I_Document
            Return New DBDocument
        End Function
    End Class

    Public Class STDDisplayArray
        Inherits FileDisplayArray
        Protected Overrides Function getDoc() As I_Document
            Return New StdDocument
        End Function
    End Class

    ''' <summary>
    ''' Passes the given detail text to the shared MultiLangException base. The three exception
    ''' classes after it do the same.
    ''' </summary>
    Public Class GenCADFailedException
        Inherits AlleVia.Common.MultiLangException
        Public Sub New(ByVal det As String)
            MyBase.New(det)
        End Sub
    End Class
    Public Class GenSMAPInfoCreationException
        Inherits AlleVia.Common.MultiLangException
        Public Sub New(ByVal det As String)
            MyBase.New(det)
        End Sub
    End Class
    Public Class GenPipingException
        Inherits AlleVia.Common.MultiLangException
        Public Sub New(ByVal det As String)
            MyBase.New(det)
        End Sub
    End Class

    Public Class GenBCException
        Inherits AlleVia.Common.MultiLangException
        Public Sub New(ByVal det As String)
            MyBase.New(det)
        End Sub
    End Class

    ''' <summary>
    ''' Generates names from a template in which each wildcard character marks a position that steps
    ''' through A–Z, a–z or 0–9, depending on what the start value holds there.
    ''' </summary>
    Public Class FileGener
        ''' <summary>
        ''' Thrown by Resolve when every wildcard position wraps around at once, so no further name
        ''' exists for the template.
        ''' </summary>
        Public Class GeneratorOverflowException
            Inherits AlleVia.Common.MultiLangException
            Public Sub New()
                MyBase.New
            End Sub
        End Class
        Private c As New Collection
        Const MC = "abcdefghijklmnopqrstuvwxyz"
        Const VC = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Const NC = "0123456789"
        ''' <summary>
        ''' Shared by all instances and calls, so changing WildCharacter affects every later
        ''' template check and step.
        ''' </summary>
        Private Shared WildC As Char = "?"c

        Public Shared Property WildCharacter() As Char
            Get
                Return WildC
            End Get
            Set(ByVal value As Char)
                WildC = value
            End Set
        End Property

        ''' <summary>
        ''' Case is ignored because both strings are uppercased. Lengths must match, fixed positions
        ''' must be equal, and each wildcard position must hold a letter or digit. Example with
        ''' wildcard "?": "AB??" accepts "ab0z" but rejects "AB0" and "AB-1".
        ''' </summary>
        Public Shared Function Test_Template(ByVal Template As String, ByVal Value As String) As Boolean

            Template = UCase(Template)
            Value = UCase(Value)
            If Len(Template) <> Len(Value) Then
                Return False
            End If
            Dim i As Integer
            For i = 0 To Len(Template) - 1
                If Template.Chars(i) <> WildC And Template.Chars(i) <> Value.Chars(i) Then Return False
                If (Template.Chars(i) = WildC And Not Char.IsLetterOrDigit(Value(i))) Then Return False
            Next
            Return True
        End Function
        ''' <summary>
        ''' Returns "" if InitValue does not fit the template. Otherwise it takes the highest name
        ''' the database reports for the template and drops its extension. It falls back to
        ''' InitValue when that result is "#" or has the wrong length, then steps with Resolve until
        ''' no file w.* exists in Folder. The start value itself is never returned, because Resolve
        ''' steps once before the first check.
        ''' </summary>
        Public Shared Function GetFileName(ByVal Template As String, ByVal InitValue As String, ByVal Folder As String, ByVal bUseFolderOn1level As Boolean) As String
            Template = Template.Trim
            InitValue = InitValue.Trim
            If Not Test_Template(Template, InitValue) Then
                Return ""
            End If
            Dim s As String = DBDoc.Gener_Get_MaxName(Template, InitValue)
            s = FileServer.GetFileNameWithoutExtension(s)
            If s = "#" Or Not s.Length = Template.Length Then
                s = InitValue
            End If
            Dim w As String = Resolve(Template, s)
            ' The loop ends only when a free name is found or Resolve throws
            ' GeneratorOverflowException.
            While FileServer.GetFiles(Folder, w & ".*", bUseFolderOn1level).Length <> 0
                w = Resolve(Template, w)
            End While
            Return w
        End Function

        ''' <summary>
        ''' Works like the overload above, but asks the database for the highest value of the given
        ''' property, and uses that result as returned, with no extension removed.
        ''' </summary>
        Public Shared Function GetFileName(ByVal Template As String, ByVal InitValue As String, ByVal GUIDprop As String, ByVal PropertyName As String, ByVal Folder As String, ByVal bUseFolderOn1level As Boolean) As String
            Template = Template.Trim
            InitValue = InitValue.Trim
            If Not Test_Template(Template, InitValue) Then
                Return ""
            End If
            Dim s As String = DBDoc.Gener_Get_MaxName_byProp(Template, GUIDprop, PropertyName)
            If s = "#" Or Not s.Length = Template.Length Then
                s = InitValue
            End If
            Dim w As String = Resolve(Template, s)
            While FileServer.GetFiles(Folder, w & ".*", bUseFolderOn1level).Length <> 0
                w = Resolve(Template, w)
            End While

            Return w
        End Function
        ''' <summary>
        ''' Database-only form: returns the name after the highest stored one without looking at any
        ''' folder.
        ''' </summary>
        Public Shared Function GetFileNameDB(ByVal Template As String, ByVal InitValue As String) As String
            Template = Template.Trim
            InitValue = InitValue.Trim
            If Not Test_Template(Template, InitValue) Then
                Return ""
            End If
            Dim s As String = DBDoc.Gener_Get_MaxName(Template, InitValue)
            s = FileServer.GetFileNameWithoutExtension(s)
            If s = "#" Or Not s.Length = Template.Length Then
                s = InitValue
            End If
            Return Resolve(Template, s)
        End Function
        ''' <summary>
        ''' Property-based database form. No folder is checked.
        ''' </summary>
        Public Shared Function GetFileNameDB(ByVal Template As String, ByVal InitValue As String, ByVal GUIDprop As String, ByVal PropertyName As String) As String
            Template = Template.Trim
            InitValue = InitValue.Trim
            If Not Test_Template(Template, InitValue) Then
                Return ""
            End If
            Dim s As String = DBDoc.Gener_Get_MaxName_byProp(Template, GUIDprop, PropertyName)
            If s = "#" Or Not s.Length = Template.Length Then
                s = InitValue
            End If
            Return Resolve(Template, s)
        End Function
        ''' <summary>
        ''' Ignores the database and starts from InitValue, stepping until Folder has no file with
        ''' that name.
        ''' </summary>
        Public Shared Function GetFileNameFolder(ByVal Template As String, ByVal InitValue As String, ByVal Folder As String, ByVal bUseFolderOn1level As Boolean) As String
            Template = Template.Trim
            InitValue = InitValue.Trim
            If Not Test_Template(Template, InitValue) Then
                Return ""
            End If
            Dim s As String = InitValue
            Dim w As String = Resolve(Template, s)
            While FileServer.GetFiles(Folder, w & ".*", bUseFolderOn1level).Length <> 0
                w = Resolve(Template, w)
            End While

            Return w
        End Function
        ''' <summary>
        ''' Steps until the name is free in every folder and, compared in upper case, is not in
        ''' cllProhibitNames. The forbidden list therefore has to hold upper-case entries to match.
        ''' </summary>
        Public Function GetFileName(ByVal Template As String, ByVal initValue As String, ByVal bUseFolderOn1Level As Boolean, ByVal cllFolders As Specialized.StringCollection, ByVal cllProhibitNames As Specialized.StringCollection) As String
            Template = Template.Trim
            initValue = initValue.Trim
            If Not Test_Template(Template, initValue) Then
                Return ""
            End If
            Dim s As String = initValue
            Dim w As String = Resolve(Template, s)
            While True
                Dim i As Boolean = True
                For Each t As String In cllFolders
                    ' Or evaluates both sides, so the forbidden-name test runs even when files
                    ' were found.
                    If FileServer.GetFiles(t, w & ".*", bUseFolderOn1Level).Length > 0 Or cllProhibitNames.Contains(UCase(w)) Then
                        i = False
                        Exit For
                    End If
                Next
                If i Then
                    Return w
                End If
                w = Resolve(Template, w)
            End While
        End Function

        ''' <summary>
        ''' Works like an odometer from the rightmost position. A wildcard position either advances
        ''' to the next character in its range and stops, or wraps to the first character and
        ''' carries left. Example with template "P??": "P09" gives "P10", "Pa9" gives "Pb0", and
        ''' "PZ9" wraps both positions and throws GeneratorOverflowException. Positions outside the
        ''' wildcards are copied unchanged.
        ''' </summary>
        Public Shared Function Resolve(ByVal Template As String, ByVal InitValue As String) As String
            Dim b As Boolean = False
            Dim chstar As Char() = InitValue.ToCharArray
            Dim i As Integer
            Dim RNG As String
            Dim p As Integer
            ' Indexes the template with positions of InitValue, so the two must have the same
            ' length. The generators above check this with Test_Template first.
            For i = chstar.Length - 1 To 0 Step -1
                If Template.Chars(i) = WildC Then
                    ' The range is chosen from the current character, so a digit position stays a
                    ' digit and an upper-case letter stays upper-case.
                    If Char.IsUpper(chstar(i)) Then RNG = VC
                    If Char.IsNumber(chstar(i)) Then RNG = NC
                    If Char.IsLower(chstar(i)) Then RNG = MC
                    If Not Char.IsLetterOrDigit(chstar(i)) Then
                        Throw New Exception("SmapTool.FileGener.GetFileName : Wrong InitValue name")
                    End If
                    p = RNG.IndexOf(chstar(i))
                    If p = Len(RNG) - 1 Then
                        b = True
                        chstar(i) = RNG.Chars(0)
                    Else
                        chstar(i) = RNG.Chars(p + 1)
                        b = False
                        Exit For
                    End If
                End If
            Next
            If b Then
                Throw New GeneratorOverflowException()
            End If
            Return New String(chstar)
        End Function
    End Class

End Namespace
