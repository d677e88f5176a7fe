' Keeps a CatPropDict in step with the database layer. On construction it subscribes to shared
' property and database events and loads at once. After that it adds properties as they are
' reported and rebuilds itself whenever properties are cleaned or the database changes.
Imports SMAP6.Base.DB

Namespace Document
    Public Class CatPropDictEvent
        Inherits CatPropDict

        Public Sub New()
            MyBase.New()
            AddHandler DBProp.PropertySMAPAdded, AddressOf Me.onPropertySMAPAdded
            AddHandler Base.DB.DBProp.PropertyRemoved, AddressOf Me.onPropertyRemoved
            AddHandler DBProp.AfterCleanProperties, AddressOf Me.onCleanProps
            AddHandler Base.DB.Administrative.NewDatabase, AddressOf Me.onCleanProps
            AddHandler Base.DB.Administrative.NewDBInfo, AddressOf Me.onCleanProps
            AddHandler DBCache.UseDBChanged, AddressOf Me.onCleanProps
            onCleanProps()
        End Sub

        Sub onPropertySMAPAdded(ByVal p As Base.I_SMAPProperty)
            ' Skips pairs that are already present, since Add throws on a duplicate key.
            If Not Contains(p.id_cat, p.ID) Then
                Add(p)
            End If
        End Sub

        Sub onPropertyRemoved(ByVal id As Integer)
        End Sub

        Sub onCleanProps()
            ' Clearing first means that switching to no database leaves the dictionary empty
            ' instead of stale.
            Clear()
            If DBCache.UseDB Then
                DBProp.ReadAllCatsProp(Me)
            End If
        End Sub

    End Class


End Namespace
