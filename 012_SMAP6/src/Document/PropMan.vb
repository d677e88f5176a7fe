' Keeps one document's property values in vd, keyed by property id, while the definitions live in
' pd, which callers may share. Definitions are looked up in three places: Cache.StdProperties for
' standard and virtual ids, the local pd for ids it holds, and DBCache.Properties for everything
' else. The Std, Cad, Custom and Virtual accessors turn typed ids into property ids and create a
' value the first time one is set. Synchronize gives local definitions with non-positive ids their
' permanent ids, and pd then raises ID_Prop_Changed so that On_ID_PropChange re-keys the matching
' values. The nested enumerator turns each value into a PropValTwin, which CustomCount,
' ClearCustom and ToDataset iterate.
Option Strict Off

Imports SMAP6.Base
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base.Cad
Imports System.Collections.Generic

Namespace Document
    Public Class PropMan
        Inherits SharedLogBase
        Implements I_PropMan
        ''' <summary>
        ''' Raised only when a value that already exists is overwritten through NewStd, NewCad,
        ''' NewCustom or the Std, Cad and Custom setters. It is not raised when a value is first
        ''' added or by the Virtual setter.
        ''' </summary>
        Friend Event PropValChange(ByVal id_prop As Integer)
        ''' <summary>
        ''' Every constructor and Unbind connect ID_Prop_Changed to On_ID_PropChange, so values
        ''' follow definitions when their ids are renumbered.
        ''' </summary>
        Friend WithEvents pd As PropsDict
        ''' <summary>
        ''' Unbind reads this flag: False means pd came from a caller and must be copied before this
        ''' instance can change it on its own.
        ''' </summary>
        Friend _localPD As Boolean = True  'indicates that PropsDict instance was created locally and can not be shared (for SolidEdge is that localPD = (owner is file))
        Friend Shared SolidEdgeProps As CAD_ID()
        Friend Shared SolidEdgeCount As Integer
        Public Shared StdProps As FILE_ID()
        Public Shared StdCount As Integer

        '----------------------------------------------------------------------------
        'class intended for use with sole file(or document)
        'for multiple files use DocMan
        '----------------------------------------------------------------------------
        Sub New()
            ' Owns both dictionaries, so _localPD keeps its default of True.
            pd = New PropsDict
            AddHandler pd.ID_Prop_Changed, AddressOf Me.On_ID_PropChange
            vd = New ValsDict

        End Sub
        ''' <summary>
        ''' Shares the caller's definitions but starts with no values; the shared pd is marked
        ''' non-local so that Unbind copies it first.
        ''' </summary>
        Sub New(ByRef pd As PropsDict)
            Me.pd = pd
            AddHandler pd.ID_Prop_Changed, AddressOf Me.On_ID_PropChange
            vd = New ValsDict
            _localPD = False
        End Sub
        ''' <summary>
        ''' Shares both definitions and values, so values added here are seen by every holder of vd.
        ''' </summary>
        Sub New(ByRef pd As PropsDict, ByRef vd As ValsDict)
            Me.pd = pd
            AddHandler pd.ID_Prop_Changed, AddressOf Me.On_ID_PropChange
            Me.vd = vd
            _localPD = False
        End Sub
        ''' <summary>
        ''' Adds without the Contains check that the id-based overloads make.
        ''' </summary>
        Public Sub Add(ByVal val As I_Value) Implements I_PropMan.Add
            vd.Add(val)
        End Sub
        ''' <summary>
        ''' The caller must make sure val.ID_Prop equals prop.ID, or the value is keyed under a
        ''' different definition.
        ''' </summary>
        Public Sub Add(ByVal prop As I_Property, ByVal val As I_Value)
            pd.Add(prop)
            vd.Add(val)
        End Sub
        ''' <summary>
        ''' Upsert of a single number plus text: a new entry takes id_doc, but updating an existing
        ''' entry leaves its ID_Doc unchanged.
        ''' </summary>
        Friend Sub Add(ByVal id_doc As Integer, ByVal id_prop As Integer, ByVal numval As Double, ByVal strval As String _
        , ByVal valfor As VAL_FORMAT) Implements I_PropMan.Add
            Dim prval As ValueDef

            If Not vd.Contains(id_prop) Then
                prval = CType(vd.getNew, ValueDef)
                prval.ID_Doc = id_doc
                prval.ID_Prop = id_prop

                prval.NumVal = numval

                prval.StrVal = strval
                prval.ValFormat = valfor
                vd.Add(prval)
            Else
                prval = CType(vd(id_prop), ValueDef)
                prval.StrVal = strval

                prval.NumVal = numval
                prval.ValFormat = valfor
            End If
        End Sub
        ''' <summary>
        ''' Range upsert: NumVal(0) holds the minimum and NumVal(1) the maximum. For example, 2.5
        ''' and 7 are stored as that pair, and the format is always forced to COMMON.
        ''' </summary>
        Friend Sub Add(ByVal id_doc As Integer, ByVal id_prop As Integer, ByVal minVal As Double, ByVal maxVal As Double _
       , ByVal strval As String) Implements I_PropMan.Add
            Dim prval As ValueDef

            If Not vd.Contains(id_prop) Then
                prval = CType(vd.getNew, ValueDef)
                prval.ID_Doc = id_doc
                prval.ID_Prop = id_prop

                prval.NumVal(0) = minVal
                prval.NumVal(1) = maxVal

                prval.StrVal = strval
                prval.ValFormat = VAL_FORMAT.COMMON
                vd.Add(prval)
            Else
                prval = CType(vd(id_prop), ValueDef)
                prval.NumVal(0) = minVal
                prval.NumVal(1) = maxVal
                prval.StrVal = strval
                prval.ValFormat = VAL_FORMAT.COMMON
            End If
        End Sub

        ''' <summary>
        ''' Both indexers read vd directly and do not look up any definition.
        ''' </summary>
        Default Public Overridable ReadOnly Property Item(ByVal prop As I_Property) As ValueDef
            Get
                Return vd(prop.ID)
            End Get
        End Property
        Default Public Overridable ReadOnly Property Item(ByVal id_prop As Integer) As ValueDef
            Get
                Return vd(id_prop)
            End Get
        End Property
        Public Function GetValue(id_prop As Integer) As I_Value Implements I_PropMan.GetValue
            Return Me(id_prop)
        End Function

        Public Function Has(ByVal prop As PropDef) As Boolean
            Return vd.Contains(prop.ID)
        End Function
        Public Function Has(ByVal ID_prop As Integer) As Boolean
            Return vd.Contains(ID_prop)
        End Function
        ''' <summary>
        ''' Definitions are looked up in the local pd first and then in DBCache, and a FindCustom
        ''' result of 0 means not found. The result is True only when a definition exists and this
        ''' document also holds a value for it.
        ''' </summary>
        Public Function HasCustom(ByVal Name As String) As Boolean
            'read from cache later than propman
            'propman can contain relevant custom property definition ONLY if there
            'is official defininition(deleted and locked property).
            Dim PDef As I_Property = Nothing
            Dim ID_prop As Integer = pd.FindCustom(Name)
            If ID_prop <> 0 Then PDef = pd(ID_prop)
            If PDef Is Nothing Then
                ID_prop = DBCache.Properties.FindCustom(Name)
                If ID_prop <> 0 Then PDef = DBCache.Properties(ID_prop)
            End If
            If PDef Is Nothing Then
                Return False
            ElseIf Me.Has(PDef.ID) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Result of the two-argument HasCustom, which tells apart no definition, a definition with
        ''' a value, and a definition only.
        ''' </summary>
        Public Enum HAS_CUSTOM
            Empty = -1 'indicates no define
            HasValue = 0 'indicates  true
            HasDef = 1 'indicates there is property define here
        End Enum
        ''' <summary>
        ''' ID is written only when a definition is found; for Empty the caller's variable is left
        ''' untouched.
        ''' </summary>
        Public Function HasCustom(ByVal Name As String, ByRef ID As Integer) As HAS_CUSTOM
            Dim PDef As I_Property = Nothing
            Dim ID_prop As Integer = pd.FindCustom(Name)
            If ID_prop <> 0 Then PDef = pd(ID_prop)
            If PDef Is Nothing Then
                ID_prop = DBCache.Properties.FindCustom(Name)
                If ID_prop <> 0 Then PDef = DBCache.Properties(ID_prop)
            End If
            If PDef Is Nothing Then
                Return HAS_CUSTOM.Empty
            Else
                ID = PDef.ID
                If Me.Has(PDef.ID) Then
                    Return HAS_CUSTOM.HasValue ' has value
                Else
                    Return HAS_CUSTOM.HasDef ' has define only
                End If
            End If
        End Function

        ''' <summary>
        ''' Removes only the value and keeps the definition. Returns False when there is no
        ''' definition or no value.
        ''' </summary>
        Public Function DeleteCustom(ByVal Name As String) As Boolean
            'read from cache later than propman
            'propman can contain relevant custom property definition ONLY if there
            'is official defininition(deleted and locked property).
            Dim PDef As I_Property = Nothing
            Dim ID_prop As Integer = pd.FindCustom(Name)
            If ID_prop <> 0 Then PDef = pd(ID_prop)
            If PDef Is Nothing Then
                ID_prop = DBCache.Properties.FindCustom(Name)
                If ID_prop <> 0 Then PDef = DBCache.Properties(ID_prop)
            End If
            If PDef Is Nothing Then
                Return False
            ElseIf Me.Has(PDef.ID) Then
                RemoveVal(PDef.ID)
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Builds a PropValTwin for every value, with a definition lookup for each, so the cost
        ''' grows with the number of values.
        ''' </summary>
        ReadOnly Property CustomCount As Integer
            Get
                Dim Count As Integer = 0
                For Each pv As PropValTwin In Me
                    If pv.SmapTyp = PROP_CLASS.custom Then Count += 1
                Next
                Return Count
            End Get
        End Property
        ''' <summary>
        ''' Only the SOLIDEDGE case returns the shared table; EMPTY and every other CAD type get a
        ''' new empty array.
        ''' </summary>
        Public Shared ReadOnly Property CadPropsByCad(ByVal ct As CAD_TYPE) As CAD_ID()
            Get
                Select Case ct
                    Case CAD_TYPE.SOLIDEDGE
                        Return SolidEdgeProps
                    Case CAD_TYPE.EMPTY
                        Return New CAD_ID() {}
                    Case Else
                        Return New CAD_ID() {}
                End Select
            End Get
        End Property
        Public Shared ReadOnly Property CadCountByCad(ByVal ct As CAD_TYPE) As Integer
            Get
                Select Case ct
                    Case CAD_TYPE.SOLIDEDGE
                        Return SolidEdgeCount
                    Case CAD_TYPE.EMPTY
                        Return 0
                    Case Else
                        Return 0
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Follows the CAD type currently active in CadServer.CADMan.
        ''' </summary>
        Public Shared ReadOnly Property CadProps() As CAD_ID()
            Get
                Dim ct As CAD_TYPE = CadServer.CADMan.nCadType
                Return CadPropsByCad(ct)
            End Get
        End Property
        ''' <summary>
        ''' Counts with the array length from CadPropsByCad rather than with SolidEdgeCount.
        ''' </summary>
        Public Shared ReadOnly Property CadCount() As Integer
            Get
                Dim ct As CAD_TYPE = CadServer.CADMan.nCadType
                Return CadPropsByCad(ct).Length
            End Get
        End Property
        ''' <summary>
        ''' Standard file properties sit at a fixed offset: property id = FileStartPos + fid, so if
        ''' FileStartPos were 10, fid 3 would give id 13.
        ''' </summary>
        Public Shared Function FileIDToProp(ByVal fid As AlleVia.Common.Streams.FILE_ID) As I_Property
            Return Cache.StdProperties(Cache.StdProperties.FileStartPos + fid)
        End Function
        ''' <summary>
        ''' CAD ids go through the CadID lookup table, not an offset.
        ''' </summary>
        Public Shared Function CadIDToProp(ByVal cid As AlleVia.Common.Streams.CAD_ID) As I_Property
            Return Cache.StdProperties(Cache.StdProperties.CadID(cid))
        End Function
        ''' <summary>
        ''' Ids from 1 to VirtualStartPos+6 come from the standard cache, which covers the seven
        ''' virtual ids from VirtualStartPos upward; for example, with VirtualStartPos 100 that is
        ''' ids 1 to 106. Negative ids found in pd come from pd. Zero, larger ids and negative ids
        ''' missing from pd go to DBCache.
        ''' </summary>
        Public Function GetPropDef(ByVal id_prop As Integer) As I_Property
            If id_prop > 0 And id_prop <= Cache.StdProperties.VirtualStartPos + 7 - 1 Then
                Return Cache.StdProperties(id_prop)
            ElseIf id_prop < 0 And pd(id_prop) IsNot Nothing Then
                Return pd(id_prop)
            Else
                Return DBCache.Properties(id_prop)
            End If
        End Function
        ''' <summary>
        ''' Every CAD id from strMaterial through strWeb belongs to SOLIDEDGE, EMPTY maps to EMPTY,
        ''' and any other id throws ArgumentException.
        ''' </summary>
        Public Shared Function GetPropCadType(ByVal cid As AlleVia.Common.Streams.CAD_ID) As CAD_TYPE
            Select Case cid
                Case CAD_ID.EMPTY
                    Return CAD_TYPE.EMPTY
                Case CAD_ID.strMaterial To CAD_ID.strWeb
                    Return CAD_TYPE.SOLIDEDGE
                Case Else
                    Throw New ArgumentException("unknown cad prop id=" & cid.ToString)
            End Select
        End Function

        ''' <summary>
        ''' Upsert by file id: an existing value is overwritten and the change raised, while a new
        ''' one is added with ID_Doc 0 and no event.
        ''' </summary>
        Public Sub NewStd(ByVal fid As AlleVia.Common.Streams.FILE_ID, ByVal val As String)
            Dim id As Integer = FileIDToProp(fid).ID
            If Me.Has(id) Then
                Me(id).StrVal = val
                RaiseEvent PropValChange(id)
            Else
                Dim prval As I_Value = New ValueDef(val, id)
                prval.ID_Doc = 0 'document will be bound here

                Me.Add(prval)

            End If
        End Sub
        ''' <summary>
        ''' Same as NewStd, but the property id comes from the CadID table.
        ''' </summary>
        Public Sub NewCad(ByVal cid As AlleVia.Common.Streams.CAD_ID, ByVal val As String)
            Dim id As Integer = Cache.StdProperties.CadID(cid)
            If Me.Has(id) Then
                Me(id).StrVal = val
                RaiseEvent PropValChange(id)
            Else
                Dim prval As I_Value = New ValueDef(val, id)
                prval.ID_Doc = 0  'document will be bound here
                Me.Add(prval)

            End If
        End Sub
        ''' <summary>
        ''' Three cases: a value already exists, so it is overwritten through Custom; no definition
        ''' exists, so one is created in pd; or a definition exists without a value, so it is
        ''' fetched.
        ''' </summary>
        Public Sub NewCustom(ByVal name As String, ByVal val As String)
            Dim id As Integer
            Dim hc As HAS_CUSTOM = Me.HasCustom(name, id)
            If hc = HAS_CUSTOM.HasValue Then
                Me.Custom(name) = val
                RaiseEvent PropValChange(id)
            Else 'pd.add must ensure creating property"(prop.ID) 
                Dim prop As I_Property
                If hc = HAS_CUSTOM.Empty Then
                    ' The new definition stays in the local pd; Synchronize later renumbers it if
                    ' its id is not positive.
                    prop = pd.getNew
                    prop.Name = name
                    prop.SmapType = PROP_CLASS.custom
                    pd.Add(prop)
                Else
                    'get propdef from either some cache(return already loaded propdef) or from db
                    prop = GetPropDef(id)
                End If

                ' The value is keyed by prop.ID, so the definition must already have its id when
                ' this runs.
                Dim prval As I_Value = New ValueDef(val, prop.ID)
                prval.ID_Doc = 0 'force autorecognition  - document will be bound here
                Me.Add(prval)
            End If
        End Sub
        ''' <summary>
        ''' The getter reads vd without checking and relies on the indexer when the value is
        ''' missing; the setter creates the value through NewStd.
        ''' </summary>
        Property Std(ByVal fid As AlleVia.Common.Streams.FILE_ID) As String
            Get

                Return vd(FileIDToProp(fid).ID).StrVal
            End Get
            Set(ByVal Value As String)
                Dim id As Integer = FileIDToProp(fid).ID
                If vd.Contains(id) Then
                    vd(id).StrVal = Value
                    RaiseEvent PropValChange(id)
                Else
                    NewStd(fid, Value)
                End If
            End Set
        End Property
        ReadOnly Property HasStd(ByVal fid As AlleVia.Common.Streams.FILE_ID) As Boolean
            Get
                Return vd.Contains(FileIDToProp(fid).ID)
            End Get
        End Property
        ''' <summary>
        ''' The parameter is a CAD id despite its name.
        ''' </summary>
        ReadOnly Property HasCad(ByVal fid As AlleVia.Common.Streams.CAD_ID) As Boolean
            Get
                Return vd.Contains(CadIDToProp(fid).ID)

            End Get
        End Property

        ''' <summary>
        ''' Resolves the id through CadIDToProp, while NewCad uses Cache.StdProperties.CadID
        ''' directly; both go through the same table.
        ''' </summary>
        Property Cad(ByVal cid As AlleVia.Common.Streams.CAD_ID) As String
            Get
                Return vd(CadIDToProp(cid).ID).StrVal
            End Get
            Set(ByVal Value As String)
                Dim id As Integer = CadIDToProp(cid).ID
                If vd.Contains(id) Then
                    vd(id).StrVal = Value
                    RaiseEvent PropValChange(CadIDToProp(cid).ID)
                Else
                    NewCad(cid, Value)
                End If
            End Set
        End Property
        ''' <summary>
        ''' With Option Strict Off, the integer id converts to FILE_ID or CAD_ID without a cast.
        ''' Every class other than STANDARD and cad throws NotSupportedException.
        ''' </summary>
        Property File(ByVal pc As AlleVia.Common.Streams.PROP_CLASS, ByVal id As Integer) As String
            Get
                Select Case pc
                    Case PROP_CLASS.STANDARD
                        Return Std(id)
                    Case PROP_CLASS.cad
                        Return Cad(id)
                    Case Else
                        Throw New NotSupportedException
                End Select
            End Get
            Set(ByVal Value As String)
                Select Case pc
                    Case PROP_CLASS.STANDARD
                        Std(id) = Value
                    Case PROP_CLASS.cad
                        Cad(id) = Value
                    Case Else
                        Throw New NotSupportedException
                End Select
            End Set
        End Property
        ''' <summary>
        ''' The getter throws ArgumentException unless both a definition and a value exist.
        ''' </summary>
        Property Custom(ByVal name As String) As String
            Get
                Dim id As Integer
                Dim has_cust_res As HAS_CUSTOM = Me.HasCustom(name, id)
                If has_cust_res = HAS_CUSTOM.HasValue Then
                    Return vd(id).StrVal
                Else
                    Throw New ArgumentException("No such custom property [" & name & "] ")
                End If
            End Get
            Set(ByVal Value As String)
                ' When no value exists, NewCustom adds one. If the second lookup then finds it,
                ' the text is written again and PropValChange is raised, so a first set can also
                ' raise the event.
                If Not Me.HasCustom(name) Then
                    Me.NewCustom(name, Value)
                End If

                Dim id As Integer

                If Me.HasCustom(name, id) = HAS_CUSTOM.HasValue Then
                    vd(id).StrVal = Value
                    RaiseEvent PropValChange(id)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Virtual property id = VirtualStartPos + vid. The setter upserts without raising
        ''' PropValChange.
        ''' </summary>
        Property Virtual(ByVal vid As VIRTUAL_ID) As String
            Get
                Return vd(Cache.StdProperties.VirtualStartPos + vid).StrVal
            End Get
            Set(ByVal Value As String)
                Dim id_prop As Integer = Cache.StdProperties.VirtualStartPos + vid
                If Not Me.Has(id_prop) Then
                    Dim vdef As ValueDef = New ValueDef(Value, id_prop)
                    Me.Add(vdef)
                Else
                    vd(id_prop).StrVal = Value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Deletes the value only; pd is left untouched.
        ''' </summary>
        Public Sub RemoveVal(ByVal id_prop As Integer)
            vd.Delete(id_prop)
        End Sub
        Public Sub Clear()
            vd.Clear()
        End Sub
        ''' <summary>
        ''' Ids are collected first and deleted afterwards, because deleting from vd while its
        ''' enumerator is running would break the enumeration. Custom values whose names fail
        ''' IsReportableProp are kept.
        ''' </summary>
        Public Sub ClearCustom()
            ' remove only customeditable proprties from vd Dictionary
            Dim col As New Microsoft.VisualBasic.Collection
            For Each pv As PropValTwin In Me
                If pv.SmapTyp = PROP_CLASS.custom _
                    And Document.IsReportableProp(pv.Name) Then
                    'set all all valid properties for deletion,  later maybe read-only flag will  be checked as well
                    col.Add(pv.Id_prop)
                End If
            Next
            'actually delete all markedd properties
            For Each id_prop As Integer In col
                RemoveVal(id_prop)
            Next
        End Sub
        ''' <summary>
        ''' Swaps a shared pd for a private copy and moves the handler onto the copy, so that later
        ''' definitions and renumbering no longer reach the owner. Does nothing when pd is already
        ''' local.
        ''' </summary>
        Public Sub Unbind()
            ' isolate real data
            If Not _localPD Then
                RemoveHandler pd.ID_Prop_Changed, AddressOf Me.On_ID_PropChange
                pd = New PropsDict(pd) 'save copy usable by owner
                _localPD = True
                AddHandler pd.ID_Prop_Changed, AddressOf Me.On_ID_PropChange
            End If
        End Sub

        ''' <summary>
        ''' Looks up a localized name by the enum name, with "#" plus that name passed as the second
        ''' argument. Any exception falls back to the bare enum name.
        ''' </summary>
        Public Shared ReadOnly Property StdName(ByVal fid As AlleVia.Common.Streams.FILE_ID) As String
            Get
                Try
                    Return Singleton(Of LRS).Instance(fid.ToString, "#" & fid.ToString)
                Catch
                    Return fid.ToString
                End Try
            End Get
        End Property
        Public Shared ReadOnly Property CadName(ByVal cid As AlleVia.Common.Streams.CAD_ID) As String
            Get
                Try
                    Return Singleton(Of LRS).Instance(cid.ToString, "#" & cid.ToString)

                Catch
                    Return cid.ToString
                End Try
            End Get
        End Property
        ''' <summary>
        ''' Chooses the log in this order: the argument, then the shared lm, then a new
        ''' ExceptionLogMan. Names that pass IsReportableProp return True; any other name logs
        ''' ReservedCustomNameException with ForAll and returns False.
        ''' </summary>
        Public Shared Function CheckCustomName(ByVal strName As String, Optional ByVal log As LogMan = Nothing) As Boolean
            Dim result As Boolean = False
            If log IsNot Nothing Then
            ElseIf lm IsNot Nothing Then
                log = lm
            Else
                log = New ExceptionLogMan
            End If

            If Document.IsReportableProp(strName) = False Then 'nothing but resevered word is not ok
                log.Log(New ReservedCustomNameException(strName), LogMan.LOG_MODE.ForAll)
            Else

                result = True

            End If

            Return result



        End Function

        ''' <summary>
        ''' Wraps vd's dictionary enumerator, so the order is whatever vd yields, and turns each
        ''' entry into a PropValTwin.
        ''' </summary>
        Public Class PropValTwinEnumerator
            Implements IEnumerator

            Private index As Integer = -1
            Private owner As PropMan
            Private ve As IDictionaryEnumerator
            Public Sub New(ByVal aowner As PropMan)
                owner = aowner
                ve = owner.vd.GetEnumerator()
            End Sub
            Public ReadOnly Property Current() As Object Implements IEnumerator.Current
                Get
                    ' Builds a new twin on every read of Current, so changes to a twin are never
                    ' written back to vd.
                    Dim pvt As New PropValTwin
                    Dim vdef As ValueDef = ve.Value
                    pvt.strVal = vdef.StrVal
                    pvt.strValForm = vdef.StrVal(True)
                    pvt.numVal(0) = vdef.NumVal(0)
                    pvt.numVal(1) = vdef.NumVal(1)
                    pvt.ValFormat = vdef.ValFormat
                    pvt.Id_prop = vdef.ID_Prop
                    Try
                        ' Positive ids and ids that pd does not hold are resolved through the
                        ' standard or database caches; only non-positive ids held by pd use pd.
                        If vdef.ID_Prop > 0 OrElse owner.pd(vdef.ID_Prop) Is Nothing Then
                            ' Ids above the standard range, and standard ids the cache lacks, fall
                            ' through to DBCache.
                            If vdef.ID_Prop > Cache.StdProperties.VirtualStartPos + 7 - 1 OrElse Cache.StdProperties(vdef.ID_Prop) Is Nothing Then
                                pvt.Name = (DBCache.Properties(vdef.ID_Prop)).Name
                                pvt.SmapTyp = (DBCache.Properties(vdef.ID_Prop)).SmapType
                                pvt.GUIDprop = (DBCache.Properties(vdef.ID_Prop)).GUIDProp
                                pvt.unitclass = DBCache.Properties(vdef.ID_Prop).UnitClass
                            Else

                                pvt.Name = Cache.StdProperties(vdef.ID_Prop).Name
                                pvt.SmapTyp = Cache.StdProperties(vdef.ID_Prop).SmapType
                                pvt.GUIDprop = Cache.StdProperties(vdef.ID_Prop).GUIDProp
                                pvt.unitclass = Cache.StdProperties(vdef.ID_Prop).UnitClass
                            End If
                        Else
                            pvt.Name = owner.pd(vdef.ID_Prop).Name
                            pvt.SmapTyp = owner.pd(vdef.ID_Prop).SmapType
                            pvt.GUIDprop = owner.pd(vdef.ID_Prop).GUIDProp
                            pvt.unitclass = owner.pd(vdef.ID_Prop).UnitClass
                        End If
                    Catch ex As Exception
                    End Try
                    Return pvt



                End Get
            End Property
            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                Return ve.MoveNext()
            End Function
            Public Sub Reset() Implements IEnumerator.Reset
                ve.Reset()
            End Sub
        End Class
        ''' <summary>
        ''' Lets For Each run over a PropMan through the GetEnumerator pattern, even though no
        ''' IEnumerable is declared.
        ''' </summary>
        Function GetEnumerator() As IEnumerator
            Return New PropValTwinEnumerator(Me)
        End Function
        ''' <summary>
        ''' Runs only while pd.bSynchronized is False. Each definition with an id of 0 or below gets
        ''' a permanent id through pdef.Synchronize, except custom definitions with names that are
        ''' not reportable. For example, id -3 might become 57; the entry under -3 is then deleted
        ''' after the loop, because pd cannot be changed while it is being enumerated.
        ''' </summary>
        Public Sub Synchronize()
            Dim old_new As New Dictionary(Of String, String)
            Dim ischange As Boolean
            If Not pd.bSynchronized Then
                Dim item As DictionaryEntry
                For Each item In pd
                    ' Reset for each definition so that one skipped custom does not affect the
                    ' next.
                    ischange = True
                    Dim pdef As PropDef = CType(item.Value, PropDef)
                    Dim num_id As Integer
                    If pdef.ID <= 0 Then
                        num_id = pdef.ID
                        'special inhibit for obsolete customs 
                        If pdef.SmapType = PROP_CLASS.custom _
                            And Not Document.IsReportableProp(pdef.Name) Then
                            ischange = False
                        End If
                        If ischange Then
                            pdef.Synchronize()
                            'pm and other document objects binding fails,
                            'all must get notification about event change
                            'change them now
                            old_new.Add(num_id.ToString, pdef.ID.ToString)
                        End If
                    End If
                Next
                'delete old entries
                For Each pair As KeyValuePair(Of String, String) In old_new
                    pd.Delete(CInt(pair.Key))
                Next
            End If
        End Sub
        ''' <summary>
        ''' Moves a value from its old key to its new one. ID_Prop is updated before it is added
        ''' again, because vd keys entries by that id. Does nothing when no value exists under old.
        ''' </summary>
        Private Sub On_ID_PropChange(ByVal old As Integer, ByVal newID As Integer)

            If vd.Contains(old) Then
                'move value
                Dim val As ValueDef = CType(vd(old), ValueDef)
                vd.Delete(old)
                val.ID_Prop = newID
                vd.Add(val)

            End If
        End Sub
        Property Format() As String Implements I_PropMan.Format
            Get
                Return m_format
            End Get
            Set(ByVal Value As String)
                m_format = Value
            End Set
        End Property
        ''' <summary>
        ''' Holds only the format text given to the Format property; nothing else in this class
        ''' reads it.
        ''' </summary>
        Protected m_format As String 'rbn, filed, unordered, xml ...

        ''' <summary>
        ''' Resolves the path through FileServer and hands this instance to the CAD manager to be
        ''' filled in, with both flags True.
        ''' </summary>
        Public Sub ReadFile(ByVal strPath As String) Implements SMAP6.Base.I_PropMan.ReadFile
            CadServer.CADMan.ReadAllProps(Me, FileServer.GetDataPath(strPath), True, True)
        End Sub

        ''' <summary>
        ''' Writes through the CAD manager with the last flag False, overwriting only when
        ''' bOverWrite is set.
        ''' </summary>
        Public Sub WriteFile(ByVal strPath As String, Optional ByVal bOverWrite As Boolean = False) Implements SMAP6.Base.I_PropMan.WriteFile
            CadServer.CADMan.WriteAllProps(FileServer.GetDataPath(strPath), Me, bOverWrite, False)
        End Sub

        Public Overridable Function IsClassSupported(pc As PROP_CLASS) As Boolean Implements SMAP6.Base.I_PropMan.IsClassSupported
            Select Case pc
                Case PROP_CLASS.STANDARD _
                , PROP_CLASS.cad _
                , PROP_CLASS.custom
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' The table is created as "FileProps" and renamed "DocProp" before any rows are added.
        ''' AcceptChanges leaves every row Unchanged, so the DataSet holds no pending changes.
        ''' </summary>
        Public Overridable Function ToDataset() As DataSet Implements I_PropMan.ToDataset
            Dim DS As New DataSet()
            Dim table As New DataTable("FileProps")
            DS.Tables.Add(table)
            table.TableName = "DocProp"
            table.Columns.Add("Property", GetType(String))

            table.Columns.Add("Value", GetType(String))
            table.Columns.Add("SmapType", GetType(PROP_CLASS))
            For Each pv As PropValTwin In Me
                Dim dr As DataRow = table.NewRow
                dr(0) = pv.Name
                dr(1) = pv.strVal
                dr(2) = pv.SmapTyp
                table.Rows.Add(dr)
            Next
            DS.AcceptChanges()
            Return DS


        End Function

    End Class

    ''' <summary>
    ''' Logged by CheckCustomName when a custom property name fails IsReportableProp.
    ''' </summary>
    Public Class ReservedCustomNameException
        Inherits MultiLangException
        Sub New(ByVal name As String)
            MyBase.New(name)

        End Sub

    End Class
End Namespace
