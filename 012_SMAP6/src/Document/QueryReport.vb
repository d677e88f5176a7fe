' Keeps a query definition (property rows, terms and clauses) bound to a category list and turns
' it into a filter term. Setting DataSource subscribes Rebind to the list's DataChange event.
' Rebind and LoadFromFile both raise BeginLoadData, refresh the property rows for the listed
' categories, then raise EndLoadData and ReportDataChanged. Saved definitions are read and written
' as XML without schema, and after reading, SynchronizeProps remaps stored property IDs to the
' current cache before rows are refreshed. CreateFilterTerm builds a CNF or DNF term from the
' first term's used clauses.
#Region "Options"
Option Strict On
Option Explicit On
#End Region 'Options

#Region "Imports"
Imports SMAP6.Base
Imports AlleVia.Common.Streams
#End Region 'Imports

Namespace Document

Public Class QueryReport
    Inherits ReportQuerySet
    Implements I_Report

#Region "Event related"
    Public Event BeginLoadData() Implements I_Report.BeginLoadData
    Public Event EndLoadData() Implements I_Report.EndLoadData
    Public Event ReportDataChanged(ByVal Sender As Object) Implements I_Report.ReportDataChanged
#End Region 'Event related

#Region "Constructor"
    Public Sub New()
        MyBase.New() 'DO NOT REMOVE
        ' Sorting the default view by SMAP type, then by display name with unit, keeps rows of the
        ' same type together.
        Prop.DefaultView.Sort = String.Format("{0},{1}", Prop.SMAP_TypeColumn.ColumnName, Prop.DisplayNameUnitColumn.ColumnName)
    End Sub 'New
#End Region 'Constructor

#Region "Private variables"
    ''' <summary>
    ''' The category list the report is built on. LoadFromDB enumerates it as integer category IDs.
    ''' </summary>
    Protected m_DS As CatListID
    ''' <summary>
    ''' The setter of SourceFileName replaces Nothing with an empty string.
    ''' </summary>
    Protected srcFName As String = ""
#End Region 'Private variables

#Region "I_Report required property"
    ReadOnly Property DAfilter() As DocAttribList Implements I_Report.DAfilter
        Get
            ' No document-attribute filter is supplied.
            Return Nothing
        End Get
    End Property

    ReadOnly Property Pfilter() As PropertyIDList Implements I_Report.Pfilter
        Get
            ' No property filter is supplied.
            Return Nothing
        End Get
    End Property

    'I_Reportable
    Property DataSource() As I_Reportable Implements I_Report.DataSource
        Get
            Return m_DS
        End Get
        Set(ByVal Value As I_Reportable)
            ' The handler is removed before the list is replaced, so the old list no longer
            ' triggers Rebind.
            If m_DS IsNot Nothing Then RemoveHandler CType(m_DS, CatList).DataChange, AddressOf Rebind
            ' Any I_Reportable that is not a CatListID fails this cast.
            m_DS = CType(Value, CatListID) 'Cast to local type
            AddHandler CType(m_DS, CatList).DataChange, AddressOf Rebind
            ' Rebuilds the property rows for the new list at once.
            Rebind()
        End Set
    End Property 'DataSource
#End Region 'I_Report required property

#Region "I_Report required methods"
    Public Sub Rebind() Implements I_Report.Rebind
        RaiseEvent BeginLoadData()
        LoadFromDB()
        RaiseEvent EndLoadData()
        RaiseEvent ReportDataChanged(m_DS)
    End Sub 'Rebind
#End Region 'I_Report required methods

