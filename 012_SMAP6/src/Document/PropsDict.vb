' Holds property definitions in a Hashtable keyed by the string form of each property's integer
' ID, with integer-based lookup, removal, and search by name or GUID. New definitions get negative
' IDs from a falling counter, and bSynchronized reports False while any of those remain.
' PropsDictEvents keeps such a dictionary in step with database events: it clears and reloads it
' through DB.DBProp.ReadAllProperties, then raises DataChange. Fill copies the entries into a
' report table. Two comparers order properties by SMAP type and then by name; one takes property
' objects, the other takes integer IDs resolved through DBCache.Properties.
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports AlleVia.Common

Namespace Document
Public Class PropsDict
    Inherits Hashtable
    Implements SMAP6.Base.I_PropArray
    Implements SMAP6.Base.I_Reportable
    Public Event ID_Prop_Changed(ByVal old As Integer, ByVal newID As Integer)
    ''' <summary>
    ''' The first definition from getNew gets -1, and the counter then falls by one, so later ones
    ''' get -2, -3 and so on.
    ''' </summary>
    Protected MaxID As Integer = -1
    Public Sub New()

    End Sub
    Public Sub New(ByVal from As PropsDict)
        MyBase.New(CType(from, Collections.IDictionary))
    End Sub
    ''' <summary>
    ''' Subscribed to each PropDef made by getNew. It fires only if the old ID is still a key, and
    ''' it passes the property's current ID rather than newID. The entry stays under its old key.
    ''' </summary>
    Public Sub OnPropChange(ByVal old As Integer, ByVal newID As Integer)
        If Contains(old) Then
            Dim propd As I_Property = CType(Me(old), I_Property)
            RaiseEvent ID_Prop_Changed(old, propd.ID)
        End If
    End Sub
    ''' <summary>
    ''' Keys are strings, so the ID must be converted; an Integer passed straight to the base
    ''' Contains would never match a key.
    ''' </summary>
    Public Overloads Function Contains(ByVal id As Integer) As Boolean
        Return MyBase.Contains(id.ToString)
    End Function
    ''' <summary>
    ''' The key is taken from value.ID, so adding a second property with the same ID makes Hashtable
    ''' throw.
    ''' </summary>
    Public Shadows Sub Add(ByVal value As I_Property) Implements I_PropArray.Add
        MyBase.Add(value.ID.ToString, value)
    End Sub
    ''' <summary>
    ''' The new definition is not added here; the caller must Add it once it is ready.
    ''' </summary>
    Public Function getNew() As I_Property Implements I_PropArray.getNew
        Dim PropD As PropDef
        PropD = New PropDef
        AddHandler PropD.ID_Changed, AddressOf OnPropChange
        PropD.ID = MaxID
        MaxID -= 1
        Return PropD
    End Function
    ''' <summary>
    ''' A missing ID gives Nothing rather than an exception.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal id As Integer) As I_Property Implements I_PropArray.Item
        Get
            If Not MyBase.Contains(id.ToString) Then
                Return Nothing
            End If
            Return CType(MyBase.Item(id.ToString), I_Property)
        End Get
    End Property
    Public Overrides Function ToString() As String
        Dim s As String = "{ PropsHT : " & vbNewLine
        Dim de As DictionaryEntry
        For Each de In Me
            s &= de.Value.ToString()
        Next
        Return s & " } " & vbNewLine
    End Function
    ''' <summary>
    ''' Every value is cast to PropDef so that its ID_Changed handler is removed before the entries
    ''' are dropped.
    ''' </summary>
    Public Overrides Sub Clear()
        Dim de As DictionaryEntry
        For Each de In Me
            RemoveHandler CType(de.Value, PropDef).ID_Changed, AddressOf OnPropChange
        Next
        MyBase.Clear()
    End Sub
    ''' <summary>
    ''' An unknown ID does nothing.
    ''' </summary>
    Public Sub Delete(ByVal id As Integer) Implements I_PropArray.Delete
        If Not MyBase.Contains(id.ToString) Then
            Return
        End If
        RemoveHandler CType(Me(id), PropDef).ID_Changed, AddressOf OnPropChange

        MyBase.Remove(id.ToString)
    End Sub

    Public ReadOnly Property bSynchronized() As Boolean Implements I_PropArray.bSynchronized
        Get
            Dim Result As Boolean = True
            Dim pd As PropDef
            For Each de As DictionaryEntry In Me
                pd = CType(de.Value, PropDef)
                ' A negative ID makes the result False unless the property is Custom and
                ' Document.IsReportableProp rejects its name. For example, a Custom property with
                ' ID -2 and a rejected name is skipped, but an SMAPInternal property with ID -1
                ' gives False.
                If pd.ID < 0 AndAlso Not (pd.SmapType = SmapPropTypes.Custom And Not Document.IsReportableProp(pd.Name)) Then
                    Result = False
                    Exit For
                End If
            Next
            Return Result
        End Get
    End Property
    ''' <summary>
    ''' The name match ignores case and counts only Custom properties. The first match in hash order
    ''' wins, and 0 means not found.
    ''' </summary>
    Public Function FindCustom(ByVal name As String) As Integer
        Dim PD As PropDef
        For Each de As DictionaryEntry In Me
            PD = CType(de.Value, PropDef)
            If String.Compare(name, PD.Name, True) = 0 And PD.SmapType = SmapPropTypes.Custom Then
                Return PD.ID
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Custom properties are matched by name and the other known types by GUID. An empty GUID
    ''' throws. An unexpected type shows a message box and then returns the default 0.
    ''' </summary>
    Public Function Find(ByVal ip As PropDef) As Integer Implements I_PropArray.Find
        Select Case ip.SmapType
            Case SmapPropTypes.Custom
                Return FindCustom(ip.Name)
            Case SmapPropTypes.SMAPInternal, SmapPropTypes.SmapHidden, SmapPropTypes.SMAPAttribute

                If ip.GUIDProp <> AlleVia.Common.Streams.Guids.EMPTY_GUID Then
                    Dim PD As PropDef
                    For Each de As DictionaryEntry In Me
                        PD = CType(de.Value, PropDef)
                        If PD.GUIDProp = ip.GUIDProp Then
                            Return PD.ID
                        End If
                    Next
                    Return 0
                Else
                    Throw New PropGUIDEmptyException(ip.Name)
                End If
            Case Else
                MsgBox("Tipo proprietà innaspettato : " & CStr(CInt(ip.SmapType)) & " !")
        End Select
    End Function
    ''' <summary>
    ''' The check runs both ways, so neither dictionary may hold a propType definition that the
    ''' other lacks. Find results of 0 or less count as missing, so a match whose own ID is negative
    ''' also counts as absent.
    ''' </summary>
    Public Shared Function EqualsByPropDefs(ByVal pd1 As PropsDict, ByVal pd2 As PropsDict, ByVal propType As PROP_CLASS) As Boolean
        If Not HasEqualPropDefs(pd1, pd2, propType) Then
            Return False
        End If
        Return HasEqualPropDefs(pd2, pd1, propType)
    End Function
    Protected Shared Function HasEqualPropDefs(ByVal what As PropsDict, ByVal where As PropsDict, ByVal proptype As AlleVia.Common.Streams.PROP_CLASS) As Boolean

        For Each de As DictionaryEntry In what
            Dim PropD As PropDef = CType(de.Value, PropDef)
            If PropD.SmapType = proptype Then
                If where.Find(PropD) <= 0 Then Return False
            End If
        Next
        Return True
    End Function
#Region " I_Reportable Interface "
    Public Event DataChange() Implements SMAP6.Base.I_Reportable.DataChange
    Protected Sub onDataChanged()
        RaiseEvent DataChange()
    End Sub

#End Region
#Region "IDrepository"

    Public Sub Fill(ByRef DT As System.Data.DataTable, ByVal Pfilter As SMAP6.Base.PropertyIDList, ByVal Dfilter As SMAP6.Base.DocAttribList, ByVal FilterChanged As Boolean, ByVal units As Boolean, ByVal RemoveC As Boolean, ByVal SortCOl As Integer) Implements SMAP6.Base.I_Reportable.Fill
        Dim DSprops As dsPropRep.PropDataTable
        Try
            ' If DT is not a dsPropRep.PropDataTable, this assignment throws, and the method
            ' returns without touching the table.
            DSprops = DT
        Catch
            Return
        End Try
        DSprops.Clear()
        Dim pd As PropDef
        Dim DR As dsPropRep.PropRow
        For Each de As DictionaryEntry In Me
            pd = CType(de.Value, PropDef)
            ' An empty Pfilter lets every property through.
            If Pfilter.Count = 0 Or Pfilter.Contains(pd.ID) Then
                DR = DSprops.NewPropRow
                DR.id_prop = pd.ID
                DR.Name = pd.Name
                DR.Smap_type = CInt(pd.SmapType)
                DR.Selected = False
                DSprops.AddPropRow(DR)
            End If
        Next

        ' AcceptChanges leaves the rows Unchanged, so the freshly filled table shows no pending
        ' edits.
        DSprops.AcceptChanges()
        DSprops.DefaultView.Sort = "smap_type,id_prop"
    End Sub
#End Region
End Class
Public Class PropsDictEvents
    Inherits PropsDict
    ''' <summary>
    ''' Handlers on the shared database events are attached before the first load, so changes made
    ''' after construction are picked up.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        AddHandler SMAP6.Base.DB.DBProp.PropertyAdded, AddressOf onPropertyAdded
        AddHandler SMAP6.Base.DB.DBProp.PropertyRemoved, AddressOf onPropertyRemoved
        AddHandler SMAP6.Base.DB.DBProp.AfterCleanProperties, AddressOf onCleanProps
        AddHandler SMAP6.Base.DB.Administrative.NewDatabase, AddressOf onCleanProps
        AddHandler SMAP6.Base.DB.Administrative.NewDBInfo, AddressOf onCleanProps
        AddHandler DBCache.UseDBChanged, AddressOf onCleanProps
        onCleanProps()
    End Sub
    ''' <summary>
    ''' An added property triggers a full reload instead of a single insert.
    ''' </summary>
    Protected Sub onPropertyAdded(ByVal p As SMAP6.Base.I_Property)
        onCleanProps()
    End Sub
    ''' <summary>
    ''' DataChange is raised only when the removed ID was actually held.
    ''' </summary>
    Protected Sub onPropertyRemoved(ByVal id As Integer)
        If Contains(id) Then
            Delete(id)
            onDataChanged()
        End If
    End Sub
    ''' <summary>
    ''' This calls PropsDict.Clear, which also detaches ID_Changed handlers. When DBCache.UseDB is
    ''' False, the dictionary stays empty and DataChange is not raised.
    ''' </summary>
    Protected Sub onCleanProps()
        MyBase.Clear()
        If DBCache.UseDB Then
            Try
                ' On a load error the dictionary is emptied and the error is passed on; DataChange
                ' is then not raised.
                DB.DBProp.ReadAllProperties(Me)
            Catch ex As Exception
                MyBase.Clear()
                Throw
            End Try
            onDataChanged()
        End If
    End Sub
