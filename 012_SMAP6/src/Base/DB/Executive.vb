Imports System.Data.SqlClient

Namespace Base.DB.Executive
    ''' <summary>Kinds of database; Settings.DBType keeps the number ("3": SQL Server).</summary>
    Public Enum DBType
        Access = 1
        MsSQL = 2
        SqlServer = 3
        Oracle = 4
    End Enum

    Public NotInheritable Class MSSQL
        Private Sub New()
        End Sub

        ''' <summary>Points the database layer at the server and database of the settings.</summary>
        Public Shared Sub Init()
            Administrative.DBInfo.SetNewDBInfo(Settings.DBServer, Settings.DBName, DBType.SqlServer, Settings.DBServerUser, Settings.DBServerPwd)
            Administrative.UseNewDBInfo()
        End Sub
    End Class

    Public NotInheritable Class Access
        Private Sub New()
        End Sub

        ''' <summary>Data source of the local database instance (delivery and install databases).</summary>
        Public Shared Function GetLocalDbConnVersion() As String
            Return Administrative.GetNormalizedLocalInstanceString(LocalDbSupport.LOCALDB_INSTANCE)
        End Function
    End Class

    ''' <summary>The local (LocalDB) instance: here the server that the settings name stands for it.</summary>
    Public NotInheritable Class LocalDbSupport
        Public Const LOCALDB_INSTANCE As String = "(localdb)\MSSQLLocalDB"

        Private Sub New()
        End Sub

        ''' <summary>Makes sure the local instance answers.</summary>
        Public Shared Sub CreateNamedInstanceST()
            Using conn As New SqlConnection("Data Source=" & Access.GetLocalDbConnVersion() & ";Initial Catalog=master;" & Administrative.LoginString(Settings.DBServerUser, Settings.DBServerPwd))
                TryConnWithSqlLocalDB(conn, True)
            End Using
        End Sub

        ''' <summary>Name a database file is attached under: its full path.</summary>
        Public Shared Function GetNormalizedNameFromPath(ByVal path As String) As String
            Return IO.Path.GetFullPath(path)
        End Function

        ''' <summary>Opens the connection; with bThrow a failure raises DBCannotConnectException, else it is left closed.</summary>
        Public Shared Function TryConnWithSqlLocalDB(ByVal conn As SqlConnection, ByVal bThrow As Boolean) As Boolean
            Try
                conn.Open()
                Return True
            Catch ex As Exception
                If bThrow Then Throw New DBCannotConnectException(ex.Message, ex)
                Return False
            End Try
        End Function
    End Class
End Namespace
