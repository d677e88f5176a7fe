' Keeps lists of documents attached to a variant in the inner list of CollectionBase. Each class
' builds one kind of document through the overridable getNew: LinkArray makes a FileDocument,
' DBLinkArray a DBDocument and StdLinkArray a StdDocument. DBLinkArray also reads stored items
' back as I_SMAPDocument.
Imports SMAP6.Base

Namespace Document
''' <summary>
''' Класс для хранения документов привязанных к варианту
''' </summary>
Public Class LinkArray : Inherits System.Collections.CollectionBase : Implements I_LinkArray
  Public Sub Add(ByVal value As I_Document) Implements I_LinkArray.Add
    List.Add(value)
  End Sub
	''' <summary>
	''' This only builds a document and does not store it, so a caller has to pass the result to Add
	''' to keep it in the list.
	''' </summary>
	Public Overridable Function getNew() As I_Document Implements I_LinkArray.getNew
        Dim rdoc As I_Document
        rdoc = New FileDocument()
        Return rdoc
    End Function
    Default Public Property Item(ByVal index As Integer) As I_Document Implements I_LinkArray.Item
        Get
            Return CType(List(index), I_Document)
        End Get
        Set(ByVal Value As I_Document)
            List(index) = Value
        End Set
    End Property
	''' <summary>
	''' Shadows hides the inherited Count property behind a function, and both give the number of
	''' stored items.
	''' </summary>
	Public Shadows Function Count() As Integer Implements I_LinkArray.Count
        Return MyBase.Count
    End Function

    Public Overloads Sub Clear() Implements I_LinkArray.Clear
        MyBase.Clear()
    End Sub
End Class

''' <summary>
''' Класс для хранения документов. Каждый должен быть привязан к базе
''' </summary>
Public Class DBLinkArray : Inherits LinkArray : Implements I_SmapLinkArray
    Public Overrides Function getNew() As I_Document
        Dim rdoc As I_Document
        rdoc = New DBDocument()
        Return rdoc
    End Function
    ''' <summary>
    ''' If the item at this index does not implement I_SMAPDocument, the cast throws
    ''' InvalidCastException, because Add accepts any I_Document.
    ''' </summary>
    Public Function GetISmapDoc(ByVal index As Integer) As I_SMAPDocument Implements I_SmapLinkArray.GetISmapDoc
        Return CType(List(index), I_SMAPDocument)
    End Function
End Class

''' <summary>
''' Класс для хранения стандартных файлов
''' </summary>
Public Class StdLinkArray : Inherits DBLinkArray
    Public Overrides Function getNew() As I_Document
        Dim rdoc As I_Document
        rdoc = New StdDocument()
        Return rdoc
    End Function
End Class

End Namespace