#Region "Synchronize SMAP info"
    ''' <summary>
    ''' Renumbers the property rows loaded from a file to the IDs the cache holds now, matching on
    ''' name, type, unit class and unit.
    ''' </summary>
    Protected Sub SynchronizeProps()
        For Each oRow As PropRow In Prop
            ' Every ID is negated first so a reassigned ID cannot equal an old one still on
            ' another row. A row saved with ID 12 becomes -12 and then takes the current ID if a
            ' match is found; otherwise it stays negative.
            oRow.ID = -oRow.ID
        Next oRow
        For Each oCPRow As SMAPPropDef In DBCache.CatProp.Values
            Dim oRow As PropRow = Prop.FindByNameSMAP_TypenUnitClassnUnit(oCPRow.Name, CInt(oCPRow.SmapType), CInt(oCPRow.UnitClass), CInt(oCPRow.Unit))
            If oRow IsNot Nothing Then
                oRow.ID = oCPRow.ID
                oRow.DisplayNameUnit = oCPRow.NameWithUnit
            End If
        Next
        For Each oPRow As PropDef In DBCache.Properties.Values
            ' Non-category properties are matched with the same unit class and Meter unit that
            ' LoadFromDB gives them when it adds them.
            If oPRow.SmapType >= PROP_CLASS.MAX_CATPROP_TYPE Then
                Dim oRow As PropRow = Prop.FindByNameSMAP_TypenUnitClassnUnit(oPRow.Name, CInt(oPRow.SmapType), CInt(GetPropUnitClass(oPRow)), CInt(UNIT.Meter))
                If oRow IsNot Nothing Then
                    oRow.ID = oPRow.ID
                    oRow.DisplayNameUnit = oPRow.AliasName
                End If
            End If
        Next
    End Sub 'SynchronizeProps
#End Region 'Synchronize SMAP info

#Region "Populate"
    ''' <summary>
    ''' Removes rows whose IDs are not among the categories' properties, then adds a row for each
    ''' category and property pair.
    ''' </summary>
    Private Sub LoadFromDB()
        'Update property rows
        Dim llProps As PropertyIDList = DB.DBCat.getAllCatProps(m_DS)
        Dim I As Integer
        ' The loop walks backwards so removing a row does not shift rows it has not visited yet.
        For I = Prop.Count - 1 To 0 Step -1
            If Not llProps.Contains(Prop(I).ID) Then Prop.RemovePropRow(Prop(I))
        Next 'I
        For Each lnCatID As Integer In m_DS
            For Each lnID As Integer In llProps
                Dim loPropDef As PropDef
                Try
                    ' A lookup or cast failure for one ID is swallowed by the outer Try, and the
                    ' loop moves on.
                    loPropDef = CType(DBCache.Properties.Item(lnID), PropDef)
                    If loPropDef.SmapType <> PROP_CLASS.RFU Then
                        ' Category properties take their definition, unit and display name from
                        ' the per-category cache entry.
                        If loPropDef.SmapType < PROP_CLASS.MAX_CATPROP_TYPE Then
                            Dim loCPrope As SMAPPropDef = Nothing
                            loCPrope = CType(DBCache.CatProp(lnCatID, lnID), SMAPPropDef)
                            If loCPrope IsNot Nothing Then
                                Try
                                    ' Exceptions while adding a row are ignored, so one failing
                                    ' property does not stop the rest.
                                    Prop.AddPropRow(loCPrope.ID, loCPrope.Name, CInt(loCPrope.SmapType), CInt(loCPrope.UnitClass), CInt(loCPrope.Unit), loCPrope.NameWithUnit)
                                Catch ex As Exception
                                End Try
                            End If
                        Else
                            Try
                                ' Other properties use the unit class from GetPropUnitClass, the
                                ' Meter unit and their alias as the display name.
                                Prop.AddPropRow(loPropDef.ID, loPropDef.Name, CInt(loPropDef.SmapType), CInt(GetPropUnitClass(loPropDef)), CInt(UNIT.Meter), loPropDef.AliasName)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next lnID 'lnID
        Next lnCatID 'lnCatID
    End Sub 'LoadFromDB
