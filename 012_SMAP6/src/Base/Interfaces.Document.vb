Namespace Base
    ''' <summary>
    ''' Property definitions of a document or category. Find names SMAP6.Document.PropDef, so this
    ''' file builds together with the Document files.
    ''' </summary>
    Public Interface I_PropArray
        Inherits IEnumerable
        Sub Add(ByVal value As I_Property)
        Function getNew() As I_Property
        ReadOnly Property Item(ByVal id As Integer) As I_Property
        Sub Delete(ByVal id As Integer)
        ReadOnly Property bSynchronized() As Boolean
        Function Find(ByVal ip As Document.PropDef) As Integer
    End Interface
End Namespace
