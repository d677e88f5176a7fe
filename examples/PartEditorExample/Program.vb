Imports SMAP6.Base
Imports SMAP6.Base.DB
Imports SMAP6.Document
Imports SMAP6.PartEditor

''' <summary>
''' The caller's part of the part editor (as a CAD add-in or the part finder does it): it loads the
''' machine's settings, connects the database and opens the editor on the part file named on the
''' command line; a missing file is first made as a new part in the CAD.
''' PartEditorExample server database user password part.par [/db | /add]
'''   (none)  Edit on the part file
'''   /db     registers the part file in the database and edits that database document
'''   /add    adds the part file as a single part (a copy lands in the generated folder's Custom_parts)
''' </summary>
Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length < 5 Then
            Console.Error.WriteLine("PartEditorExample <server> <database> <user> <password> <part file> [/db | /add]")
            Return 1
        End If
        Settings.LoadSettings(New Licensing.LicenseClient)
        Administrative.DBInfo.SetNewDBInfo(Nothing, Nothing, Executive.DBType.SqlServer, Nothing, Nothing)
        DBCreator.ConnectDB(args(0), args(1), args(2), args(3), Nothing, Settings.TargetPlatform, False)
        DBCache.UseDB = True

        Dim path As String = IO.Path.GetFullPath(args(4))
        If Settings.StandardFolder.Length = 0 Then
            ' No installation on this machine: the part's folder stands in for the standard-parts
            ' folder (generated parts in its "gen" folder), and parts carry the database language
            ' only, the one the dialog edits.
            Settings.StandardFolder = IO.Path.GetDirectoryName(path)
            Settings.GenFolder = IO.Path.Combine(Settings.StandardFolder, "gen")
            Settings.WorkingFolder = Settings.StandardFolder
            Settings.SupportedLanguages = New List(Of AlleVia.Common.Language) From {Core.DbLanguage}
        End If
        If Not IO.File.Exists(path) Then
            Dim doc As Object = CreateObject(Cad.CADClient.PROG_ID).Documents.Add("SolidEdge.PartDocument")
            doc.SaveAs(path)
            doc.Close(False)
        End If

        Application.EnableVisualStyles()
        Using app As New PartEditorApp
            Select Case If(args.Length > 5, args(5).ToLower, "")
                Case "/db"
                    Dim doc As New StdDocument(path)
                    doc.Synchronize()
                    Console.WriteLine(app.Edit(New StdDocument(doc.ID)).ToString)
                Case "/add"
                    Console.WriteLine(app.AddSinglePart(path) & " " & path)
                Case Else
                    Console.WriteLine(app.Edit(path).ToString)
            End Select
        End Using
        Return 0
    End Function
End Module
