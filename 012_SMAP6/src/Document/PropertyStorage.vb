' Keeps the list of document properties for result or view display as a dataset table, merges it
' with the properties cached from the database, and saves it as XML in the temp directory. Load
' reads that file, falls back to rebuilding rows from the database cache and quick-search
' settings, and then always reconciles with the database by GUID. UseSetting picks which settings
' apply and whether they override the user's visibility choices. A view sorted by Order drives
' GetPropList and ChangeOrder, and committing changes raises DataChange so a bound report can
' rebind. TableReportSmapPropEdit is a report whose lazily built property-value table gets
' captions and rebinds whenever its data source signals a change.
Imports AlleVia.Common
Imports SMAP6.Base
Imports SMAP6.Base.DB
Imports SMAP6.Base.FileServer

Namespace Document
    Public Class PropertyStorage
        Inherits PropertyStorageSet
        Implements I_Reportable

        ''' <summary>
        ''' Carries the ID of the moved property to PropertyOrderChanged handlers.
        ''' </summary>
        Public Class PropertyOrderEventArgs : Inherits EventArgs
            Protected propID As Integer

            Public Sub New(ByVal propID As Integer)
                MyBase.New()
                Me.propID = propID
            End Sub

            Public ReadOnly Property ID() As Integer
                Get
                    Return propID
                End Get
            End Property
        End Class

        Public Enum UseSettingEnum
            None
            Rows
            Columns
        End Enum

        Public Const SOURCE_RESULT As String = "Result.str"
        Public Const SOURCE_PROPERTIES As String = "Properties.str"

        Public Event PropertyOrderChanged(ByVal sender As Object, ByVal e As PropertyOrderEventArgs)
        Protected orderView As DataView

        ''' <summary>
        ''' srcPath is always the temp directory plus srcName; only the SourceFileName setter
        ''' changes both, and Store and Load use srcPath.
        ''' </summary>
        Protected srcName As String = SOURCE_RESULT, srcPath As String = BuildPath(GetTempDirectory(), SOURCE_RESULT)

        ''' <summary>
        ''' qsc lists the quick-search entries that mark higher-type properties visible, and useQSC
        ''' says whether they override the user. These start values match the Columns case of
        ''' UseSetting, so the default mSetting needs no setter call.
        ''' </summary>
        Protected qsc As QSearchCollection = Settings.QuickSearchInfo.Result
        Protected useQSC As Boolean = Not Settings.AllowUserChangeDisplayResult
        Protected mSetting As UseSettingEnum = UseSettingEnum.Columns        'settings

        Private Shared propComparer As New PropByTypeNameComparer()

        ''' <summary>
        ''' DefaultView shows only types 300 and above, sorted by type and then display name, while
        ''' orderView sees every row sorted by Order for ordering work.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            If prop IsNot Nothing Then
                prop.DefaultView.Sort = String.Format( _
                "{0},{1}", _
                prop.SMAPTypeColumn.ColumnName, _
                prop.DisplayNameColumn.ColumnName _
                )

                prop.DefaultView.RowFilter = String.Format( _
                "{0}>={1}", _
                prop.SMAPTypeColumn.ColumnName, _
                300 _
                )

                orderView = New DataView(prop)
                orderView.Sort = prop.OrderColumn.ColumnName
            End If

            ' Keeps the table current as properties are added to DBProp after construction.
            AddHandler DBProp.PropertyAdded, AddressOf DBProp_PropertyAdded
        End Sub

        ''' <summary>
        ''' Returns visible property IDs in Order sequence, because it walks orderView rather than
        ''' the filtered DefaultView.
        ''' </summary>
        Public Function GetPropList() As Base.PropertyIDList
            Dim list As New PropertyIDList
            Dim oRow As PropRow
            For Each dr As DataRowView In orderView
                oRow = dr.Row
                If oRow.Visible Then
                    list.Add(oRow.id_prop)
                End If
            Next
            Return list
        End Function

        ''' <summary>
        ''' Moves one property to another's position and shifts the rows between them by one step
        ''' toward the vacated slot.
        ''' </summary>
        Public Sub ChangeOrder(ByVal whatPropID As Integer, ByVal wherePropID As Integer)
            Dim what As PropRow = Nothing, where As PropRow = Nothing
            For Each r As PropRow In prop
                If r.id_prop = whatPropID Then
                    what = r
                End If
                If r.id_prop = wherePropID Then
                    where = r
                End If
            Next
            ' Both IDs must exist; otherwise nothing changes and no event is raised.
            If what Is Nothing Or where Is Nothing Then Exit Sub

            Dim whatOrder As Integer = what.Order
            Dim whereOrder As Integer = where.Order
            ' v is the sign of the move: positive when moving down the order, negative when moving
            ' up, zero when both orders are equal.
            Dim v As Integer = whereOrder.CompareTo(whatOrder)
            For Each r As PropRow In prop
                ' Example: what at 2, where at 5 gives v = 1, so orders 3, 4 and 5 drop to 2, 3
                ' and 4 and what takes 5; moving from 5 to 2 gives v = -1 and raises 2, 3 and 4 by
                ' one. The moved row itself never matches, because its comparison is zero.
                If r.Order.CompareTo(whatOrder) = v And Not r.Order.CompareTo(whereOrder) = v Then
                    r.Order -= v
                End If
            Next
            what.Order = whereOrder
            ' Raised even when v is zero and no order changed.
            RaiseEvent PropertyOrderChanged(Me, New PropertyOrderEventArgs(whatPropID))
        End Sub

        ''' <summary>
        ''' Write errors are never thrown; they are appended as "'path': message" when a list is
        ''' passed and otherwise dropped.
        ''' </summary>
        Public Sub Store(Optional ByVal ErrFileList As System.Collections.Specialized.StringCollection = Nothing)
            Try
                FileServer.WriteXML(Me, Me.srcPath, System.Data.XmlWriteMode.IgnoreSchema)
            Catch ex As Exception
                If ErrFileList IsNot Nothing Then
                    ErrFileList.Add(String.Format("'{0}': {1}", Me.srcPath, ex.Message))
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Starts empty so rows from an earlier load never mix with the file's rows.
        ''' </summary>
        Public Shadows Sub Load(Optional ByVal ErrFileList As System.Collections.Specialized.StringCollection = Nothing)
            Clear()

            Try
                FileServer.ReadXML(Me, Me.srcPath, System.Data.XmlReadMode.IgnoreSchema)
            Catch ex As Exception
                ' Only an existing but unreadable file counts as an error; its partial rows are
                ' cleared. A missing file falls through silently to the rebuild.
                If FileExists(Me.srcPath) Then
                    Clear()
                    If ErrFileList IsNot Nothing Then
                        ErrFileList.Add(String.Format("'{0}': {1}", Me.srcPath, ex.Message))
                    End If
                End If

                ' After any read failure the table is rebuilt from the database cache, then the
                ' settings entries are added as visible rows.
                LoadFromDB()
                LoadSettings()
            End Try

            ' Runs after both the file and the rebuild path, so IDs, names and visibility always
            ' follow the current database and settings.
            SynchronizeDB(True)

        End Sub

        Protected Sub LoadSettings()
            If qsc IsNot Nothing Then
                Dim qs As QSearchProp, p As PropDef
                For Each qs In qsc
                    p = DBCache.Properties(qs.ID)
                    AddPropRow(p, True)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Applied only when settings are enforced, so a user's own visibility choices survive
        ''' otherwise.
        ''' </summary>
        Protected Sub SynchronizeSettings()
            If qsc IsNot Nothing AndAlso useQSC Then
                Dim qs As QSearchProp, pp As PropRow
                For Each pp In prop
                    qs = qsc.GetByID(pp.id_prop)
                    ' Types below 300 are always visible; higher types are visible only when the
                    ' settings list their ID.
                    pp.Visible = (pp.SMAPType < 300) Or qs IsNot Nothing
                Next
                LoadSettings()
            End If
        End Sub

        Protected Sub LoadFromDB()
            For Each p As PropDef In DBCache.Properties.Values
                ' Only types below STANDARD (300) are taken by default. Higher types come from settings or
                ' from SynchronizeDB, which adds them hidden.
                If p.SmapType < Streams.PROP_CLASS.STANDARD Then
                    AddPropRow(p)
                End If
            Next
        End Sub

        Public Overloads Sub SynchronizeDB()
            SynchronizeDB(False)
        End Sub

        ''' <summary>
        ''' Negating every ID marks each row as unmatched; a row gets a positive ID back only when
        ''' its GUID is found among the cached properties.
        ''' </summary>
        Protected Overloads Sub SynchronizeDB(ByVal withSettings As Boolean)
            For Each p As PropRow In prop
                p.id_prop = -p.id_prop
            Next

            'Render DBProp
            Dim l As New ArrayList(DBCache.Properties.Values)
            Try
                ' A failed sort is ignored and the list is processed in its original order.
                l.Sort(propComparer)
            Catch ex As Exception
            End Try
            For Each p As PropDef In l
                ' Rows are matched by GUID, so a property keeps its row, order and visibility even
                ' if its database ID changed.
                Dim row As PropRow = prop.FindByGUID(p.GUIDProp)
                If row Is Nothing Then
                    AddPropRow(p)
                Else
                    row.id_prop = p.ID
                    row.DisplayName = p.AliasName
                End If
            Next

            'Render Own
            For i As Integer = prop.Count - 1 To 0 Step -1
                Dim p As PropRow = prop(i)
                ' Rows still at zero or below had no database match and are dropped; the loop runs
                ' backward so removals do not shift rows still to be checked.
                If p.id_prop <= 0 Then
                    prop.RemovePropRow(p)
                End If
            Next

            If withSettings Then
                SynchronizeSettings()
            End If

            ' Commits the rows and raises DataChange through the AcceptChanges overload below.
            AcceptChanges()
        End Sub

        ''' <summary>
        ''' Default visibility: only types below STANDARD are shown.
        ''' </summary>
        Protected Overloads Sub AddPropRow(ByVal p As PropDef)
            If p IsNot Nothing Then
                AddPropRow(p, p.SmapType < Streams.PROP_CLASS.STANDARD)
            End If
        End Sub

        ''' <summary>
        ''' Any exception while adding a row is swallowed, so that property is simply skipped.
        ''' </summary>
        Protected Overloads Sub AddPropRow(ByVal p As PropDef, ByVal visible As Boolean)
            Try
                If p IsNot Nothing Then
                    prop.AddPropRow( _
                        p.ID, _
                        p.SmapType, _
                        p.GUIDProp, _
                        visible, _
                        p.AliasName _
                    )
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Nothing is stored as an empty name, and the path is rebuilt at once, so it must be set
        ''' before Store or Load.
        ''' </summary>
        <ComponentModel.DefaultValue(SOURCE_RESULT)> _
        Public Overloads Property SourceFileName() As String
            Get
                Return srcName
            End Get
            Set(ByVal Value As String)
                If Value Is Nothing Then Value = ""
                srcName = Value
                srcPath = BuildPath(GetTempDirectory, srcName)
            End Set
        End Property

        <ComponentModel.DefaultValue(UseSettingEnum.Columns)> _
        Public Overloads Property UseSetting() As UseSettingEnum
            Get
                Return mSetting
            End Get
            Set(ByVal Value As UseSettingEnum)
                ' Only switches the source of settings; rows are not resynchronized until the next
                ' Load.
                If mSetting <> Value Then
                    mSetting = Value
                    Select Case Value
                        Case UseSettingEnum.Rows
                            qsc = Settings.QuickSearchInfo.View
                            useQSC = Not Settings.AllowUserChangeProperties
                        Case UseSettingEnum.Columns
                            qsc = Settings.QuickSearchInfo.Result
                            useQSC = Not Settings.AllowUserChangeDisplayResult
                        Case Else
                            qsc = Nothing
                            useQSC = False
                    End Select
                End If
            End Set
        End Property

        ''' <summary>
        ''' True when the settings do not override what the user picks to view.
        ''' </summary>
        <ComponentModel.Browsable(False)> _
        Public Overloads ReadOnly Property AllowChangePropsToView() As Boolean
            Get
                Return Not useQSC
            End Get
        End Property

        ''' <summary>
        ''' Commits right away so bound reports rebind on each added property.
        ''' </summary>
        Private Sub DBProp_PropertyAdded(ByVal iprop As Base.I_Property)
            AddPropRow(CType(iprop, PropDef))
            AcceptChanges()
        End Sub


        Public Event DataChange As I_Reportable.DataChangeEventHandler Implements I_Reportable.DataChange

        ''' <summary>
        ''' Ignores every filter and sort argument and hands back the live property table itself.
        ''' </summary>
        Public Sub Fill(ByRef T As System.Data.DataTable, ByVal Pfilter As Base.PropertyIDList, ByVal Dfilter As Base.DocAttribList, ByVal FilterChanged As Boolean, ByVal units As Boolean, ByVal RemoveC As Boolean, ByVal SortCOl As Integer) Implements I_Reportable.Fill
            T = prop
        End Sub

        ''' <summary>
        ''' Every commit made through this overload tells reports to rebind.
        ''' </summary>
        Public Overloads Sub AcceptChanges()
            MyBase.AcceptChanges()
            RaiseEvent DataChange()
        End Sub

        Public Event EditRequest()
        Public Sub OnEditRequest()
            RaiseEvent EditRequest()
        End Sub
    End Class

    Public Class TableReportSmapPropEdit
        Inherits TableReport
        Implements I_DynamicReport

        Protected m_DSD As Base.I_ReportableUpdate

        Public Overrides ReadOnly Property Data() As DataTable
            Get
                ' m_Data is set before SetUpTable runs, because SetUpTable reads Data again; the
                ' second read finds the table already built and does not recurse.
                If m_Data Is Nothing Then
                    m_Data = New dsPropEditRep.PropValDataTable()
                    SetUpTable()
                End If

                Return CType(m_Data, dsPropEditRep.PropValDataTable)
            End Get
        End Property

        Private Sub SetUpTable()
            With CType(Data, dsPropEditRep.PropValDataTable)

                .id_propColumn.Caption = "ID"
                .bConstColumn.Caption = Singleton(Of LRS).Instance("strConst", "#<strConst>")
                .NameColumn.Caption = Singleton(Of LRS).Instance("strName", "#<strName>")
                .StrValColumn.Caption = Singleton(Of LRS).Instance("strValue", "#<strValue>")
                .Smap_TypeColumn.Caption = Singleton(Of LRS).Instance("strPropType", "#<strPropType>")
                .UnitClassColumn.Caption = Singleton(Of LRS).Instance("strUnitClass", "#<strUnitClass>")
                .UnitColumn.Caption = Singleton(Of LRS).Instance("strUnit", "#<strUnit>")
            End With
        End Sub

        ''' <summary>
        ''' The old source is unhooked first so it can no longer trigger Rebind. Both m_DSD and the
        ''' base m_DS then point at the new source, which is bound once before its DataChange is
        ''' hooked. Nothing is allowed and leaves the report unhooked.
        ''' </summary>
        Public Shadows Property Datasource() As SMAP6.Base.I_ReportableUpdate Implements SMAP6.Base.I_DynamicReport.Datasource
            Get
                Return m_DSD
            End Get
            Set(ByVal Value As SMAP6.Base.I_ReportableUpdate)
                If m_DSD IsNot Nothing Then
                    RemoveHandler m_DSD.DataChange, AddressOf Rebind
                End If
                m_DSD = Value
                m_DS = m_DSD

                Me.Rebind()
                If m_DSD IsNot Nothing Then
                    AddHandler m_DSD.DataChange, AddressOf Rebind
                End If
            End Set
        End Property

        ''' <summary>
        ''' Pushes the edited table back to the source; Datasource must be set first.
        ''' </summary>
        Public Sub UpdateSource() Implements SMAP6.Base.I_DynamicReport.UpdateSource
            Me.m_DSD.Upload(Me.Data)
        End Sub
    End Class
End Namespace
