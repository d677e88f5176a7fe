Imports System.Data.SqlClient
Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base
Imports SMAP6.Document
Imports SMAP6.Utilities
Imports SMAP6.Utilities.SMARTINSTALLER

''' <summary>
''' An installed database and a delivery on the SQL Server stand-in: multi-part files made through
''' the CAD stand-in in the standard folder, the installed parts registered from older files, and
''' a delivery database (.mdf) next to the delivered files listing their categories, parts and
''' changes.
''' </summary>
Friend Class Delivery
    Public Const BoltsGuid As String = "{6A1F0C2E-0000-4000-8000-00000000B017}"
    Public Const PinsGuid As String = "{6A1F0C2E-0000-4000-8000-000000000919}"
    Public Shared ReadOnly V1 As New SmapVersion(1, 0)
    Public Shared ReadOnly V2 As New SmapVersion(2, 0)

    Public ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath, "smap6si_" & Guid.NewGuid.ToString("N"))
    Public ReadOnly MdfPath As String

    ''' <summary>
    ''' Installed: Fasteners\Bolts 1.0 (Bolt M8, Old Bolt). Delivered: Fasteners\Bolts 2.0 (Bolt M8,
    ''' Bolt M10, Old Bolt withdrawn by change 100) and Pins 2.0 (Pin 6).
    ''' </summary>
    Public Sub New(ByVal server As String)
        Dim standIn As Type = GetType(SolidEdge.StandIn.Application) 'loads the stand-in, so CreateObject finds it
        IO.Directory.CreateDirectory(Folder)
        ' Registration reads the default characteristics from merklng.xml next to the program (here
        ' the test host), as an installation puts it, once per process: they are read at once, since
        ' other test assemblies put the file there and take it away again.
        Dim merkLng As String = IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "merklng.xml")
        If Not IO.File.Exists(merkLng) Then IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "merklng.xml"), merkLng)
        Assert.NotNull(DefCharSet.merk)
        ' Delivery databases are opened with Integrated Security: NTLM_USER_FILE names the login.
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("NTLM_USER_FILE")) Then
            Dim users As String = IO.Path.Combine(IO.Path.GetTempPath, "smap6si_ntlm_users")
            IO.File.WriteAllText(users, "WORKGROUP:smap:smap" & vbLf)
            Environment.SetEnvironmentVariable("NTLM_USER_FILE", users)
        End If
        Settings.DBServer = server
        Settings.DBServerUser = "sa"
        Settings.DBServerPwd = "smap"
        Settings.DBName = "SI" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Settings.StandardFolder = IO.Path.Combine(Folder, "Standard")
        Settings.GenFolder = IO.Path.Combine(Folder, "Gen")
        IO.Directory.CreateDirectory(Settings.StandardFolder)
        DBCreator.ConnectDB(server, Settings.DBName, "sa", "smap", Cache.StdProperties, Settings.eTargetPlatform.Classic, False)
        DBCache.UseDB = False
        DBCache.UseDB = True

        Dim old As String = PartFile("bolts_v1.par", "Fasteners\Bolts", BoltsGuid, V1, "Bolt M8", "Old Bolt")
        Using frm As New frmProgress("Install", False, "")
            frm.Register_SMART(New Collection From {New Multipar With {.Name = old}}, False, "")
        End Using
        PartFile("bolts.par", "Fasteners\Bolts", BoltsGuid, V2, "Bolt M8", "Bolt M10")
        PartFile("pins.par", "Pins", PinsGuid, V2, "Pin 6")

        MdfPath = IO.Path.Combine(Settings.StandardFolder, "Delivery.mdf")
        Using conn As New SqlConnection("Data Source=" & server & ";Initial Catalog=master;User ID=sa;Password=smap")
            conn.Open()
            NewDatabase(conn, MdfPath)
            Exec(conn, "INSERT INTO DBconfig (Version) VALUES (@p0)", V2.ToInteger)
            Exec(conn, "INSERT INTO Categories (id_cat, branch, aGUID, scatalog) VALUES (1, 'Fasteners\Bolts', @p0, 1), (2, 'Pins', @p1, 1)", BoltsGuid, PinsGuid)
            Exec(conn, "INSERT INTO Filenames (id_file, filename) VALUES (1, 'bolts.par'), (2, 'pins.par')")
            Exec(conn, "INSERT INTO ChangeList (ID_change, Description, Priority) VALUES (1, 'Dimensions', 1), (2, 'New part', 1), (100, 'Withdrawn', 1)")
            Dim parts As String() = {"Bolt M8", "Bolt M10", "Old Bolt", "Pin 6"}
            Dim cats As Integer() = {1, 1, 1, 2}
            Dim changes As Integer() = {1, 2, 100, 2}
            For i As Integer = 0 To parts.Length - 1
                Exec(conn, "INSERT INTO PartNames (id_part, partname) VALUES (@p0, @p1)", i + 1, parts(i))
                Exec(conn, "INSERT INTO Documents (id_doc, id_cat, aGUID, version, id_file, id_part) VALUES (@p0, @p1, @p2, @p3, @p1, @p0)", i + 1, cats(i), GuidOf(parts(i)), V2.ToInteger)
                Exec(conn, "INSERT INTO Changes (id_doc, id_change, Version) VALUES (@p0, @p1, @p2)", i + 1, changes(i), V2.ToInteger)
            Next
        End Using
    End Sub

    ''' <summary>An empty delivery database (.mdf) at path; conn is left on it.</summary>
    Public Shared Sub NewDatabase(ByVal conn As SqlConnection, ByVal path As String)
        Exec(conn, "CREATE DATABASE [" & path & "] ON (NAME = Delivery, FILENAME = '" & path & "')")
        conn.ChangeDatabase(path)
        For Each def As String In {"DBconfig (Version INT)", "Categories (id_cat INT, branch NVARCHAR(255), aGUID NVARCHAR(40), scatalog INT)",
                                   "Documents (id_doc INT, id_cat INT, aGUID NVARCHAR(40), version INT, id_file INT, id_part INT)",
                                   "PartNames (id_part INT, partname NVARCHAR(255))", "Filenames (id_file INT, filename NVARCHAR(260))",
                                   "Changes (id_doc INT, id_change INT, Version INT)", "ChangeList (ID_change INT, Description NVARCHAR(1000), Priority INT)"}
            Exec(conn, "CREATE TABLE dbo." & def)
        Next
    End Sub

    Public Shared Sub Exec(ByVal conn As SqlConnection, ByVal sql As String, ParamArray values As Object())
        Using cmd As New SqlCommand(sql, conn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function GuidOf(ByVal part As String) As String
        Return "{" & New Guid(Security.Cryptography.MD5.Create.ComputeHash(Text.Encoding.UTF8.GetBytes(part))).ToString.ToUpper & "}"
    End Function

    ''' <summary>A part file of the CAD stand-in with a multi-part stream of the given parts.</summary>
    Private Shared Function PartFile(ByVal name As String, ByVal branch As String, ByVal catGuid As String, ByVal version As SmapVersion, ParamArray parts As String()) As String
        Dim path As String = IO.Path.Combine(Settings.StandardFolder, name)
        Dim app As Object = CreateObject("SolidEdge.Application")
        Dim doc As Object = app.Documents.Add("SolidEdge.PartDocument")
        doc.SaveAs(path)
        doc.Close(False)
        app.Quit()
        Dim si As New SMAPInfo(STREAM_TYPE.MULTISTREAM)
        si.stream.SH.PartVersion = version
        si.stream.SH.guidCat = catGuid
        si.ms.LH(Language.English).strCatPath = branch
        Dim size As PropItem = si.pm.NewItem(0, Language.English)
        size.strName = "Size"
        size.nUnitClass = UNIT_CLASS.TEXT
        For i As Integer = 0 To parts.Length - 1
            si.ms.SD(i).nPriority = 1
            si.ms.SD(i).guidPart = GuidOf(parts(i))
            si.ms.LD(Language.English, i).strPartName = parts(i)
            si.ms.LD(Language.English, i).strPartFileName = parts(i).Replace(" ", "_") & ".par"
            size.iPart = i
            size.setVal(parts(i))
            si.pm.SetItem(size)
        Next
        si.Write(path)
        Return path
    End Function

    ''' <summary>Part names and versions in the installed database.</summary>
    Public Shared Function Installed() As Dictionary(Of String, Integer)
        Dim dt As DataTable = Nothing
        Assert.True(SMAP6.Base.DB.Administrative.RunSQLQuery("SELECT DISTINCT l.partname, d.version FROM Documents d, lngDoc l WHERE l.id_doc = d.id_doc", dt))
        Return dt.Rows.Cast(Of DataRow).ToDictionary(Function(r) CStr(r(0)), Function(r) CInt(r(1)))
    End Function

    Public Sub Delete()
        Try
            IO.Directory.Delete(Folder, True)
        Catch ex As IO.IOException
        End Try
    End Sub
End Class
