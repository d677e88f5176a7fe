Imports SolidEdge.StandIn
Imports SEEC_WorkFlow_PDF_Generation

''' <summary>
''' xUnit builds a new instance for each test, so every test gets its own temp folder, named with a
''' fresh GUID in "N" form; nothing here deletes it afterwards.
''' </summary>
Public Class WorkFlowTests
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "seec-" + Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    <Fact>
    Public Sub EachWorkingSheetGivesOneOutputAndTheMappedPropertyIsWritten()
        Dim draft = Path.Combine(folder, "d.dft")
        Dim data = DocumentFile.[New]("Draft")
        ' Only sheets of section 0 count as working sheets, so the "Background" sheet in section 1
        ' must give no PDF.
        data.Sheets.Add(New SheetData With {.Name = "Sheet1", .Section = 0})
        data.Sheets.Add(New SheetData With {.Name = "Background", .Section = 1})
        data.Sheets.Add(New SheetData With {.Name = "Sheet2", .Section = 0})
        DocumentFile.Save(draft, data)
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SEEC_WorkFlow_PDF_Generation.exe")
        ' The ini is written next to the exe and maps the argument name Reviewer to the Custom
        ' property "Checked By", so the "Reviewer=Jane" argument below must end up as "Checked By"
        ' = "Jane" in the draft.
        File.WriteAllText(Path.Combine(Path.GetDirectoryName(exe), "Define_SolidEdge_Properties_ForWorkflow_ToSync.ini"), "Reviewer=Checked By" + vbCrLf)

        ' The exe runs under mono with its output redirected; that output is only read as the
        ' message of a failed exit-code assertion.
        Dim run = Process.Start(New ProcessStartInfo("mono", """" + exe + """ -i=" + draft + " -o=" + Path.Combine(folder, "out.pdf") + " -t=PDF -v=false Reviewer=Jane") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        run.WaitForExit()

        Assert.True(run.ExitCode = 0, run.StandardOutput.ReadToEnd())
        ' One PDF per working sheet, named from the -o base plus "_" and the sheet name: "out.pdf"
        ' gives "out_Sheet1.pdf" and "out_Sheet2.pdf"; sorted so the order of GetFiles doesn't
        ' matter.
        Assert.Equal({"out_Sheet1.pdf", "out_Sheet2.pdf"}, Directory.GetFiles(folder, "*.pdf").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        Dim custom = DocumentFile.Load(draft).PropertySets.Single(Function(s) s.Name = "Custom")
        Assert.Equal("Jane", custom.Properties.Single(Function(p) p.Name = "Checked By").Value)
    End Sub

    <Fact>
    Public Sub ReadIniMapsDisplayNamesTheDateFlagAndTheStatusSwitch()
        Dim ini = Path.Combine(folder, "w.ini")
        ' The repeated SELinkedStatusPropertyName line must leave the switch in
        ' arrayinputPropertySwitches just once, and the mapping key written as "TCM Released" is
        ' looked up in upper case.
        File.WriteAllLines(ini, {"# comment", "SELinkedStatusPropertyName=Status", "SELinkedStatusPropertyName=Status", "System-DisplayNameMapping=TCM Released:RELEASED", "ConvertDatePropertyToDateType=TRUE"})
        ' readINI fills these shared fields, so they are reset first to keep values from an
        ' earlier test out of the asserts.
        arrayPropUserNames = New ArrayList
        arrayinputPropertySwitches = New ArrayList
        ReplacementStrings = New Hashtable

        Assert.Equal("success", readINI(ini))

        Assert.Equal("RELEASED", ReplacementStrings("TCM RELEASED"))
        Assert.True(blnMakeDateType)
        Assert.Equal("Status", strInputSEStatuspropertyName)
        Assert.Equal(New ArrayList From {"SELinkedStatusPropertyName="}, arrayinputPropertySwitches)
    End Sub
End Class
