Imports AlleVia.Common
Imports AlleVia.Common.Streams
Imports SMAP6.Base.Cad

''' <summary>Part files for the tests: parts made by the CAD stand-in, standard-part streams written through 003.</summary>
Friend Module Parts
    Private ReadOnly MerkLngDeployed As String = IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "merklng.xml")

    ''' <summary>Puts merklng.xml next to the program (here the test host) as an installation does; True when it was copied.</summary>
    Public Function DeployMerkLng() As Boolean
        If IO.File.Exists(MerkLngDeployed) Then Return False
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "merklng.xml"), MerkLngDeployed)
        Return True
    End Function

    Public Sub RemoveMerkLng()
        IO.File.Delete(MerkLngDeployed)
    End Sub

    Public Sub NewPartFile(ByVal path As String)
        Dim standIn As Type = GetType(SolidEdge.StandIn.Application) 'loads the stand-in, so CreateObject finds it
        Dim app As Object = CreateObject(CADClient.PROG_ID)
        Dim doc As Object = app.Documents.Add("SolidEdge.PartDocument")
        doc.SaveAs(path)
        doc.Close(False)
    End Sub

    ''' <summary>A nut family of two variants (M10, M12): category Fasteners\Nuts, a text characteristic Size and a length m.</summary>
    Public Function NutInfo() As SMAPInfo
        Dim si As New SMAPInfo(STREAM_TYPE.MULTISTREAM)
        si.stream.SH.PartVersion = New SmapVersion(1, 0)
        si.ms.LH(Language.English).strCatPath = "Fasteners\Nuts"
        si.ms.LH(Language.English).strCatSpec = "ISO 4032"
        Dim size As PropItem = si.pm.NewItem(0, Language.English)
        size.strName = "Size"
        size.nUnitClass = UNIT_CLASS.TEXT
        Dim m As PropItem = si.pm.NewItem(0, Language.English)
        m.strName = "m"
        m.nUnitClass = UNIT_CLASS.LENGTH
        m.nUnit = UNIT.MM_UNIT
        For i As Integer = 0 To 1
            si.ms.SD(i).nPriority = 1
            si.ms.LD(Language.English, i).strPartName = "Hexagon nut M" & (10 + 2 * i)
            si.ms.LD(Language.English, i).strPartFileName = "nut_m" & (10 + 2 * i) & ".par"
            size.iPart = i
            size.setVal("M" & (10 + 2 * i))
            si.pm.SetItem(size)
            m.iPart = i
            m.setVal(0.008 + 0.002 * i)
            si.pm.SetItem(m)
        Next
        si.gs = New GenStream()
        For i As Integer = 0 To 1
            si.gs.gds.Vars.Rows.Add(i, "PhysicalProperties_Accuracy", 0.9 + 0.05 * i, "") 'a variable every part of the CAD stand-in has
        Next
        Return si
    End Function

    ''' <summary>The nut family as a mother part file: a part of the CAD stand-in with the stream, its GUIDs set as an edited file has them.</summary>
    Public Sub NewNutFile(ByVal path As String)
        NewPartFile(path)
        Dim si As SMAPInfo = NutInfo()
        si.stream.SH.guidCat = Streams.Guids.GuidToString(Guid.NewGuid)
        For i As Integer = 0 To si.pm.nPropSum - 1
            si.pm.setGuidProp(i, Streams.Guids.GuidToString(Guid.NewGuid))
        Next
        For i As Integer = 0 To si.ms.nPartCount - 1
            si.ms.SD(i).guidPart = Streams.Guids.GuidToString(Guid.NewGuid)
        Next
        si.Write(path)
    End Sub
End Module
