Imports System.Data.SqlClient
Imports AlleVia.Common
Imports SMAP6.Base
Imports SMAP6.Base.DB

Namespace Controls
    ''' <summary>
    ''' Choice of the parts database: server, login (none for Windows authentication) and one of the
    ''' server's parts databases (names with the DB prefix) or a new name. The choice stays pending
    ''' until the caller takes it.
    ''' </summary>
    Partial Public Class DbSelect
        Private m_Server, m_DBName, m_User, m_Pwd As String

        Public Sub New()
            InitializeComponent()
            lblServer.Text = Singleton(Of LRS).Instance("strServer", "Server")
            lblUser.Text = Singleton(Of LRS).Instance("strUser", "User")
            lblPwd.Text = Singleton(Of LRS).Instance("strPassword", "Password")
            lblDB.Text = Singleton(Of LRS).Instance("strDatabase", "Database")
            btnConnect.Text = Singleton(Of LRS).Instance("strConnect", "Connect")
        End Sub

        ''' <summary>Starts from the database the settings name; bListDBs lists the server's parts databases at once.</summary>
        Public Sub InitForm(ByVal bListDBs As Boolean)
            m_Server = Settings.DBServer
            m_DBName = If(String.IsNullOrEmpty(Settings.DBName), String.Empty, Administrative.DB_PREFIX & Settings.DBName)
            m_User = Settings.DBServerUser
            m_Pwd = Settings.DBServerPwd
            txtServer.Text = m_Server
            txtUser.Text = m_User
            txtPwd.Text = m_Pwd
            cmbDB.Text = m_DBName
            If bListDBs Then ListDatabases(False)
        End Sub

        ''' <summary>The server's parts databases in the list; bShowError reports a server that can't be reached.</summary>
        Public Function ListDatabases(ByVal bShowError As Boolean) As Boolean
            Dim name As String = cmbDB.Text
            cmbDB.Items.Clear()
            Try
                Using conn As SqlConnection = Administrative.Open(Administrative.ConnectionString(ServerPending, "master", UserPending, PwdPending))
                    For Each r As DataRow In Administrative.Fill(conn, "SELECT name FROM sys.databases ORDER BY name").Rows
                        If CStr(r(0)).StartsWith(Administrative.DB_PREFIX, StringComparison.OrdinalIgnoreCase) Then cmbDB.Items.Add(CStr(r(0)))
                    Next
                End Using
                Return True
            Catch ex As Exception
                If bShowError Then SharedLogBase.Log(ex)
                Return False
            Finally
                cmbDB.Text = name
            End Try
        End Function

        Public ReadOnly Property ServerPending As String
            Get
                Return txtServer.Text.Trim
            End Get
        End Property

        ''' <summary>The database's full name (with the DB prefix).</summary>
        Public ReadOnly Property DBNamePending As String
            Get
                Dim name As String = cmbDB.Text.Trim
                If name.Length > 0 AndAlso Not name.StartsWith(Administrative.DB_PREFIX, StringComparison.OrdinalIgnoreCase) Then name = Administrative.DB_PREFIX & name
                Return name
            End Get
        End Property

        Public ReadOnly Property UserPending As String
            Get
                Return txtUser.Text.Trim
            End Get
        End Property

        Public ReadOnly Property PwdPending As String
            Get
                Return txtPwd.Text
            End Get
        End Property

        ''' <summary>A pending value differs from the one InitForm started from.</summary>
        Public ReadOnly Property DBChanged As Boolean
            Get
                Return ServerPending <> m_Server OrElse DBNamePending <> m_DBName OrElse UserPending <> m_User OrElse PwdPending <> m_Pwd
            End Get
        End Property

        Private Sub btnConnect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConnect.Click
            Cursor = Cursors.WaitCursor
            Try
                If ListDatabases(True) Then cmbDB.DroppedDown = cmbDB.Items.Count > 0
            Finally
                Cursor = Cursors.Default
            End Try
        End Sub
    End Class
End Namespace
