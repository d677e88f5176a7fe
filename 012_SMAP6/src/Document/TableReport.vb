Imports System.ComponentModel
Imports System.Data
Imports AlleVia.Common

Namespace Document
''' <summary>
''' Schnittstelle zu einer Datenquelle
''' </summary>
''' <remarks>
''' Das Objekt wird in der MVC-Struktur als Model verwendet.
''' 
''' Die Service-Klassen aller Assemblies bieten Tabellen-Ausgaben nach dieser Form an.
''' Dies sind:
''' 
''' Sortierung
''' Ausgewählte/ gewählte Attribute
''' Oberer Unterer Wert, Einheit
''' 
''' Daten bereitstellen gekapselt, Ausgabeargumente herumlaufen lassen
''' 
''' -> Trennung von Interface, Service, VM
''' 
''' </remarks>
''' <history>
''' 10.08.11 neuer Umbau in Smap4-Documents
''' 13.08.12 dynamische Subklasses und Klasse für DataPoints
''' Einheiten, Nachbearbeitung der Einheiten
''' </history>
Public Class TableReport
    Implements Base.I_Report, IDisposable

    ''' <summary>
    ''' Sortier-Spalte (IDProp der Spalte) der zu sortierenden Spalte, 
    ''' bei Wert -1 nicht sortiert
    ''' (Eigenschaft wird nur für das Speichern der Parameter benötigt)
    ''' </summary>
    Private m_SortCol As Integer = -1

    Private m_DisplayUnits As Boolean
    Protected m_RemoveEmptyC As Boolean

    Protected m_Data As DataTable

    Protected m_PropF As Base.PropertyIDList
    Protected m_DocAF As Base.DocAttribList
    ''' <summary>
    ''' Benötigt um Datafilter setzen
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_DS As Base.I_Reportable

    Protected bFilterChanged As Boolean

    Public Event BeginLoadData() Implements Base.I_Report.BeginLoadData
    Public Event EndLoadData() Implements Base.I_Report.EndLoadData
    Public Event ReportDataChanged(ByVal rd As Object) Implements Base.I_Report.ReportDataChanged

#Region "SmapProperty"

    Public Property SortPropID() As Integer
        Get
            Return m_SortCol
        End Get
        Set(ByVal Value As Integer)
            m_SortCol = Value
        End Set
    End Property

    Public Property DisplayUnits() As Boolean
        Get
            Return m_DisplayUnits
        End Get
        Set(ByVal Value As Boolean)
            m_DisplayUnits = Value
        End Set
    End Property
    Public Property RemoveEmptyCols() As Boolean
        Get
            Return m_RemoveEmptyC
        End Get
        Set(ByVal Value As Boolean)
            m_RemoveEmptyC = Value
        End Set
    End Property


    Public Overridable ReadOnly Property Data() As DataTable
        Get
            If m_Data Is Nothing Then m_Data = New DataTable
            Return m_Data
        End Get
    End Property
#End Region

