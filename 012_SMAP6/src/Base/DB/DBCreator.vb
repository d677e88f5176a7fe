Imports System.Data.SqlClient
Imports SMAP6.Base.DB

Namespace Base
    ''' <summary>Finds, creates and migrates parts databases (named DB prefix + name) on a server.</summary>
    Public Class DBCreator
        ''' <summary>
        ''' Opens a connection to the server's master database for server-wide work: the login
        ''' check, the existence query and CREATE DATABASE. The caller owns the returned connection
        ''' and must dispose it.
        ''' </summary>
        Private Shared Function MasterConnection(ByVal server As String, ByVal user As String, ByVal pwd As String) As SqlConnection
            Return Administrative.Open(Administrative.ConnectionString(server, "master", user, pwd))
        End Function

        ''' <summary>
        ''' Bracket-quotes a name for T-SQL and doubles any closing bracket inside it, so "a]b"
        ''' becomes "[a]]b]". CREATE DATABASE cannot take the name as a parameter, so the name has
        ''' to be quoted this way.
        ''' </summary>
        Private Shared Function Quote(ByVal name As String) As String
            Return "[" & name.Replace("]", "]]") & "]"
        End Function

        ''' <summary>The server answers the login.</summary>
        Public Shared Function IsServerOn(ByVal server As String, ByVal user As String, ByVal pwd As String) As Boolean
            ' Success means a master connection opened and was closed again at once. Only
            ' DBCannotConnectException becomes False; any other exception reaches the caller.
            Try
                MasterConnection(server, user, pwd).Dispose()
                Return True
            Catch ex As DBCannotConnectException
                Return False
            End Try
        End Function

        ''' <summary>The server holds the database prefix + name.</summary>
        Public Shared Function IsDBExist(ByVal server As String, ByVal prefix As String, ByVal name As String, ByVal user As String, ByVal pwd As String) As Boolean
            ' The full name is prefix & name, passed as a parameter and looked up in master's
            ' sys.databases. For example, prefix "X" and name "Parts" look up "XParts".
            Using conn As SqlConnection = MasterConnection(server, user, pwd)
                Return CInt(Administrative.Scalar(conn, "SELECT COUNT(*) FROM sys.databases WHERE name = @n", "@n", prefix & name)) > 0
            End Using
        End Function

        ''' <summary>
        ''' Creates the parts database (DB prefix + name) with its tables and standard properties
        ''' unless it exists; an existing one is reused, with bOverwrite emptied first. The database
        ''' layer then works on it.
        ''' </summary>
        Public Shared Sub ConnectDB(ByVal server As String, ByVal name As String, ByVal user As String, ByVal pwd As String, ByVal stdProps As IDictionary, ByVal platform As Settings.eTargetPlatform, ByVal bOverwrite As Boolean)
            Dim dbName As String = Administrative.DB_PREFIX & name
            ' Whether the database is new is recorded before it is created. The last step uses
            ' this flag to decide whether OnNewDatabase runs.
            Dim created As Boolean = Not IsDBExist(server, Administrative.DB_PREFIX, name, user, pwd)
            If created Then
                Using conn As SqlConnection = MasterConnection(server, user, pwd)
                    Administrative.Execute(conn, "CREATE DATABASE " & Quote(dbName))
                End Using
            End If
            ' This connection goes to the parts database itself. CreateTables runs on every call,
            ' so an existing database that lacks some schema tables gets them added, and
            ' bOverwrite empties the tables that are already there.
            Using conn As SqlConnection = Administrative.Open(Administrative.ConnectionString(server, dbName, user, pwd))
                CreateTables(conn, bOverwrite)
                ' A configuration row holding the schema version and the current language is
                ' written only when DBconfig has no row. Repeated calls therefore never add a
                ' second row.
                If CInt(Administrative.Scalar(conn, "SELECT COUNT(*) FROM DBconfig")) = 0 Then
                    Administrative.Execute(conn, "INSERT INTO DBconfig (version, deflang) VALUES (@v, @l)", "@v", Schema.DB_VERSION, "@l", CInt(Core.DbLanguage))
                End If
                ' When stdProps is Nothing, as MigrateDB passes it, no properties are seeded.
                ' Properties with ID <= 0 are skipped. A property whose id_prop is already stored
                ' keeps its row unchanged, so calling again adds no duplicates.
                If stdProps IsNot Nothing Then
                    For Each p As I_Property In stdProps.Values
                        If p.ID > 0 AndAlso CInt(Administrative.Scalar(conn, "SELECT COUNT(*) FROM Properties WHERE id_prop = @id", "@id", p.ID)) = 0 Then
                            DBProp.InsertProperty(conn, p.ID, p)
                        End If
                    Next
                End If
            End Using
            ' The unprefixed name is registered with the database layer, and the switch happens
            ' only after the setup connection has closed.
            Administrative.DBInfo.SetNewDBInfo(server, name, Executive.DBType.SqlServer, user, pwd)
            Administrative.UseNewDBInfo()
            ' OnNewDatabase runs only for a database that was just created or emptied. Reusing a
            ' database without overwrite skips it.
            If created Or bOverwrite Then Administrative.OnNewDatabase()
        End Sub

        ''' <summary>Creates the tables the database lacks; with bEmpty the present ones are emptied.</summary>
        Private Shared Sub CreateTables(ByVal conn As SqlConnection, ByVal bEmpty As Boolean)
            ' Names in INFORMATION_SCHEMA are matched to the schema's table names without regard
            ' to case.
            Dim present As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each r As DataRow In Administrative.Fill(conn, "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES").Rows
                present.Add(CStr(r(0)))
            Next
            ' Each entry of Schema.Tables is a definition text that follows "CREATE TABLE dbo.",
            ' and Schema.TableName takes the table name from it. Tables are created in the order
            ' of that list.
            For Each def As String In Schema.Tables
                If Not present.Contains(Schema.TableName(def)) Then
                    Administrative.Execute(conn, "CREATE TABLE dbo." & def)
                ElseIf bEmpty Then
                    ' DELETE removes the rows but keeps the table as it is, so emptying an older
                    ' table does not change its columns.
                    Administrative.Execute(conn, "DELETE FROM dbo." & Schema.TableName(def))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Creates the database prefix DB_PREFIX + dstName and copies into it the rows of every table
        ''' that the old database srcPrefix + srcName has, column by column as far as names agree.
        ''' </summary>
        Public Shared Function MigrateDB(ByVal server As String, ByVal user As String, ByVal pwd As String, ByVal srcName As String, ByVal dstName As String, ByVal srcPrefix As String, ByRef errMsg As String) As Boolean
            Try
                ' The destination is created, or reused and emptied, with no standard properties.
                ' This call also switches the database layer to the destination and raises
                ' OnNewDatabase.
                ConnectDB(server, dstName, user, pwd, Nothing, Settings.TargetPlatform, True)
                ' Both connections stay open together. The source is named with srcPrefix, the
                ' destination with DB_PREFIX.
                Using src As SqlConnection = Administrative.Open(Administrative.ConnectionString(server, srcPrefix & srcName, user, pwd)),
                      dst As SqlConnection = Administrative.Open(Administrative.ConnectionString(server, Administrative.DB_PREFIX & dstName, user, pwd))
                    Dim srcTables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    For Each r As DataRow In Administrative.Fill(src, "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES").Rows
                        srcTables.Add(CStr(r(0)))
                    Next
                    ' Only tables that the current schema defines and that the source also has are
                    ' copied. Source tables unknown to Schema are ignored.
                    For Each def As String In Schema.Tables
                        Dim table As String = Schema.TableName(def)
                        If Not srcTables.Contains(table) Then Continue For
                        ' The whole source table is read into memory before it is written.
                        Dim rows As DataTable = Administrative.Fill(src, "SELECT * FROM " & table)
                        ' "WHERE 1 = 0" returns no rows but gives the destination's columns, which
                        ' the mapping below needs.
                        Dim target As DataTable = Administrative.Fill(dst, "SELECT * FROM " & table & " WHERE 1 = 0")
                        ' KeepIdentity keeps the source's identity values, so ids that one table
                        ' stores for another still match after the copy.
                        Using bulk As New SqlBulkCopy(dst, SqlBulkCopyOptions.KeepIdentity, Nothing)
                            bulk.DestinationTableName = table
                            ' Columns are mapped by name, using the destination's spelling,
                            ' because DataColumnCollection.Contains ignores case. So a source
                            ' "PartName" maps to a destination "partname". Source columns the
                            ' destination lacks are dropped.
                            For Each c As DataColumn In rows.Columns
                                If target.Columns.Contains(c.ColumnName) Then bulk.ColumnMappings.Add(c.ColumnName, target.Columns(c.ColumnName).ColumnName)
                            Next
                            bulk.WriteToServer(rows)
                        End Using
                    Next
                End Using
                Return True
            Catch ex As Exception
                errMsg = ex.Message
                Return False
            End Try
        End Function
    End Class
End Namespace
