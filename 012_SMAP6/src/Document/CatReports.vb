Imports SMAP6.Base
Imports System.ComponentModel
Imports System.Data
Imports AlleVia.Common

Namespace Document
#Disable Warning IDE1006 ' Naming Styles
''' <summary>
''' Model für Katalogtabelle
''' </summary>
''' <remarks></remarks>
Public Class TableReportCat
    Inherits TableReport

    Public Overrides ReadOnly Property Data() As DataTable
        Get
            If m_Data Is Nothing Then
                ' m_Data must be assigned before SetUpTable, because SetUpTable reads Data again.
                ' In the reverse order the getter would keep creating new tables and recurse.
                m_Data = New dsCatReo.CatDataTable
                SetUpTable()
            End If
            Return CType(m_Data, dsCatReo.CatDataTable)
        End Get
    End Property

    Private Sub SetUpTable()
        'Description-Tabellen
        With CType(Data, dsCatReo.CatDataTable)
            .id_catColumn.Caption = "ID"
            ' The ID and GUID captions are fixed text. The other captions are looked up by key.
            .BranchColumn.Caption = Singleton(Of LRS).Instance("strCategory", "#<strCategory>")
            .SpecColumn.Caption = Singleton(Of LRS).Instance("strSpecification", "#<strSpecification>")
            .aGUIDColumn.Caption = "GUID"
            .normColumn.Caption = Singleton(Of LRS).Instance("strNorm", "#<strNorm>")
            .catalogColumn.Caption = Singleton(Of LRS).Instance("strCatalog", "#<strCatalog>")
        End With

    End Sub

End Class

#Enable Warning IDE1006 ' Naming Styles

''' <summary>
''' Model für Datenpunktführende Auswertung
''' Kann an DatenPunkt-Suchklasse gebunden werden und stellt das Ergebnis als dynamische Tabelle dar.
''' </summary>
''' <remarks></remarks>
Public Class TableReportPropVal
    Inherits TableReport
    Implements I_DynamicReport
    Public Overrides ReadOnly Property Data() As DataTable
        Get
            If m_Data Is Nothing Then
                m_Data = New dsPropRep.PropValDataTable
                SetUpTable()
            End If
            Return CType(m_Data, dsPropRep.PropValDataTable)
        End Get
    End Property

    Private Sub SetUpTable()
        'Description-Tabellen
        With CType(Data, dsPropRep.PropValDataTable)
            .id_propColumn.Caption = "ID"
            .NameColumn.Caption = Singleton(Of LRS).Instance("strName", "#<strName>")
            .StrValColumn.Caption = Singleton(Of LRS).Instance("strValue", "#<strValue>")
            .Smap_typeColumn.Caption = Singleton(Of LRS).Instance("strPropType", "#<strPropType>")
            .LabelColumn.Caption = Singleton(Of LRS).Instance("strDxfLabel", "#<strDxfLabel>")
        End With

    End Sub

    Protected m_DSD As I_ReportableUpdate
    ''' <summary>
    ''' Datenquelle, die angibt, welche Objekte berichtet werden.
    ''' 
    ''' DataSource wird im Smap-Modus automatisch gesetzt, wenn im Model Datensätze gefiltert werden
    ''' </summary>
    ''' <value>Datenquelle mit Möglichkeit zum Zurückschreiben der Daten</value>
    Public Shadows Property Datasource() As I_ReportableUpdate Implements I_DynamicReport.Datasource
        Get
            Return m_DSD
        End Get
        Set(ByVal Value As I_ReportableUpdate)
            'Listener entfernen
            'Datasource wird im Smap-Modus automatisch gesetzt, wenn im Model Datensätze gefiltert werden
            If Not m_DSD Is Nothing Then RemoveHandler m_DSD.DataChange, AddressOf Rebind

            'Neue Zuweisung
            m_DSD = Value
            ' Datasource shadows the base DataSource rather than overriding it, so base code such
            ' as Rebind and Dispose still reads m_DS. This assignment is what makes Rebind fill
            ' from the new source.
            m_DS = m_DSD

            ' Value must not be Nothing, because Rebind fills through it and the handler is
            ' attached to it. The first fill runs directly, and later fills follow DataChange.
            Rebind()

            'Listener 
            AddHandler m_DSD.DataChange, AddressOf Rebind
        End Set
    End Property

    ''' <summary>
    ''' Übertragen der Daten in die Datenquelle
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateSource() Implements I_DynamicReport.UpdateSource
        ' Writes the table, including any edits to its rows, back through the source. Datasource
        ' must be set first.
        m_DSD.Upload(Data)
    End Sub

End Class

''' <summary>
''' Model einer Attributtabelle
''' In der Properties als Zeile in der Tabelle stehen
''' </summary>
''' <remarks></remarks>
Public Class TableReportProps
    Inherits TableReport

    Public Overrides ReadOnly Property Data() As DataTable
        Get
            If m_Data Is Nothing Then
                m_Data = New dsPropRep.PropDataTable
                SetUpTable()
            End If
            Return CType(m_Data, dsPropRep.PropDataTable)
        End Get
    End Property


    Private Sub SetUpTable()
        'Description-Tabellen
        With CType(Data, dsPropRep.PropDataTable)
            .id_propColumn.Caption = "ID"
            .NameColumn.Caption = Singleton(Of LRS).Instance("strName", "#<strName>")
            .Smap_typeColumn.Caption = Singleton(Of LRS).Instance("strPropType", "#<strPropType>")
            ' The header text for this column is left blank.
            .SelectedColumn.Caption = ""
        End With

    End Sub
End Class
End Namespace
