' Holds category properties in a plain list, so every lookup, delete and indexed read is a linear
' scan over category and property IDs. Nothing stops the same pair from being added twice.
Namespace Document
    Public Class CatPropLT
        Inherits CollectionBase
        Implements Base.I_SMAPPropArray

        ''' <summary>
        ''' Takes the property ID before the category ID, the reverse of Item and Delete; it returns
        ''' the first match in insertion order, or Nothing.
        ''' </summary>
        Public Function findBY(ByVal id_prop As Integer, ByVal id_cat As Integer) As SMAPPropDef
            For Each s As SMAPPropDef In List
                If s.ID = id_prop And s.id_cat = id_cat Then
                    Return s
                End If
            Next
            Return Nothing
        End Function

        Public Sub Add(ByVal value As Base.I_SMAPProperty) Implements Base.I_SMAPPropArray.Add
            List.Add(value)
        End Sub

        Public Sub Clear() Implements Base.I_SMAPPropArray.Clear
            For Each s As Base.I_SMAPProperty In List
            Next
            List.Clear()
        End Sub

        ''' <summary>
        ''' Removes only the first matching entry and does nothing when the pair is absent.
        ''' </summary>
        Public Sub Delete(ByVal id_cat As Integer, ByVal id_prop As Integer) Implements Base.I_SMAPPropArray.Delete
            Dim s As SMAPPropDef = findBY(id_prop, id_cat)
            If s IsNot Nothing Then
                List.Remove(s)
            End If
            s = Nothing
        End Sub

        Public Function getNew() As Base.I_SMAPProperty Implements Base.I_SMAPPropArray.getNew
            Return New SMAPPropDef
        End Function

        ''' <summary>
        ''' Swaps the arguments into findBY's property-then-category order.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal id_cat As Integer, ByVal id_prop As Integer) As Base.I_SMAPProperty Implements Base.I_SMAPPropArray.Item
            Get
                Return findBY(id_prop, id_cat)
            End Get
        End Property

    End Class


End Namespace
