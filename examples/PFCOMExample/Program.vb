Imports SMAP6.Base
Imports SMAP6.Base.DB
Imports SMAP6.COM
Imports SMAP6.Document

''' <summary>
''' An outside program's part of PFCOM: it creates the object, loads the settings of an SMAP folder,
''' queries a document, lets the user select a part and generates a variant.
''' PFCOMExample server database user password
''' First it does what an installation leaves behind: an SMAP folder (in the temp folder) whose
''' settings name the database, and a nut family of two variants imported into it from its mother file.
''' </summary>
Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length < 4 Then
            Console.Error.WriteLine("PFCOMExample <server> <database> <user> <password>")
            Return 1
        End If
        Dim root As String = IO.Path.GetTempPath() & "PFCOMExample\" & Now.ToString("yyyyMMddHHmmss")
        Dim smapFolder As String = root & "\SMAP"
        Dim id As Integer = Install(root, smapFolder, args)

        Using pf As New PFCOM
            Console.WriteLine("LoadSettings: " & pf.LoadSettings(smapFolder))
            Console.WriteLine("database " & pf.DBName & ", standard parts in " & pf.StandardFolder)
            Console.WriteLine("GetDocByID(" & id & "): " & String.Join(" | ", pf.GetDocByID(id)))
            Dim picked As Integer = pf.SelectPart(id)
            Console.WriteLine("SelectPart: " & picked & If(picked < 0, " (nothing selected; without a licence the part finder does not open)", ""))
            If picked < 0 Then picked = id
            Dim path As String = pf.GeneratePart(picked, False)
            Console.WriteLine("GeneratePart(" & picked & "): " & path)
            Console.WriteLine("IsStandardPart: " & pf.IsStandardPart(path).ToString)
            Console.WriteLine("LastError: " & pf.LastError & " " & pf.LastErrorDescription)
            Return If(path > "", 0, 2)
        End Using
    End Function

    ''' <summary>The installation's part; returns the database id of the variant M12.</summary>
    Private Function Install(ByVal root As String, ByVal smapFolder As String, ByVal args As String()) As Integer
        IO.Directory.CreateDirectory(smapFolder)
        Settings.SMAPFolder = smapFolder
        Settings.DBServer = args(0)
        Settings.DBName = args(1)
        Settings.DBServerUser = args(2)
        Settings.DBServerPwd = args(3)
        Settings.StandardFolder = root & "\Standard parts"
        Settings.GenFolder = root & "\Generated"
        Settings.WorkingFolder = root & "\Working folder"
        Settings.SaveSettings()
        DBCreator.ConnectDB(Settings.DBServer, Settings.DBName, Settings.DBServerUser, Settings.DBServerPwd, Nothing, Settings.eTargetPlatform.Classic, False)

        IO.Directory.CreateDirectory(Settings.StandardFolder & "\Nuts")
        Dim mother As String = Settings.StandardFolder & "\Nuts\nuts.par"
        Parts.NewNutFile(mother)
        Dim family As New Category
        family.ReadSmapInfo(mother, False)
        family.Synchronize()
        For Each e As DictionaryEntry In family
            If CType(e.Value, StdDocument).VariantID = 1 Then Return CType(e.Value, StdDocument).ID
        Next
        Return -1
    End Function
End Module