#Region "Filter"

    ''' <summary>
    ''' Shared by both filter lists. The flag is read by the next Rebind.
    ''' </summary>
    Sub onRepFilterChanged()
        ' Zu Beginn ist bFilterChanged = False
        bFilterChanged = True
    End Sub

    Public ReadOnly Property Pfilter() As Base.PropertyIDList Implements Base.I_Report.PFilter
        Get
            If m_PropF Is Nothing Then
                m_PropF = New Base.PropertyIDList
                ' The handler is attached once, when the list is created. A list assigned to
                ' m_PropF directly would not mark the filter as changed.
                AddHandler m_PropF.ListChange, New Base.PropertyIDList.ListChangeEventHandler(AddressOf onRepFilterChanged)
            End If
            Return m_PropF
        End Get
    End Property
    Public ReadOnly Property DAfilter() As Base.DocAttribList Implements Base.I_Report.DAFilter
        Get
            If m_DocAF Is Nothing Then
                m_DocAF = New Base.DocAttribList
                AddHandler m_DocAF.ListChange, New Base.DocAttribList.ListChangeEventHandler(AddressOf onRepFilterChanged)
            End If
            Return m_DocAF
        End Get
    End Property
#End Region
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Try
            ' Each cleanup step has its own Try, so a failure here does not skip removing the
            ' handler. One such failure is m_Data still being Nothing when Data was never read.
            m_Data.Dispose()
        Catch

        End Try

        Try
            If Not m_DS Is Nothing Then RemoveHandler m_DS.DataChange, AddressOf Rebind
            m_DS = Nothing
        Catch ex As Exception

        End Try

        propStorage = Nothing

    End Sub
#Region "Events"
    Public Overridable Property DataSource() As Base.I_Reportable Implements Base.I_Report.DataSource
        Get
            Return m_DS
        End Get
        Set(ByVal Value As Base.I_Reportable)
            'Listener entfernen
            If Not m_DS Is Nothing Then RemoveHandler m_DS.DataChange, AddressOf Rebind

            ' The previous source's handler is already removed, so that source no longer triggers
            ' Rebind. Value must not be Nothing, because Rebind fills through it and the handler
            ' is attached to it.
            m_DS = Value
            Rebind()

            'Listener 
            AddHandler m_DS.DataChange, AddressOf Rebind
        End Set

    End Property


    Public Sub Rebind() Implements Base.I_Report.Rebind
        ' Order: BeginLoadData, fill, EndLoadData, clear the flag, then ReportDataChanged with the
        ' filled table.
        RaiseEvent BeginLoadData()

        ' Reading Data here creates the table, typed in subclasses, before Fill receives the
        ' m_Data field. Without this read, Fill could be handed Nothing.
        With Data
            ' Rebind ist BeginloadData zegestellt, bFilterChanged wird nur beim Filter gesetzt.
            ' Aktuelle Implementierung ohne aktuellen Smap-Bezug aufrufen.
            DataSource.Fill(m_Data, Pfilter, DAfilter, bFilterChanged, DisplayUnits, RemoveEmptyCols, SortPropID)
        End With

        RaiseEvent EndLoadData()

        ' Reset only after Fill returns, so the next Rebind reports a filter change only if a list
        ' changed again. If Fill throws, the flag stays set and EndLoadData is not raised.
        bFilterChanged = False

        NotifyDataChange()

    End Sub

    Public Sub NotifyDataChange()
        RaiseEvent ReportDataChanged(Data)
    End Sub
#End Region

#Region "SmapPropColumns"
    Public ReadOnly Property DataDisplayColumn(ByVal propID As Integer) As DataColumn
        Get
            ' Column names come from DBDocArray per property ID. A missing column yields Nothing,
            ' not an exception.
            Return Data.Columns(DBDocArray.GetDisplayColName(propID))
        End Get
    End Property

    Public ReadOnly Property DataNoUnitColumn(ByVal propID As Integer) As DataColumn
        Get
            Return Data.Columns(DBDocArray.GetNoUnitColName(propID))
        End Get

    End Property

    Public ReadOnly Property DataNum0Column(ByVal propID As Integer) As DataColumn
        Get
            Return Data.Columns(DBDocArray.GetNum0ColName(propID))
        End Get

    End Property


    Public ReadOnly Property DataNum1Column(ByVal propID As Integer) As DataColumn
        Get
            Return Data.Columns(DBDocArray.GetNum1ColName(propID))
        End Get
    End Property

    Public ReadOnly Property DataIsNumColumn(ByVal propID As Integer) As DataColumn
        Get
            Return Data.Columns(DBDocArray.GetIsNumColName(propID))
        End Get
    End Property

#End Region
    Protected WithEvents propStorage As PropertyStorage

    ''' <summary>
    ''' Propertystore, alle Properties werden in den Filter eingefügt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PropertyStorage() As PropertyStorage
        Set(ByVal value As PropertyStorage)
            ' WithEvents moves the PropertyOrderChanged and DataChange handlers to the new storage
            ' on assignment. Value must not be Nothing, because SetPropFilter reads its list.
            propStorage = value

            SetPropFilter()
        End Set
        Get
            Return propStorage
        End Get
    End Property

    ''' <summary>
    ''' Setzt den Propertyfilter neu
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub SetPropFilter()
        With Me
            'Neu setzen, alte Propertyauswahl wird verworfen
            .Pfilter.Clear()
            Pfilter.AddFrom(PropertyStorage.GetPropList)
        End With
    End Sub

    ''' <summary>
    ''' Reagiere auf Änderung der Property-Liste. Setze neuen Propertyfilter
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub propStorage_PropertyOrderChanged(ByVal sender As Object, ByVal e As PropertyStorage.PropertyOrderEventArgs) Handles propStorage.PropertyOrderChanged
        'Zuweisung erfolgt mit der Liste, die im Formular selektiert werden kann. Falls das Repor an eine Property-Suchklasse
        ' (Searchable) gebunden ist, sollten die Änderungen der Suchklasse geprüft, zu den Reports gegeben um unten gesetzt zu werden 
        SetPropFilter()
    End Sub

    ''' <summary>
    ''' Unlike an order change, a data change also refills the table, but only once a source is set.
    ''' </summary>
    Private Sub propStorage_DataChange() Handles propStorage.DataChange
        'Zuweisung erfolgt mit der Liste, die im Formular selektiert werden kann. Falls das Repor an eine Property-Suchklasse
        ' (Searchable) gebunden ist, sollten die Änderungen der Suchklasse geprüft, zu den Reports gegeben um unten gesetzt zu werden 
        SetPropFilter()
        'DataSource neu einlesen
        If Not DataSource Is Nothing Then Rebind()
    End Sub
End Class
End Namespace