#End Region 'Populate

    ''' <summary>
    ''' Returns the property's own unit class when it is above NONE, and LENGTH otherwise.
    ''' </summary>
    Public Shared Function GetPropUnitClass(ByVal oProp As I_Property) As UNIT_CLASS
        Return CType(IIf(oProp.UnitClass > UNIT_CLASS.NONE, oProp.UnitClass, UNIT_CLASS.LENGTH), UNIT_CLASS)
    End Function

#Region "Query definition file"
    Public Sub LoadFromFile()
        If srcFName Is Nothing Then Exit Sub
        ' The stored name is resolved inside the temporary directory.
        LoadFromFile(FileServer.BuildPath(FileServer.GetTempDirectory(), srcFName))
    End Sub 'LoadFromFile

    <System.ComponentModel.DefaultValue("")> _
    Public Property SourceFileName() As String
        Get
            Return srcFName
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                srcFName = ""
            Else
                srcFName = Value
            End If
        End Set
    End Property 'SourceFileName

    Public Sub LoadFromFile(ByVal filePath As String)
        ' A missing file returns quietly without raising any event.
        If Not FileServer.FileExists(filePath) Then Exit Sub
        RaiseEvent BeginLoadData()
        Try
            ' Clearing first makes the file replace the current definition instead of merging with
            ' it.
            Me.Clear()
            FileServer.ReadXML(Me, filePath, System.Data.XmlReadMode.IgnoreSchema)
            ' Synchronizing before LoadFromDB lets its pruning compare current IDs.
            SynchronizeProps()
            LoadFromDB()
        Finally
            ' These events also fire when reading or synchronizing throws.
            RaiseEvent EndLoadData()
            RaiseEvent ReportDataChanged(m_DS)
        End Try
    End Sub 'LoadFromFile

    Public Sub SaveToFile()
        If srcFName Is Nothing Then Exit Sub
        SaveToFile(FileServer.BuildPath(FileServer.GetTempDirectory(), srcFName))
    End Sub 'SaveToFile

    Public Sub SaveToFile(ByVal filePath As String)
        ' Written without schema, matching the IgnoreSchema mode used when reading.
        FileServer.WriteXML(Me, filePath, System.Data.XmlWriteMode.IgnoreSchema)
    End Sub 'SaveToFile
#End Region 'Query definition file

#Region "Do query"
    ''' <summary>
    ''' Construct a filterterm based on the current query
    ''' </summary>
    Public Function CreateFilterTerm() As FilterTerm
        ' An empty query gives Nothing, and only the first term is used.
        If Term.Count = 0 Then Return Nothing
        Dim loResultFT As FilterTerm
        Dim loFirstTerm As TermRow = Term.Item(0)
        Dim loValFormat As VAL_FORMAT
        ' A clone lets -1 be dropped without changing the data source.
        Dim loCatList As CatListID = CType(m_DS.Clone(), CatListID)
        If loCatList.Contains(-1) Then loCatList.Remove(-1)
        'Create filterterm on the categories to query
        If loFirstTerm.CNF Then
            loResultFT = New CNFFilterTerm(loCatList)
        Else
            loResultFT = New DNFFilterTerm(loCatList)
        End If
        For Each loClause As ClauseRow In loFirstTerm.GetClauseRows
            If loClause.Use Then 'Process only values
                Dim loVal As Object = UnitMan.ValueFromStringAndUnit(loClause.StrVal, CType(loClause.PropRow.nUnitClass, UNIT_CLASS), CType(loClause.PropRow.nUnit, UNIT), loValFormat)
                ' Dates are passed as UTC file times (Long), not as Date values.
                If loVal.GetType() Is GetType(Date) Then loVal = CDate(loVal).ToFileTimeUtc
                loResultFT.Add(New FilterClauseID(loClause.PropRow.ID, CType(loClause.PropRow.SMAP_Type, PROP_CLASS), ComparationClass.FromString(loClause.Comparator), loVal))
            End If
        Next 'loClause
        'If no clause is used then add a clause matching every file name
        If loResultFT.Count = 0 Then loResultFT.Add(New FilterClauseID(Core.GetFilenameID(), PROP_CLASS.STRING, Comparation.like, "*"))
        ' If no clause is marked Use, the result holds one filename like "*" clause.
        Return loResultFT
    End Function 'CreateFilterTerm
#End Region 'Do query

End Class 'QueryReport

End Namespace 'SMAP6.Document
