Imports AlleVia.Common

Namespace Base
    ''' <summary>
    ''' The aliases of category versions (category path, version, alias), kept in CatVerAlias.xml
    ''' in the standard parts folder. Changes wait for AcceptChanges.
    ''' </summary>
    Public NotInheritable Class CatVerAlias
        Private Const ALIAS_FILE As String = "CatVerAlias.xml"
        Private Shared m_Aliases As DataTable
        Private Shared m_LoadedFrom As String

        Private Sub New()
        End Sub

        ''' <summary>The aliases of the current standard parts folder.</summary>
        Private Shared ReadOnly Property Aliases As DataTable
            Get
                Dim file As String = FileServer.BuildPath(Settings.StandardFolder, ALIAS_FILE)
                If m_Aliases Is Nothing OrElse m_LoadedFrom <> file Then
                    Dim ds As New DataSet("CatVerAlias")
                    Dim t As DataTable = ds.Tables.Add("Alias")
                    t.Columns.Add("CatPath", GetType(String))
                    t.Columns.Add("Version", GetType(Integer))
                    t.Columns.Add("Alias", GetType(String))
                    t.PrimaryKey = {t.Columns("CatPath"), t.Columns("Version")}
                    If FileServer.FileExists(file) Then FileServer.ReadXML(ds, file, XmlReadMode.IgnoreSchema)
                    ds.AcceptChanges()
                    m_Aliases = t
                    m_LoadedFrom = file
                End If
                Return m_Aliases
            End Get
        End Property

        ''' <summary>Writes the changed aliases into the standard parts folder.</summary>
        Public Shared Sub AcceptChanges()
            If Aliases.DataSet.HasChanges Then
                FileServer.WriteXML(Aliases.DataSet, m_LoadedFrom, XmlWriteMode.IgnoreSchema)
            End If
            Aliases.DataSet.AcceptChanges()
        End Sub

        Public Shared Sub RejectChanges()
            Aliases.DataSet.RejectChanges()
        End Sub
    End Class
End Namespace
