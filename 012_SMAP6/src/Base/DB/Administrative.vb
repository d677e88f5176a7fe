Imports System.Data.SqlClient

Namespace Base.DB
    ''' <summary>
    ''' The connection to the parts database: server, database, login (from Settings unless
    ''' DBInfo.SetNewDBInfo gave others) and the shared helpers that run SQL on it.
    ''' </summary>
    Public NotInheritable Class Administrative
        ''' <summary>The parts database is named this prefix and Settings.DBName.</summary>
        Public Const DB_PREFIX As String = "xse220_"

        Public Shared Event NewDBInfo()
        Public Shared Event NewDatabase()

        Private Sub New()
        End Sub

        ''' <summary>The database in use; values left Nothing are taken from Settings.</summary>
        Public NotInheritable Class DBInfo
            Private Shared m_Server, m_Name, m_User, m_Pwd As String
            Private Shared m_HasUGS As Boolean?
            Public Shared Type As Executive.DBType = Executive.DBType.SqlServer

            Private Sub New()
            End Sub

            Public Shared Sub SetNewDBInfo(ByVal server As String, ByVal name As String, ByVal dbType As Executive.DBType, ByVal user As String, ByVal pwd As String)
                m_Server = server
                m_Name = name
                Type = dbType
                m_User = user
                m_Pwd = pwd
                m_HasUGS = Nothing
            End Sub

            Public Shared ReadOnly Property Server As String
                Get
                    Return If(m_Server, Settings.DBServer)
                End Get
            End Property

            Public Shared ReadOnly Property Name As String
                Get
                    Return If(m_Name, Settings.DBName)
                End Get
            End Property

            Public Shared ReadOnly Property User As String
                Get
                    Return If(m_User, Settings.DBServerUser)
                End Get
            End Property

            Public Shared ReadOnly Property Pwd As String
                Get
                    Return If(m_Pwd, Settings.DBServerPwd)
                End Get
            End Property

            ''' <summary>The database holds the piping and profile tables (bc, fw, cs_*).</summary>
            Public Shared ReadOnly Property HasUGSdb As Boolean
                Get
                    If Not m_HasUGS.HasValue Then
                        Using conn As SqlConnection = Get_Connection()
                            m_HasUGS = CInt(Scalar(conn, "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @t", "@t", "bc")) > 0
                        End Using
                    End If
                    Return m_HasUGS.Value
                End Get
            End Property
        End Class

        ''' <summary>Starts using the database DBInfo names: its first connection is opened here.</summary>
        Public Shared Sub UseNewDBInfo()
            Get_Connection().Dispose()
            RaiseEvent NewDBInfo()
        End Sub

        Friend Shared Sub OnNewDatabase()
            RaiseEvent NewDatabase()
        End Sub

        Friend Shared Function LoginString(ByVal user As String, ByVal pwd As String) As String
            If String.IsNullOrEmpty(user) Then Return "Integrated Security=True"
            Return "User ID=" & user & ";Password=" & pwd
        End Function

        Friend Shared Function ConnectionString(ByVal server As String, ByVal database As String, ByVal user As String, ByVal pwd As String) As String
            Return "Data Source=" & GetNormalizedLocalInstanceString(server) & ";Initial Catalog=" & database & ";" & LoginString(user, pwd)
        End Function

        ''' <summary>An open connection to the parts database; DBCannotConnectException when it can't be had.</summary>
        Public Shared Function Get_Connection() As SqlConnection
            Return Open(ConnectionString(DBInfo.Server, DB_PREFIX & DBInfo.Name, DBInfo.User, DBInfo.Pwd))
        End Function

        Friend Shared Function Open(ByVal connString As String) As SqlConnection
            Dim conn As New SqlConnection(connString)
            Try
                conn.Open()
            Catch ex As Exception
                conn.Dispose()
                Throw New DBCannotConnectException(ex.Message, ex)
            End Try
            Return conn
        End Function

        ''' <summary>A local server is reached with Windows authentication: a LocalDB or local name and no login.</summary>
        Public Shared Function IsLocalServer(ByVal server As String, ByVal user As String, ByVal pwd As String) As Boolean
            Return String.IsNullOrEmpty(user) AndAlso IsLocalName(server)
        End Function

        Private Shared Function IsLocalName(ByVal server As String) As Boolean
            If String.IsNullOrEmpty(server) Then Return True
            Dim s As String = server.Trim.ToLowerInvariant
            Return s.StartsWith("(localdb)") OrElse s = "." OrElse s.StartsWith(".\") OrElse s.StartsWith("(local)")
        End Function

        ''' <summary>
        ''' LocalDB and local instance names resolve to the server that the settings name, or, when
        ''' that is a local name too, to the machine setting LocalDBServer; any other name stays.
        ''' </summary>
        Public Shared Function GetNormalizedLocalInstanceString(ByVal server As String) As String
            If Not IsLocalName(server) Then Return server
            If Not IsLocalName(Settings.DBServer) Then Return Settings.DBServer
            Return CStr(RegServer.GetMachineTopSetting("LocalDBServer", server))
        End Function

        ''' <summary>The local instance offered when no server is set yet.</summary>
        Public Shared Function GetPrefferedLocalSqlInstance() As String
            Return Executive.LocalDbSupport.LOCALDB_INSTANCE
        End Function

        ''' <summary>Runs a query; False when it fails.</summary>
        Public Shared Function RunSQLQuery(ByVal sql As String, ByRef dt As DataTable) As Boolean
            Try
                Using conn As SqlConnection = Get_Connection()
                    dt = Fill(conn, sql)
                End Using
                Return True
            Catch ex As Exception
                SharedLogBase.Log(ex)
                dt = Nothing
                Return False
            End Try
        End Function

        ''' <summary>Drops a work table that ProcessFilter or Loadpager made.</summary>
        Public Shared Sub DropTempTable(ByVal name As String)
            If String.IsNullOrEmpty(name) Then Return
            Using conn As SqlConnection = Get_Connection()
                Execute(conn, "DROP TABLE " & name)
            End Using
        End Sub

        ''' <summary>Priority names in every language.</summary>
        Public Shared Function ReadPriority() As dsPrior
            Dim ds As New dsPrior
            Using conn As SqlConnection = Get_Connection()
                For Each r As DataRow In Fill(conn, "SELECT id, id_lang, priority FROM Priority").Rows
                    ds.Priority.AddPriorityRow(CInt(r(0)), CInt(r(1)), CStr(r(2)))
                Next
            End Using
            Return ds
        End Function

#Region "helpers"
        ''' <summary>A command with parameters given as name, value pairs.</summary>
        Friend Shared Function Command(ByVal conn As SqlConnection, ByVal sql As String, ByVal ParamArray args() As Object) As SqlCommand
            Dim cmd As New SqlCommand(sql, conn)
            For i As Integer = 0 To args.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next
            Return cmd
        End Function

        Friend Shared Function Execute(ByVal conn As SqlConnection, ByVal sql As String, ByVal ParamArray args() As Object) As Integer
            Using cmd As SqlCommand = Command(conn, sql, args)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Friend Shared Function Scalar(ByVal conn As SqlConnection, ByVal sql As String, ByVal ParamArray args() As Object) As Object
            Using cmd As SqlCommand = Command(conn, sql, args)
                Dim o As Object = cmd.ExecuteScalar()
                If o Is DBNull.Value Then Return Nothing
                Return o
            End Using
        End Function

        Friend Shared Function Fill(ByVal conn As SqlConnection, ByVal sql As String, ByVal ParamArray args() As Object) As DataTable
            Dim dt As New DataTable
            Using cmd As SqlCommand = Command(conn, sql, args), da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
            Return dt
        End Function
#End Region
    End Class
End Namespace
