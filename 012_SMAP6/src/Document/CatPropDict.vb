' Stores category properties in a hash keyed by a string built from the category ID and the
' property ID. Lookup, membership tests and removal by that pair go straight to the key. Searches
' by name, by GUID or by category scan every entry. Add, Item, Contains and Delete must all build
' the key in the same "C{cat} P{prop}" form, or entries stop being found.
Imports SMAP6.Base
Imports AlleVia.Common.Streams
Imports SMAP6.Base.DB
Imports SMAP6.Base.XML


Namespace Document
    Public Class CatPropDict
        Inherits DictionaryBase
        Implements I_SMAPPropArray

        ''' <summary>
        ''' Returns Nothing when the pair has no entry, because the underlying hashtable yields null
        ''' for a missing key; the cast expects every stored value to be a SMAPPropDef.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal ID_cat As Integer, ByVal ID_prop As Integer) As Base.I_SMAPProperty Implements I_SMAPPropArray.Item
            Get
                Return CType(Dictionary.Item(String.Format("C{0} P{1}", ID_cat, ID_prop)), SMAPPropDef)
            End Get
        End Property

        Public Function getNew() As I_SMAPProperty Implements I_SMAPPropArray.getNew
            Return New SMAPPropDef
        End Function

        Public ReadOnly Property Keys() As ICollection
            Get
                Return Dictionary.Keys
            End Get
        End Property

        Public ReadOnly Property Values() As ICollection
            Get
                Return Dictionary.Values
            End Get
        End Property

        Public Sub Add(ByVal value As Base.I_SMAPProperty) Implements I_SMAPPropArray.Add
            ' For category 3 and property 7 the key is "C3 P7"; adding the same pair twice throws,
            ' so callers that may repeat a pair check Contains first.
            Dictionary.Add(String.Format("C{0} P{1}", value.id_cat, value.ID), value)
        End Sub

        Public Function Contains(ByVal ID_cat As Integer, ByVal ID_prop As Integer) As Boolean
            Dim key As String = String.Format("C{0} P{1}", ID_cat, ID_prop)
            Return Dictionary.Contains(key)
        End Function

        Public Sub Delete(ByVal ID_cat As Integer, ByVal ID_prop As Integer) Implements I_SMAPPropArray.Delete
            Dim key As String = String.Format("C{0} P{1}", ID_cat, ID_prop)
            Dictionary.Remove(key)
        End Sub

        ''' <summary>
        ''' When propGuid equals the empty GUID constant, the search matches on name within the
        ''' category, ignoring case; otherwise it matches on GUID within the category. It returns
        ''' the first hit in hashtable order, or Nothing if there is none.
        ''' </summary>
        Public Function findByID_Cat_PGuidName(ByVal id_cat As Integer, ByVal propGuid As String, ByVal Name As String) As Base.I_SMAPProperty
            Name = Name.ToUpper
            Dim findBY_GUID As Boolean = False
            If propGuid = AlleVia.Common.Streams.Guids.EMPTY_GUID Then findBY_GUID = True
            For Each de As DictionaryEntry In Me
                Dim p As Base.I_SMAPProperty = de.Value
                If Not findBY_GUID Then
                    If p.GUIDProp = propGuid And p.id_cat = id_cat Then
                        Return p
                    End If
                Else
                    If p.Name.ToUpper = Name And p.id_cat = id_cat Then
                        Return p
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Both sides are upper-cased so the match ignores case; if one category holds several
        ''' properties with the same name, the one returned depends on hashtable order.
        ''' </summary>
        Public Function findById_catName(ByVal id_cat As Integer, ByVal Name As String) As Base.I_SMAPProperty
            Name = Name.ToUpper
            For Each de As DictionaryEntry In Me
                Dim p As Base.I_SMAPProperty = de.Value
                If p.Name.ToUpper = Name And p.id_cat = id_cat Then
                    Return p
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Collects only the property IDs, not the properties, and sorts them because the
        ''' hashtable's enumeration order is not defined.
        ''' </summary>
        Public Function FindByID_CAT(ByVal id_cat As Integer) As Base.PropertyIDList
            Dim s As New Base.PropertyIDList
            For Each de As DictionaryEntry In Me
                Dim p As Base.I_SMAPProperty = de.Value
                If p.id_cat = id_cat Then
                    s.Add(p.ID)
                End If
            Next
            s.Sort()
            Return s
        End Function

        Public Overrides Function ToString() As String
            Dim s As String = "{ CatPropHT : " & vbCrLf
            For Each de As DictionaryEntry In Me
                s &= de.Value.ToString
            Next
            s &= " } " & vbCrLf
            Return s
        End Function

        ''' <summary>
        ''' Re-declares the base Clear so that it satisfies I_SMAPPropArray.Clear.
        ''' </summary>
        Public Overloads Sub Clear() Implements I_SMAPPropArray.Clear
            MyBase.Clear()
        End Sub

    End Class


End Namespace