End Class
''' <summary>
''' Carries the name of the property whose GUID was empty.
''' </summary>
Public Class PropGUIDEmptyException
    Inherits AlleVia.Common.MultiLangException
    Public Sub New(ByVal propName As String)
        MyBase.New(propName)
    End Sub
End Class
Public Class PropIDByTypeNameComparer
    Inherits PropByTypeNameComparer
    Public Sub New()

    End Sub
    ''' <summary>
    ''' x and y are property IDs boxed as objects. Each is looked up in DBCache.Properties before
    ''' the type-then-name comparison.
    ''' </summary>
    Public Overrides Function Compare(x As Object, y As Object) As Integer
        Return MyBase.Compare(DBCache.Properties(CInt(x)), DBCache.Properties(CInt(y)))
    End Function
End Class
Public Class PropByTypeNameComparer
    Implements IComparer

    Public Sub New()

    End Sub
    Public Overridable Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Return Compare(CType(x, I_Property), CType(y, I_Property))
    End Function
    ''' <summary>
    ''' Two Custom properties named Beta and Alpha sort Alpha first. Properties of different SMAP
    ''' types sort by type value whatever their names.
    ''' </summary>
    Protected Function Compare(ByVal propX As I_Property, ByVal propY As I_Property) As Integer
        Dim typecomp As Integer = propX.SmapType.CompareTo(propY.SmapType)
        If typecomp = 0 Then
            Return propX.Name.CompareTo(propY.Name)
        Else
            Return typecomp
        End If
    End Function
End Class
End Namespace
